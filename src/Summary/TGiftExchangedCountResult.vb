' Holds a gift-exchange figure passed in by the caller and drills down into the member gift
' exchange table, filtered by the parent enquiry.
Namespace Summary
Public Class TGiftExchangedCountResult
    Inherits TChildResultBase

    Sub New(ByVal oParentEnquiry As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate, _
            ByVal dResult As Double)
        MyBase.New(oParentEnquiry, dResult)
    End Sub 'New

    Overrides Function GetChildEnquiry() As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate
        Dim oTbl As Sales.CMemberExchangeGiftTbl
        oTbl = New Sales.CMemberExchangeGiftTbl(Me.App, True, Nothing)
        ' Alias a matches the a. column prefix used by the summary filters, such as a.OpUserID and
        ' a.ShopID; the table itself is returned as the child enquiry.
        oTbl.TableAlias = "a"
        oTbl.UserFilterWhere = Me.ParentEnquiry.GetWhereSegment
        GetChildEnquiry = oTbl
    End Function 'GetChildEnquiry

    Overrides Function GetName() As String
        GetName = "GiftExchangedCount"
    End Function 'GetName

    Overrides Function GetText() As String
        GetText = "积分换礼品数量"
    End Function 'GetText
End Class 'TGiftExchangedCountResult
End Namespace
