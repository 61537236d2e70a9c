' Reports the cash taken on the sales order header entry keyed 1. GetChildEnquiry drills into
' orders of the 普通销售 type inside the parent enquiry's filter. GetName and GetText give the
' result's key and its display label.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Sales.Order

Namespace Summary.Cash
    Public Class TSalesNormalCashResult
        Inherits TChildResultBase
        '============================================================================================================
        '返回普通销售单订单中的现金部份
        Sub New(ByVal oParentEnquiry As IEnquiryNavigate, ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas)
            MyBase.New(oParentEnquiry, 0)
            ' The value is added only when key 1 is present. Otherwise the base's starting value
            ' of 0 is kept, so an empty collection yields 0.
            If oSalesOrderHeaderDatas.ContainsKey(1) Then
                m_Result += oSalesOrderHeaderDatas.Item(1).Payment_Cash
            End If

        End Sub

        Public Overrides Function GetChildEnquiry() As IEnquiryNavigate
            Dim oEnquiry As New Sales.Order.CSalesOrderHeaderEnquiry(New Sales.Order.CSalesOrderHeaderTbl(App, False, Enums.lbeSalesOrderType.Unknown))
            ' The type restriction is ANDed onto the parent's where segment, so the drill-down
            ' never widens the parent's rows.
            oEnquiry.UserFilterWhere = ParentEnquiry.GetWhereSegment & " and a.OrderType=" & CStr(Enums.lbeSalesOrderType.普通销售)
            Return oEnquiry
        End Function

        Public Overrides Function GetName() As String
            Return "SalesNormalCash"
        End Function

        Public Overrides Function GetText() As String
            Return "普通销售现金"
        End Function
    End Class
End Namespace
