' Reports the cash paid on the sales order header entry keyed 2. GetChildEnquiry narrows the
' parent enquiry's filter to 充次 orders so the figure can be drilled into. The constructor computes
' the result once, from a base value of 0.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Sales.Order

Namespace Summary.Cash
    Public Class TStoredCountCashResult
        Inherits TChildResultBase
        '============================================================================================================
        '返回充次订单中的现金部份
        Sub New(ByVal oParentEnquiry As IEnquiryNavigate, ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas)
            MyBase.New(oParentEnquiry, 0)
            ' When key 2 is absent, m_Result stays at the 0 given to the base constructor.
            If oSalesOrderHeaderDatas.ContainsKey(2) Then
                m_Result += oSalesOrderHeaderDatas.Item(2).Payment_Cash
            End If

        End Sub

        Public Overrides Function GetChildEnquiry() As IEnquiryNavigate
            Dim oEnquiry As New Sales.Order.CSalesOrderHeaderEnquiry(New Sales.Order.CSalesOrderHeaderTbl(App, False, Enums.lbeSalesOrderType.Unknown))
            ' The table passes Unknown as its order type, so only this appended clause limits the
            ' rows to the counted top-up type.
            oEnquiry.UserFilterWhere = ParentEnquiry.GetWhereSegment & " and a.OrderType=" & CStr(Enums.lbeSalesOrderType.充次)
            Return oEnquiry
        End Function

        Public Overrides Function GetName() As String
            Return "StoredCountCash"
        End Function

        Public Overrides Function GetText() As String
            Return "充次现金收入"
        End Function
    End Class
End Namespace
