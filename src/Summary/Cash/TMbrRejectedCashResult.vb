' Takes the cash part of the sales order header entry keyed 9 as a summary result. GetChildEnquiry
' lets the user drill from that figure into the orders of the 退货 type, within the parent enquiry's
' filter.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Sales.Order

Namespace Summary.Cash
Public Class TMbrRejectedCashResult
    Inherits TChildResultBase
    '============================================================================================================
    '返回退货订单的现金总额
    Sub New(ByVal oParentEnquiry As IEnquiryNavigate, ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas)
        ' The result starts at 0 from the base, so it stays 0 when key 9 is absent.
        MyBase.New(oParentEnquiry, 0)
        If oSalesOrderHeaderDatas.ContainsKey(9) Then
            m_Result += oSalesOrderHeaderDatas.Item(9).Payment_Cash
        End If
 
    End Sub

    Public Overrides Function GetChildEnquiry() As IEnquiryNavigate
        Dim oEnquiry As New Sales.Order.CSalesOrderHeaderEnquiry(New Sales.Order.CSalesOrderHeaderTbl(App, False, Enums.lbeSalesOrderType.Unknown))
        ' A single OrderType condition needs no parentheses, because it simply narrows the
        ' parent's where segment.
        oEnquiry.UserFilterWhere = ParentEnquiry.GetWhereSegment & " and a.OrderType=" & CStr(Enums.lbeSalesOrderType.退货)
        Return oEnquiry
    End Function

    Public Overrides Function GetName() As String
        Return "MbrRejectedCash"
    End Function

    Public Overrides Function GetText() As String
        Return "退货现金支出"
    End Function
End Class
End Namespace
