' Builds a sales order detail enquiry that replaces the field list inherited from the base with a
' fixed, ordered set of order-line columns.
Namespace Sales.Order
Public Class CSalesOrderDetailEnq_Mention
    Inherits CSalesOrderDetailEnqBase
    Public Sub New(ByVal oSalesOrderDetailTbl As CSalesOrderDetailTbl, ByVal nOrderID As Long)
        MyBase.New(oSalesOrderDetailTbl, nOrderID)
        ' Clearing first leaves only the columns added below, in the order they are added.
        Me.EnquiryFields.Clear()
        Dim oFields = oSalesOrderDetailTbl.Fields
        Me.EnquiryFields.Add(oFields("RegisterID"))
        Me.EnquiryFields.Add(oFields("OrderID"))
        Me.EnquiryFields.Add(oFields("LineNumber"))
        Me.EnquiryFields.Add(oFields("ProductID"))
        ' ProductID stays in the enquiry but is hidden from the grid, while ProductCode and
        ' ProductName are added next and stay visible.
        oFields("ProductID").ShowInGrid = False
        Me.EnquiryFields.Add(oFields("ProductCode"))
        Me.EnquiryFields.Add(oFields("ProductName"))
        Me.EnquiryFields.Add(oFields("UnitPriceDiscount"))
        Me.EnquiryFields.Add(oFields("QtyOrdered"))
        Me.EnquiryFields.Add(oFields("LineAmountDiscount"))
        Me.EnquiryFields.Add(oFields("DiscountFactor"))
        Me.EnquiryFields.Add(oFields("ScoreFactor"))
        Me.EnquiryFields.Add(oFields("StoredScoreQty"))
        Me.EnquiryFields.Add(oFields("SalesWorkerID"))
        Me.EnquiryFields.Add(oFields("MentionMoney"))
    End Sub
End Class
End Namespace
