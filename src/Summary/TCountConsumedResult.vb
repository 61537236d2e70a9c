' Reports a quantity rather than an amount: the figure is the TotalQtyOrdered of PosSpentCount
' orders. The drill-down lists orders of that type under the parent's filter.
Imports VIPCardLibrary.Sales.Order
Imports VIPCardLibrary.Enums
Namespace Summary
Public Class TCountConsumedResult
    Inherits TChildResultBase

    Sub New(ByVal oParentEnquiry As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate, _
            ByVal oSalesOrderHeaderDatas As TSalesOrderHeaderDatas)
        MyBase.New(oParentEnquiry, 0)
        If oSalesOrderHeaderDatas.ContainsKey(lbeSalesOrderType.PosSpentCount) Then
            ' Uses TotalQtyOrdered rather than the TotalAmountDiscount the cash results use; with
            ' no PosSpentCount entry the count stays 0.
            m_Result += oSalesOrderHeaderDatas.Item(lbeSalesOrderType.PosSpentCount).TotalQtyOrdered
        End If
    End Sub 'New

    Overrides Function GetChildEnquiry() As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate
        Dim oEnq As CSalesOrderHeaderEnquiry
        Dim oTbl As New CSalesOrderHeaderTbl(Me.App, False, lbeSalesOrderType.Unknown)
        oEnq = New CSalesOrderHeaderEnquiry(oTbl)
        oEnq.UserFilterWhere = Me.ParentEnquiry.GetWhereSegment & " and a.OrderType=" & lbeSalesOrderType.PosSpentCount
        GetChildEnquiry = oEnq
    End Function 'GetChildEnquiry

    Overrides Function GetName() As String
        GetName = "CountConsumed"
    End Function 'GetName

    Overrides Function GetText() As String
        GetText = "计次消费数量"
    End Function 'GetText
End Class 'TCountConsumedResult
End Namespace
