' Lists the stored-value history entries of a single order, joined to member records and sorted by
' card number. The order ID given at construction goes into both the join condition and the where
' clause. The where clause also includes the main table's select-all filter and any user filter.
Namespace Sales.Order
    Public Class COrderStoredValHistoryEnquiry
        Inherits CMemberStoredValHistoryEnquiry


        Protected m_OrderID As Int64 = 0

        Public Sub New(ByVal oMemberStoredValHistoryTbl As CMemberStoredValHistoryTblEx, ByVal nOrderID As Int64)
            MyBase.New(oMemberStoredValHistoryTbl)
            m_OrderID = nOrderID
        End Sub

        Protected Overrides Function OnGetConnectSegment() As String
            Me.MainTable.TableAlias = "a"
            Dim oApp As TCommonApplicationLib = Me.MainTable.App
            Dim sResult As String = ""
            sResult = "Sales_MemberStoredValHistory a inner join Sales_Member b on a.RegisterID=b.RegisterID " & _
                        " and a.MemberID=b.MemberID " & vbCrLf & _
                        " and a.OrderID=" & CStr(Me.m_OrderID)

            Return sResult
        End Function


        Protected Overrides Function OnGetWhereSegment() As String
            Me.MainTable.TableAlias = "a"

            Dim oMainSeg, sWhere_OrderID, sResult As String
            oMainSeg = Me.MainTable.GetWhereSegment_SelectAll
            ' For order 1025 this gives a.OrderID=1025, which is ANDed after the select-all
            ' segment and before the user filter.
            sWhere_OrderID = "a.OrderID=" & CStr(m_OrderID)
            oMainSeg = Me.MainTable.MergeWhere_And(oMainSeg, sWhere_OrderID)

            sResult = Me.MainTable.MergeWhere_And(oMainSeg, Me.UserFilterWhere)

            Return sResult
        End Function


        Protected Overrides Function OnGetOrderBySegment() As String
            Return "b.CardNo"
        End Function
    End Class

End Namespace
