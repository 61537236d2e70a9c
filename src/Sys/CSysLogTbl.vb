Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums

Namespace Sys
''' <summary>
''' 系统日志表: what a user did (lbeLogOpType and a text), at which shop; OpUserID and Insert_Date
''' say who and when.
''' </summary>
Public Class CSysLogTbl
    Inherits TVIPCardTable

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sys_Log")
        TableText = "系统日志"
        With Fields
            ' The log key is a Long and is hidden from grids.
            With .AddNumericField("LogID", "日志编号", MyNumericDataType.Long, 0, 0)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
            With .AddNumericField("LogOpType", "操作类型", MyNumericDataType.Integer, 0, 0)
                ' The items are built from every member of lbeLogOpType, each shown by its enum
                ' name. The stored integer therefore shows as that member's name.
                For Each eOp As lbeLogOpType In [Enum].GetValues(GetType(lbeLogOpType))
                    .ComboBoxFillItems.Add(eOp, eOp.ToString())
                Next
            End With
            ' The log text holds up to 200 characters.
            .AddTextField("LogText", "日志内容", 200)
            .AddNumericField("ShopID", "店面", MyNumericDataType.Integer, 0, 0)
        End With
    End Sub
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CSysLogRecord(Me)
    End Function
    Public Overrides Function NewTable() As TTableBase
        Return New CSysLogTbl(App)
    End Function

    Public Class CSysLogRecord
        Inherits TVIPCardRecord
        Public LogID As Long = 0
        ''' <summary>
        ''' New records start as None until a type is assigned.
        ''' </summary>
        Public LogOpType As lbeLogOpType = lbeLogOpType.None
        Public LogText As String = ""
        Public ShopID As Integer = 0

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
        End Sub
        ''' <summary>
        ''' True writes LogID, LogOpType, LogText and ShopID into the fields. False reads them back,
        ''' converting the stored number into lbeLogOpType. The base members are synced first.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("LogID").Value = LogID
                    .Item("LogOpType").Value = LogOpType
                    .Item("LogText").Value = LogText
                    .Item("ShopID").Value = ShopID
                Else
                    LogID = .Item("LogID").Value
                    LogOpType = .Item("LogOpType").Value
                    LogText = .Item("LogText").Value
                    ShopID = .Item("ShopID").Value
                End If
            End With
        End Sub
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' Unlike the other tables, nothing is added here: the value GetMaxIDExtend returns
            ' becomes LogID as it is. This happens only when no ID of 1 or more was set.
            If LogID < 1 Then LogID = Table.GetMaxIDExtend("LogID")
        End Sub
    End Class
End Class
End Namespace
