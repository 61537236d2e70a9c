' Holds the StoredValDeducted figure as supplied by the caller. It opens a member stored-value
' history enquiry that reuses the parent enquiry's where segment unchanged.
Namespace Summary
Public Class TStoredValDeductedResult
    Inherits TChildResultBase

    Sub New(ByVal oParentEnquiry As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate, _
            ByVal dResult As Double)
        MyBase.New(oParentEnquiry, dResult)
    End Sub 'New

    Overrides Function GetChildEnquiry() As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate
        Dim oEnq As Sales.Order.CMemberStoredValHistoryEnquiry
        Dim oTbl As New Sales.CMemberStoredValHistoryTblEx(Me.App)
        ' The alias is set before wrapping, so a.-prefixed conditions from the parent resolve
        ' against this table.
        oTbl.TableAlias = "a"
        oEnq = New Sales.Order.CMemberStoredValHistoryEnquiry(oTbl)
        ' No condition beyond the parent's where segment is added to the history rows.
        oEnq.UserFilterWhere = Me.ParentEnquiry.GetWhereSegment
        GetChildEnquiry = oEnq
    End Function 'GetChildEnquiry

    Overrides Function GetName() As String
        GetName = "StoredValIncome"
    End Function 'GetName

    Overrides Function GetText() As String
        GetText = "累计扣除储值"
    End Function 'GetText
End Class 'TStoredValDeductedResult
End Namespace
