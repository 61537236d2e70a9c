' Tombstone table for a VIP card source table, read back by deletion date for cache
' synchronization. LoadSynchronizeRecords builds one SELECT over the tombstone table, filtered by
' a deletion-date window and, when the column exists, by the application's RegisterID. It then
' replaces Rows with the result.
Imports lbDataAccessHelper.lbnDataAccess
Namespace Cache
''' <summary>
''' There problems when 服务器cache 会员资料(其它表暂未发现问题)：
''' 1、退货时,删除 VIPPaymentMethod 时找不到.
''' -
''' 2、修改这些删除了的资料后仍然可能同步回去.(需要特殊处理，以Card表为基准表，一起对待比较方便.)
''' </summary>
''' <remarks></remarks>
Public Class TVIPCardTableTombstone
    Inherits TTableTombstone
    Public Sub New(ByVal oSourceTable As TTableBase, ByVal oCacheApp As lbDataAccessHelper.TApplicationBase)
        MyBase.New(oSourceTable, oCacheApp)
    End Sub
    Public Overridable Sub LoadSynchronizeRecords(ByVal oApp As TCommonApplicationLib, ByVal dStartDate As Date, ByVal dEndDate As Date)
        Dim tbl As DataTable
        Dim sDifferentWhere As String
        Dim pvSQLText As String = "select * from " & Me.TableName
        Dim sWhere As String = ""
        Dim sDeletionDate As String = "DeletionDate"
        ' The end of the window moves forward one second before the inclusive BETWEEN; for
        ' example, an end of 10:00:00 becomes 10:00:01.
        dEndDate = DateAdd(DateInterval.Second, 1, dEndDate)
        sDifferentWhere = "(" & sDeletionDate & " between " & oApp.DB.AddC(dStartDate) & " and " & oApp.DB.AddC(dEndDate) & ")"
        ' The RegisterID filter is added only when the tombstone table has that column; otherwise
        ' only the date window applies.
        If Me.Fields.ContainsKey("RegisterID") Then
            sWhere = "RegisterID=" & oApp.RegisterID & " and " & sDifferentWhere
        Else
            sWhere = sDifferentWhere
        End If
        ' Ordering by DeletionDate returns the deletions in the order they happened.
        pvSQLText = pvSQLText & vbCrLf & " " & ValidatedWhere(sWhere) & " order by " & sDeletionDate
        tbl = oApp.DB.GetDataTable(pvSQLText)
        ' Any rows from an earlier load are dropped, so each call leaves exactly the rows of the
        ' latest window.
        Rows.Clear()
        Rows.LoadFromTable(tbl)
    End Sub
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Return ""
    End Function
End Class
End Namespace
