Imports lbDataAccessHelper.lbnDataAccess

Namespace Sys
''' <summary>
''' 会计期间表: named periods of the register, each from StartDate to EndDate.
''' </summary>
Public Class CPerioTbl
    Inherits TVIPCardTable

    ''' <summary>
    ''' Binds the table to Sys_Perio. PerioID is its only primary key, so two periods cannot share a
    ''' number. Both dates use the "yyyy-MM-dd" format, so only the day is shown.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sys_Perio")
        TableText = "会计期间"
        With Fields
            With .AddNumericField("PerioID", "期间编号", MyNumericDataType.Integer, 0, 0)
                .IsPrimaryKey = True
            End With
            .AddTextField("PerioName", "期间名称", 35).IsAllowNull = False
            .AddDateTimeField("StartDate", "开始日期", False).TextFormat = "yyyy-MM-dd"
            .AddDateTimeField("EndDate", "结束日期", False).TextFormat = "yyyy-MM-dd"
        End With
    End Sub
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CPerioRecord(Me)
    End Function
    Public Overrides Function NewTable() As TTableBase
        Return New CPerioTbl(App)
    End Function
    ''' <summary>
    ''' The leading comma joins PerioID and PerioName onto whatever list the base returns, so a
    ''' recycled period is listed with its number and name.
    ''' </summary>
    Public Overrides Function GetRecycleFieldList() As String
        Return MyBase.GetRecycleFieldList() & ",PerioID,PerioName"
    End Function

    Public Class CPerioRecord
        Inherits TVIPCardRecord
        Public PerioID As Integer = 0
        Public PerioName As String = ""
        Public StartDate As Date = CFormat.ZeroDate()
        Public EndDate As Date = CFormat.ZeroDate()

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
        End Sub
        ''' <summary>
        ''' Copies in one direction only. True writes the public members into Table.Fields, and
        ''' False reads them back. The base call runs first so that inherited fields move too. Each
        ''' key must match a name added in the constructor.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("PerioID").Value = PerioID
                    .Item("PerioName").Value = PerioName
                    .Item("StartDate").Value = StartDate
                    .Item("EndDate").Value = EndDate
                Else
                    PerioID = .Item("PerioID").Value
                    PerioName = .Item("PerioName").Value
                    StartDate = .Item("StartDate").Value
                    EndDate = .Item("EndDate").Value
                End If
            End With
        End Sub
        ''' <summary>
        ''' The base values are generated first. An ID is then made only when none has been set
        ''' (PerioID below 1), so an ID assigned beforehand is kept.
        ''' </summary>
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' The new ID is one past what GetMaxID returns for the column. For example, if it
            ' returns 7, the new period gets 8.
            If PerioID < 1 Then PerioID = Table.GetMaxID("PerioID") + 1
        End Sub
    End Class
End Class
End Namespace
