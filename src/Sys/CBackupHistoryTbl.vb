' Defines the backup-history table. It registers four labelled columns, makes BackupID the primary
' key and turns IsOK into a two-item combo. It builds CBackupHistoryRecord objects for its rows
' and lists them newest first by descending BackupID. It also names the columns carried into the
' recycle list and builds a delete statement that clears every row matching the table's
' RegisterID.
Imports VIPCardLibrary.Enums
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Namespace Sys
    Partial Public Class CBackupHistoryTbl
        Inherits VIPCardLibrary.TVIPCardTable

        ''' <summary>
        ''' Fixes the table name; the protected overload lets a subclass reuse the same column setup
        ''' under another name.
        ''' </summary>
        Sub New(ByVal oApp As VIPCardLibrary.TCommonApplicationLib)
            Me.New(oApp, "Sys_BackupHistory")

        End Sub

        Protected Sub New(ByVal oApp As VIPCardLibrary.TCommonApplicationLib, ByVal sTableName As String)
            MyBase.New(oApp, sTableName)
            Me.TableText = "备份历史表"
            With Me.Fields
                Dim oFd As TField

                '字段：BackupID
                oFd = .AddNumericField("BackupID", "备份编号", MyNumericDataType.N010_0v)
                ' This key is the one the record fills from GetMaxIDExtend when it is below 1.
                oFd.IsPrimaryKey = True
                '字段：BackupTime
                oFd = .AddDateTimeField("BackupTime", "备份时间", False)
                '字段：IsOK
                oFd = .AddNumericField("IsOK", "是否成功", MyNumericDataType.N001_0v)
                ' Stored values 1 and 0 are shown as the two labels in grids and editors.
                oFd.ComboBoxFillItems.Add(1, "是", "")
                oFd.ComboBoxFillItems.Add(0, "否", "")
                '字段：DestFileName
                oFd = .AddTextField("DestFileName", "备份文件名", 200)

            End With
        End Sub

        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

        End Function

        '2010-10-25 AUTO：
        Protected Overrides Function OnNewRecord() As TRecordBase
            ' Each new row object is the typed backup-history record, bound to this table.
            Return New CBackupHistoryRecord(Me)
        End Function

        Public Overrides Function NewTable() As TTableBase
            ' Goes through the public constructor, so the new table is always named
            ' Sys_BackupHistory, even when this one came from a subclass built with another name.
            Return New CBackupHistoryTbl(Me.App)
        End Function
        Public Overloads Overrides Function GetRecycleFieldList() As String
            ' Result is the base list followed by ",BackupID,BackupTime,DestFileName"; IsOK is
            ' left out, and the trailing & "" adds nothing.
            Return MyBase.GetRecycleFieldList() & ",BackupID" _
            & ",BackupTime" _
            & ",DestFileName" _
            & ""
        End Function
        Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
            ' Both parameters are ignored, so the sort clause never carries a table alias.
            Return "BackupID desc"
        End Function

        Public Sub MoveToHistoryTbl(ByVal nUserID As Integer, ByVal nShopID As Integer)

        End Sub

        Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
            Dim sSQL As String
            ' Takes the delete head from the passed application's DB but uses this table's own
            ' TableName and RegisterID; with RegisterID 5 the condition reads "where
            ' RegisterID=5".
            sSQL = oApp.DB.DeleteHead() & TableName & " where RegisterID=" & RegisterID
            Return sSQL
        End Function

    End Class
End Namespace
