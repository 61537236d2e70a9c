Imports lbDataAccessHelper.lbnDataAccess

Namespace Sys
''' <summary>
''' 登录表: one row per logon of a user (who, at which shop, from when to when). CLoginHistoryTbl
''' keeps the same columns under Sys_LoginHistory.
''' </summary>
Public Class CLoginTbl
    Inherits TVIPCardTable

    ''' <summary>
    ''' The table name is passed in, so the same columns can back more than one table.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String)
        MyBase.New(oApp, sTableName)
        TableText = "登录记录"
        With Fields
            ' LoginID is the only key, so one user can have many rows, one for each logon.
            With .AddNumericField("LoginID", "登录编号", MyNumericDataType.Integer, 0, 0)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
            .AddNumericField("UserID", "用户", MyNumericDataType.Integer, 0, 0)
            .AddNumericField("ShopID", "店面", MyNumericDataType.Integer, 0, 0)
            ' The text format shows both times to the minute.
            .AddDateTimeField("LoginTime", "登录时间", False).TextFormat = "yyyy-MM-dd HH:mm"
            .AddDateTimeField("LogoutTime", "退出时间", False).TextFormat = "yyyy-MM-dd HH:mm"
        End With
    End Sub
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CLoginRecord(Me)
    End Function
    Public Overrides Function NewTable() As TTableBase
        ' The copy keeps this instance's TableName, so it points at the same physical table.
        Return New CLoginTbl(App, TableName)
    End Function

    Public Class CLoginRecord
        Inherits TVIPCardRecord
        Public LoginID As Integer = 0
        Public UserID As Integer = 0
        Public ShopID As Integer = 0
        ''' <summary>
        ''' Both times start at CFormat.ZeroDate(), and a row never given a logout time keeps that
        ''' value.
        ''' </summary>
        Public LoginTime As Date = CFormat.ZeroDate()
        Public LogoutTime As Date = CFormat.ZeroDate()

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
        End Sub
        ''' <summary>
        ''' True writes the five members into the fields and False reads them back, by the same
        ''' names the constructor adds.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("LoginID").Value = LoginID
                    .Item("UserID").Value = UserID
                    .Item("ShopID").Value = ShopID
                    .Item("LoginTime").Value = LoginTime
                    .Item("LogoutTime").Value = LogoutTime
                Else
                    LoginID = .Item("LoginID").Value
                    UserID = .Item("UserID").Value
                    ShopID = .Item("ShopID").Value
                    LoginTime = .Item("LoginTime").Value
                    LogoutTime = .Item("LogoutTime").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace
