' Totals the cash paid on two groups of sales order headers, keyed 59 and 58, into one summary
' figure. It also supplies a drill-down enquiry over the matching orders, built on the parent
' enquiry's filter. The constructor fills m_Result once. GetName gives the result's key and
' GetText its label.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Sales.Order

Namespace Summary.Cash
    Public Class TMbrExchangedCashResult
        Inherits TChildResultBase
        '============================================================================================================
        '返回提现： 提现、提现手续费 
        Sub New(ByVal oParentEnquiry As IEnquiryNavigate, ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas)
            ' The base starts the result at 0, so a key missing from the collection adds nothing.
            ' For example, if 59 has Payment_Cash 100 and 58 has 5, the result is 105.
            MyBase.New(oParentEnquiry, 0)
            If oSalesOrderHeaderDatas.ContainsKey(59) Then
                m_Result += oSalesOrderHeaderDatas.Item(59).Payment_Cash
            End If
            If oSalesOrderHeaderDatas.ContainsKey(58) Then
                m_Result += oSalesOrderHeaderDatas.Item(58).Payment_Cash
            End If

        End Sub

        Public Overrides Function GetChildEnquiry() As IEnquiryNavigate
            Dim oEnquiry As New Sales.Order.CSalesOrderHeaderEnquiry(New Sales.Order.CSalesOrderHeaderTbl(App, False, Enums.lbeSalesOrderType.Unknown))
            ' The parentheses keep the OR inside the parent's AND. Without them, rows of the
            ' second order type outside the parent filter would match too.
            oEnquiry.UserFilterWhere = ParentEnquiry.GetWhereSegment & " and (a.OrderType=" & CStr(Enums.lbeSalesOrderType.提现) & " or a.OrderType=" & CStr(Enums.lbeSalesOrderType.提现手续费) & ")"
            Return oEnquiry
        End Function

        Public Overrides Function GetName() As String
            Return "MbrExchangedCash"
        End Function

        Public Overrides Function GetText() As String
            Return "会员提现支出"
        End Function
    End Class
End Namespace
