' Holds the StoredScoreDeducted figure as supplied by the caller. It opens a member stored-value
' history enquiry filtered only by the parent enquiry's where segment.
Namespace Summary
Public Class TStoredScoreDeductedResult
    Inherits TChildResultBase

    Sub New(ByVal oParentEnquiry As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate, _
            ByVal dResult As Double)
        MyBase.New(oParentEnquiry, dResult)
    End Sub 'New

    Overrides Function GetChildEnquiry() As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate
        Dim oEnq As Sales.Order.CMemberStoredValHistoryEnquiry
        Dim oTbl As New Sales.CMemberStoredValHistoryTblEx(Me.App)
        ' The alias a is set on the table before the enquiry wraps it, so the a.-prefixed parent
        ' conditions apply to it.
        oTbl.TableAlias = "a"
        oEnq = New Sales.Order.CMemberStoredValHistoryEnquiry(oTbl)
        ' The parent segment is passed through as is, with no extra condition on the history rows.
        oEnq.UserFilterWhere = Me.ParentEnquiry.GetWhereSegment
        GetChildEnquiry = oEnq
    End Function 'GetChildEnquiry

    Overrides Function GetName() As String
        GetName = "StoredScoreDeducted"
    End Function 'GetName

    Overrides Function GetText() As String
        GetText = "累计扣除积分"
    End Function 'GetText
End Class 'TStoredScoreDeductedResult
End Namespace
