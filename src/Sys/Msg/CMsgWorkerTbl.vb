Imports lbDataAccessHelper.lbnUtilities
Imports lbDataAccessHelper.lbnDataAccess

Namespace Sys.Msg
''' <summary>
''' 短信员工表(Sys_MsgMember)
''' </summary>
Public Class CMsgWorkerTbl
    Inherits TVIPCardTable


    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sys_MsgMember")
        TableText = "短信员工表"
        With Fields
            Dim fld As TField
            ' MsgTaskID and WorkerNo together form the primary key, so each worker can be linked
            ' to a task only once, while one task may have many workers.
            fld = .AddNumericField("MsgTaskID", "MsgTaskID", MyNumericDataType.Int, 0, 0) : fld.IsPrimaryKey = True
            fld = .AddNumericField("WorkerNo", "WorkerNo", MyNumericDataType.Int, 0, 0) : fld.IsPrimaryKey = True
        End With
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CMsgWorkerRecord(Me)
    End Function

    ''' <summary>
    ''' Returns a new, empty table bound to the same application object.
    ''' </summary>
    Public Overrides Function NewTable() As TTableBase
        ' This function was used by Export Objects to new a table object
        Return New CMsgWorkerTbl(App)
    End Function


    ' This class was used for store a record's field values.

    Public Class CMsgWorkerRecord
        Inherits TVIPCardRecord

        Public MsgTaskID As Integer = 0
        Public WorkerNo As Integer = 0

        Public Sub New(ByVal oTable As TTableBase)
            ' Table is object of TTable class, this record return back to the table class
            MyBase.New(CType(oTable, TVIPCardTable))

        End Sub

        ''' <summary>
        ''' Synchronize this record class with fields in the table
        ''' </summary>
        ''' <param name="bRecordToField">Is read from record object and write to field object?
        ''' </param>
        ''' <remarks>
        ''' bRecordToField = true, record --> field
        ''' bRecordToField = false, field --> record.
        ''' </remarks>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)

            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    ' These field names must match the names added in the constructor.
                    .Item("MsgTaskID").Value = MsgTaskID
                    .Item("WorkerNo").Value = WorkerNo
                Else
                    MsgTaskID = CType(.Item("MsgTaskID").Value, Integer)
                    WorkerNo = CType(.Item("WorkerNo").Value, Integer)
                End If
            End With

        End Sub

        ' Override the OnBeforeDelete
        Protected Overrides Function OnBeforeDelete() As Boolean
            '   Decide if we can delete this record
            '   Return True if it's OK to delete this record
            '   Return False if do not allow delete this record
            Return MyBase.OnBeforeDelete()
        End Function

        ''' <summary>
        ''' Neither key is generated here, so callers must set both MsgTaskID and WorkerNo before a
        ''' new link is saved.
        ''' </summary>
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()

        End Sub

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()

        End Sub
    End Class
End Class
End Namespace
