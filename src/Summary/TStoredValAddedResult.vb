' Holds the StoredValAdded figure exactly as passed in. It drills down into member stored-value
' history through an enquiry built over CMemberStoredValHistoryTblEx and filtered by the parent
' segment.
Namespace Summary
Public Class TStoredValAddedResult
    Inherits TChildResultBase
    Sub New(ByVal oParentEnquiry As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate, _
            ByVal dResult As Double)
        MyBase.New(oParentEnquiry, dResult)
    End Sub 'New

    Overrides Function GetChildEnquiry() As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate
        Dim oEnq As Sales.Order.CMemberStoredValHistoryEnquiry
        Dim oTbl As New Sales.CMemberStoredValHistoryTblEx(Me.App)
        ' Alias a lines the table up with the a. prefix the parent's where segment uses.
        oTbl.TableAlias = "a"
        oEnq = New Sales.Order.CMemberStoredValHistoryEnquiry(oTbl)
        ' Each call creates a new table and enquiry; only the parent segment filters it.
        oEnq.UserFilterWhere = Me.ParentEnquiry.GetWhereSegment
        GetChildEnquiry = oEnq
    End Function 'GetChildEnquiry

    Overrides Function GetName() As String
        GetName = "StoredValAdded"
    End Function 'GetName

    Overrides Function GetText() As String
        GetText = "累计储值增加"
    End Function 'GetText
End Class 'TStoredValAddedResult
End Namespace
