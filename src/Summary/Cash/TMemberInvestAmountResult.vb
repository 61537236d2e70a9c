' Adds up the discounted total amount of every sales order header it is given, instead of cash
' picked by key. The drill-down enquiry is built on a table set up for the two investment order
' types, and it reuses the parent filter unchanged. GetName and GetText give the result's key and
' label.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Sales.Order

Namespace Summary.Cash
    Public Class TMemberInvestAmountResult
        Inherits TChildResultBase
        '============================================================================================================
        '将投资理财类订单的总金额作为返回值：
        Sub New(ByVal oParentEnquiry As IEnquiryNavigate, ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas)
            MyBase.New(oParentEnquiry, 0)

            ' Unlike the cash results, this loop visits every entry from index 0 through UBound
            ' with no key check. With UBound at -1 the loop is skipped and the result stays at the
            ' base value of 0.
            For nIdx As Integer = 0 To oSalesOrderHeaderDatas.UBound
                Dim oSalesOrderHeader As TSalesOrderHeaderData = oSalesOrderHeaderDatas.Values(nIdx)
                ' This adds TotalAmountDiscount, not Payment_Cash, so entries of totals 200 and 50
                ' give 250 whatever payment method they used.
                m_Result += oSalesOrderHeader.TotalAmountDiscount
            Next
        End Sub

        Public Overrides Function GetChildEnquiry() As IEnquiryNavigate
            Dim oEnquiry As New Sales.Order.CSalesOrderHeaderEnquiry(New Sales.Order.CSalesOrderHeaderTbl(App, False, Enums.lbeSalesOrderType.理财投资, Enums.lbeSalesOrderType.理财投资结算))
            ' No OrderType clause is appended here; the two types passed to the table constructor
            ' do that narrowing.
            oEnquiry.UserFilterWhere = ParentEnquiry.GetWhereSegment
            Return oEnquiry
        End Function

        Public Overrides Function GetName() As String
            Return "MemberInvestAmount"
        End Function

        Public Overrides Function GetText() As String
            Return "投资理财"
        End Function
    End Class
End Namespace
