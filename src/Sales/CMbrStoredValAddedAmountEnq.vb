' Sums StoredValueAmount from the member stored-value history for the current register. The base
' class takes positive entries and CMbrStoredValDeductedAmountEnq takes negative ones. The SQL is
' assembled from part methods that all pin the alias to "a", matching the literal alias written
' after the table name. GetStoredValChangedAmount runs the query on first use and keeps the first
' cell of the first row.
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess
Imports System.Text

Namespace Sales
    '储值增加的明细
    Public Class CMbrStoredValAddedAmountEnq
        Inherits TSepcialSqlEnquiry
        ''' <summary>
        ''' Below zero means not loaded; the deducted subclass sums negative entries, so its result
        ''' is fetched again on each call.
        ''' </summary>
        Private m_StoredValChangedAmount As Integer = -1


        Public Function GetStoredValChangedAmount() As Integer

            If Me.m_StoredValChangedAmount < 0 Then
                Dim oDt As DataTable = Me.GetDataTable
                If oDt.Rows.Count > 0 Then
                    ' NZN is applied because SUM over no matching rows gives NULL; CInt then
                    ' rounds to a whole number, so an amount of 10.6 is returned as 11.
                    Me.m_StoredValChangedAmount = CInt(NZN(oDt.Rows(0)(0)))
                Else
                    Me.m_StoredValChangedAmount = 0
                End If
            End If

            Return Me.m_StoredValChangedAmount


        End Function


        Public Sub New(ByVal oCMemberStoredValHistoryTbl As CMemberStoredValHistoryTblEx)
            MyBase.New(oCMemberStoredValHistoryTbl, New CCountFormatTbl(oCMemberStoredValHistoryTbl.App))
        End Sub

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
            ' Produces "select sum(StoredValueAmount) as StoredValueAmount", the FROM part, the
            ' filter, then the empty group-by and order-by parts, each on its own line.
            Return Me.OnGetSelectedFieldList & vbCrLf & " " & Me.OnGetConnectSegment & vbCrLf & " " & Me.OnGetWhereSegment() & vbCrLf & " " & Me.OnGetGroupBySegment & vbCrLf & " " & Me.OnGetOrderBySegment()

        End Function

        Protected Overrides Function OnGetSelectedFieldList() As String
            Me.MainTable.TableAlias = "a"
            Dim Sql As String
            Sql = ""
            Sql = "select sum(StoredValueAmount) as StoredValueAmount"


            Return Sql

        End Function

        Protected Overrides Function OnGetWhereSegment() As String
            Me.MainTable.TableAlias = "a"
            Dim strWhere As String
            strWhere = "a.RegisterID=" & Me.App.RegisterID & " and a.DeleteFlag=0 and a.StoredValueAmount>0"
            Return TTableBase.ValidatedWhere(Me.MainTable.MergeWhere_And(strWhere, UserFilterWhere))
        End Function

        Public ReadOnly Property App() As TCommonApplicationLib
            Get
                Return CType(Me.MainTable.App, TCommonApplicationLib)
            End Get

        End Property

    End Class

    '储值扣减的明细
    Public Class CMbrStoredValDeductedAmountEnq
        Inherits CMbrStoredValAddedAmountEnq

        Public Sub New(ByVal oCMemberStoredValHistoryTbl As CMemberStoredValHistoryTblEx)
            MyBase.New(oCMemberStoredValHistoryTbl)

        End Sub


        Protected Overrides Function OnGetWhereSegment() As String
            Me.MainTable.TableAlias = "a"
            Dim strWhere As String
            ' Only the comparison differs from the base filter: StoredValueAmount<0 keeps
            ' deductions, and UserFilterWhere is ANDed on the same way.
            strWhere = "a.RegisterID=" & Me.App.RegisterID & " and a.DeleteFlag=0 and a.StoredValueAmount<0"
            Return TTableBase.ValidatedWhere(Me.MainTable.MergeWhere_And(strWhere, UserFilterWhere))
        End Function


    End Class
End Namespace
