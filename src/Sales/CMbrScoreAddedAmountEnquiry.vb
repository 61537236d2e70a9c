' Sums the stored score changes of the current register's members from the stored-value history
' table. The base class takes increases and CMbrScoreDeductedAmountEnquiry takes decreases. Each
' SQL part method sets the main table alias to "a" to match the literal alias written in the FROM
' part. OnGetSelectAllSql joins the select, from, where, group-by and order-by parts with line
' breaks. GetScoreChangedAmount runs the query once and caches the first cell.
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess
Imports System.Text
Namespace Sales

    '积分增加的明细
    Public Class CMbrScoreAddedAmountEnquiry
        Inherits TSepcialSqlEnquiry
        ''' <summary>
        ''' -1 marks the sum as not yet loaded; any value below zero is treated the same way, so a
        ''' negative sum is queried again on the next call.
        ''' </summary>
        Private m_ScoreChangedAmount As Integer = -1

        Public Function GetScoreChangedAmount() As Integer

            If Me.m_ScoreChangedAmount < 0 Then
                Dim oDt As DataTable = Me.GetDataTable
                If oDt.Rows.Count > 0 Then
                    ' An aggregate with no GROUP BY returns one row whose value is NULL when no
                    ' record matches, so the cell goes through NZN before CInt; CInt rounds halves
                    ' to even, e.g. 12.5 becomes 12.
                    Me.m_ScoreChangedAmount = CInt(NZN(oDt.Rows(0)(0)))
                Else
                    Me.m_ScoreChangedAmount = 0
                End If
            End If

            Return Me.m_ScoreChangedAmount


        End Function

        Public Sub New(ByVal oCMemberStoredValHistoryTbl As CMemberStoredValHistoryTblEx)
            MyBase.New(oCMemberStoredValHistoryTbl, New CCountFormatTbl(oCMemberStoredValHistoryTbl.App))

        End Sub

        Public ReadOnly Property App() As TCommonApplicationLib
            Get
                Return CType(Me.MainTable.App, TCommonApplicationLib)
            End Get

        End Property

        Protected Overrides Function OnGetConnectSegment() As String
            Me.MainTable.TableAlias = "a"
            Dim ss As New StringBuilder
            ss.Append(" from ")
            ss.Append(Me.MainTable.TableName)


            ss.Append(" ")
            ss.Append("a")
            ss.Append(" ")
            Return ss.ToString

        End Function

        Protected Overrides Function OnGetGroupBySegment() As String
            Return ""
        End Function

        Protected Overrides Function OnGetOrderBySegment() As String
            Return ""
        End Function

        Protected Overrides Function OnGetSelectAllSql() As String
            Return Me.OnGetSelectedFieldList & vbCrLf & " " & Me.OnGetConnectSegment & vbCrLf & " " & Me.OnGetWhereSegment() & vbCrLf & " " & Me.OnGetGroupBySegment & vbCrLf & " " & Me.OnGetOrderBySegment()

        End Function

        Protected Overrides Function OnGetSelectedFieldList() As String
            Me.MainTable.TableAlias = "a"
            Dim Sql As String
            Sql = ""
            Sql = "select sum(StoredScoreQty) as StoredScoreQty"


            Return Sql

        End Function

        Protected Overrides Function OnGetWhereSegment() As String
            Me.MainTable.TableAlias = "a"
            Dim strWhere As String

            ' With RegisterID 7 this yields "a.RegisterID=7 and a.DeleteFlag=0 and
            ' a.StoredScoreQty>0", then any user filter is ANDed on and the result passed through
            ' ValidatedWhere.
            strWhere = "a.RegisterID=" & Me.App.RegisterID & " and a.DeleteFlag=0 and a.StoredScoreQty>0"
            Return TTableBase.ValidatedWhere(Me.MainTable.MergeWhere_And(strWhere, UserFilterWhere))

        End Function

    End Class


    '积分扣减的
    Public Class CMbrScoreDeductedAmountEnquiry
        Inherits CMbrScoreAddedAmountEnquiry


        Public Sub New(ByVal oCMemberStoredValHistoryTbl As CMemberStoredValHistoryTblEx)
            MyBase.New(oCMemberStoredValHistoryTbl)

        End Sub

        ''' <summary>
        ''' Same query as the base but keeps only rows with StoredScoreQty below zero, so the sum is
        ''' negative whenever any row matches.
        ''' </summary>
        Protected Overrides Function OnGetWhereSegment() As String
            Me.MainTable.TableAlias = "a"
            Dim strWhere As String

            strWhere = "a.RegisterID=" & Me.App.RegisterID & " and a.DeleteFlag=0 and a.StoredScoreQty<0"
            Return TTableBase.ValidatedWhere(Me.MainTable.MergeWhere_And(strWhere, UserFilterWhere))

        End Function

    End Class
End Namespace
