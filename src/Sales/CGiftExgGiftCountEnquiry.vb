' Builds and runs a row-count query over the member exchange gift table and caches the count. The
' constructor pairs the table with a count format table and marks the count as not yet fetched.
' OnGetSelectAllSql joins the select, from and where segments, whose "a" alias lines up with the
' where clause. GetRecordCount runs that query once and reuses the result.
Option Strict Off
Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales
Public Class CGiftExgGiftCountEnquiry

    Inherits lbDataAccessHelper.lbnDataAccess.TSepcialSqlEnquiry
    ''' <summary>
    ''' Holds -1 until the first GetRecordCount call, then the cached count.
    ''' </summary>
    Private m_RecordCount As Integer
    Public Function GetRecordCount() As Integer

        Dim dt As DataTable
        ' Only the first call queries, so later calls return the same count even if rows change.
        If m_RecordCount < 0 Then
            dt = Me.GetDataTable
            If dt.Rows.Count > 0 Then
                ' The single count(*) column of the first row becomes the count; no rows gives 0.
                m_RecordCount = dt.Rows(0).Item(0)
            Else
                m_RecordCount = 0
            End If
        End If

        Return m_RecordCount

    End Function 'GetRecordCount

    Public ReadOnly Property App() As TCommonApplicationLib
        Get
            Return CType(Me.MainTable.App, TCommonApplicationLib)
        End Get
    End Property 'App
    Public Sub New(ByVal oMemberExchangeGiftTbl As CMemberExchangeGiftTbl)
        MyBase.New(oMemberExchangeGiftTbl, New CCountFormatTbl(oMemberExchangeGiftTbl.App))
        m_RecordCount = -1
    End Sub 'New
    Protected Overrides Function OnGetConnectSegment() As String
        Me.MainTable.TableAlias = "a"
        Dim sSql As String

        sSql = " from " & Me.MainTable.TableName & " a "

        Return sSql

    End Function 'OnGetConnectSegment
    Protected Overrides Function OnGetGroupBySegment() As String
        Return ""
    End Function

    Protected Overrides Function OnGetOrderBySegment() As String
        Return ""
    End Function

    Protected Overrides Function OnGetSelectAllSql() As String
        Dim sSql As String
        ' With blank group and order segments, this gives the select, the from, the where, then
        ' two trailing blank lines.
        sSql = OnGetSelectedFieldList() & _
                 vbCrLf & " " & OnGetConnectSegment() & vbCrLf & " " & OnGetWhereSegment() & vbCrLf & " " & OnGetGroupBySegment() & vbCrLf & " " & OnGetOrderBySegment()
        Return sSql
    End Function 'OnGetSelectAllSql
    Protected Overrides Function OnGetSelectedFieldList() As String
        Dim sSql1 As String
        Dim sSql As String
        Me.MainTable.TableAlias = "a"
        sSql1 = ""


        sSql = "select count(*) as GiftCount"

        Return sSql
    End Function
    Protected Overrides Function OnGetWhereSegment() As String
        Dim strWhere As String


        Me.MainTable.TableAlias = "a"
        ' Keeps only undeleted rows of the current register, then ANDs in any user filter.
        strWhere = "a.RegisterID=" & App.RegisterID & " and a.DeleteFlag=0"
        Return TTableBase.ValidatedWhere(Me.MainTable.MergeWhere_And(strWhere, Me.UserFilterWhere))


    End Function 'OnGetWhereSegment


End Class 'CGiftExgGiftCountEnquiry
End Namespace
