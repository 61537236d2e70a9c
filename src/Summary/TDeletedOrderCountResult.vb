' Carries an undo count supplied by the caller and offers a drill-down over sales order headers.
' The count is stored as given, widened from Integer to Double. The child enquiry applies the
' parent's where segment with no order-type condition.
Imports VIPCardLibrary.Sales.Order
Imports VIPCardLibrary.Enums
Namespace Summary
Public Class TDeletedOrderCountResult
    Inherits TChildResultBase

    Sub New(ByVal oParentEnquiry As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate, ByVal nUndoCount As Integer)
        MyBase.New(oParentEnquiry, nUndoCount)
    End Sub 'New

    Overrides Function GetChildEnquiry() As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate
        Dim oEnq As CSalesOrderHeaderEnquiry
        Dim oTbl As New CSalesOrderHeaderTbl(Me.App, False, lbeSalesOrderType.Unknown)
        oEnq = New CSalesOrderHeaderEnquiry(oTbl)
        oEnq.UserFilterWhere = Me.ParentEnquiry.GetWhereSegment
        GetChildEnquiry = oEnq
    End Function 'GetChildEnquiry

    Overrides Function GetName() As String
        GetName = "DeletedOrderCount"
    End Function 'GetName

    Overrides Function GetText() As String
        GetText = "撤消单据数量"
    End Function 'GetText

End Class 'TDeletedOrderCountResult
End Namespace
