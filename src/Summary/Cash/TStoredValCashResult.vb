' Sums the cash parts of the sales order header entries keyed 3 and 4 into one figure.
' GetChildEnquiry drills into the 充值 and 续充 orders under the parent's filter. Unlike the sibling
' results, it takes the application from ParentEnquiry.MainTable.App rather than App.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Sales.Order

Namespace Summary.Cash
Public Class TStoredValCashResult
    Inherits TChildResultBase
    '============================================================================================================
    '返回充值、续充订单中的现金部份
    Sub New(ByVal oParentEnquiry As IEnquiryNavigate, ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas)
        MyBase.New(oParentEnquiry, 0)
        ' Each key is checked on its own, so either one can be absent. For example, 3 at 500 and 4
        ' missing gives 500.
        If oSalesOrderHeaderDatas.ContainsKey(3) Then
            m_Result += oSalesOrderHeaderDatas.Item(3).Payment_Cash
        End If
        If oSalesOrderHeaderDatas.ContainsKey(4) Then
            m_Result += oSalesOrderHeaderDatas.Item(4).Payment_Cash
        End If

    End Sub

    Public Overrides Function GetChildEnquiry() As IEnquiryNavigate
        Dim oEnquiry As New Sales.Order.CSalesOrderHeaderEnquiry(New Sales.Order.CSalesOrderHeaderTbl(ParentEnquiry.MainTable.App, False, Enums.lbeSalesOrderType.Unknown))
        ' The OR pair is bracketed so that it stays inside the parent's AND condition.
        oEnquiry.UserFilterWhere = ParentEnquiry.GetWhereSegment & " and (a.OrderType=" & CStr(Enums.lbeSalesOrderType.充值) & " or a.OrderType=" & CStr(Enums.lbeSalesOrderType.续充) & ")"
        Return oEnquiry
    End Function

    Public Overrides Function GetName() As String
        Return "StoredValCash"
    End Function

    Public Overrides Function GetText() As String
        Return "充值现金收入"
    End Function
End Class
End Namespace
