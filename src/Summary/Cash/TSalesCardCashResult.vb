' Reports the cash paid on the sales order header entry keyed 10. GetChildEnquiry opens the 售卡
' orders within the parent's filter for drill-down. The constructor computes the value once,
' starting from the base's initial 0.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Sales.Order

Namespace Summary.Cash
    Public Class TSalesCardCashResult
        Inherits TChildResultBase
        '============================================================================================================
        '返回售卡销售单订单中的现金部份
        Sub New(ByVal oParentEnquiry As IEnquiryNavigate, ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas)
            MyBase.New(oParentEnquiry, 0)
            ' A missing key 10 leaves m_Result at 0. For example, a Payment_Cash of 300 there
            ' gives 300.
            If oSalesOrderHeaderDatas.ContainsKey(10) Then
                m_Result += oSalesOrderHeaderDatas.Item(10).Payment_Cash
            End If
        End Sub

        Public Overrides Function GetChildEnquiry() As IEnquiryNavigate
            Dim oEnquiry As New Sales.Order.CSalesOrderHeaderEnquiry(New Sales.Order.CSalesOrderHeaderTbl(App, False, Enums.lbeSalesOrderType.Unknown))
            ' The table is created with the Unknown order type, so the sale-card restriction comes
            ' only from this appended clause.
            oEnquiry.UserFilterWhere = ParentEnquiry.GetWhereSegment & " and a.OrderType=" & CStr(Enums.lbeSalesOrderType.售卡)
            Return oEnquiry
        End Function

        Public Overrides Function GetName() As String
            Return "SalesCardCash"
        End Function

        Public Overrides Function GetText() As String
            Return "售卡现金收入"
        End Function
    End Class
End Namespace
