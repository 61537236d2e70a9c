Imports lbDataAccessHelper.lbnDataAccess

Namespace Sys
''' <summary>
''' 任务类型表: the kinds a program task (CProgramTaskTbl.TaskTypeID) can be of.
''' </summary>
Public Class CProgramTaskTypeTbl
    Inherits TVIPCardTable

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sys_ProgramTaskType")
        TableText = "任务类型"
        With Fields
            ' The ID is the primary key but is hidden from grids. Users see only the name, which
            ' cannot be null.
            With .AddNumericField("TaskTypeID", "类型编号", MyNumericDataType.Integer, 0, 0)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
            .AddTextField("TaskTypeName", "类型名称", 35).IsAllowNull = False
        End With
    End Sub
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CProgramTaskTypeRecord(Me)
    End Function
    Public Overrides Function NewTable() As TTableBase
        Return New CProgramTaskTypeTbl(App)
    End Function

    ''' <summary>
    ''' The task types as TaskTypeID/TaskTypeName items, by ID; with bAll an item 0 "全部" comes
    ''' first.
    ''' </summary>
    Public Function TaskTypeComboBoxFillItems(ByVal bAll As Boolean) As TIntKeyValueList
        ' The list is sorted by key. The 0 "全部" item therefore sorts ahead of the positive
        ' TaskTypeIDs that GenerateValuesForNewRecord gives new rows.
        Dim oList As New TIntKeyValueList(TIntKeyValueList.SortByMode.ByKey, False)
        If bAll Then oList.Add(0, "全部", "")
        ' Reads only the ID and name columns through the table's select-all SQL, with the table's
        ' own where segment applied. Any database error is shown before the rows are walked.
        Dim oDataTbl As DataTable = SelectDB.GetDataTable(GetSelectAllSql("TaskTypeID,TaskTypeName"))
        DB.DisplayErrorMsgIfExist()
        For i As Integer = 0 To oDataTbl.Rows.Count - 1
            ' Each row adds one item: the ID exactly as read, and the name passed through NZZ.
            oList.Add(oDataTbl.Rows(i).Item("TaskTypeID"), NZZ(oDataTbl.Rows(i).Item("TaskTypeName")), "")
        Next
        Return oList
    End Function

    Public Class CProgramTaskTypeRecord
        Inherits TVIPCardRecord
        Public TaskTypeID As Integer = 0
        Public TaskTypeName As String = ""

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
        End Sub
        ''' <summary>
        ''' True pushes TaskTypeID and TaskTypeName into the fields, and False pulls them back. The
        ''' base members are synced first.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("TaskTypeID").Value = TaskTypeID
                    .Item("TaskTypeName").Value = TaskTypeName
                Else
                    TaskTypeID = .Item("TaskTypeID").Value
                    TaskTypeName = .Item("TaskTypeName").Value
                End If
            End With
        End Sub
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' An ID of 0 or less is replaced by the GetMaxID result plus 1. For example, 3 gives
            ' 4. An ID of 1 or more is left alone.
            If TaskTypeID < 1 Then TaskTypeID = Table.GetMaxID("TaskTypeID") + 1
        End Sub
    End Class
End Class
End Namespace
