' Holds a new-member figure from the caller and drills down into the member table under the parent
' enquiry's filter.
Namespace Summary
Public Class TNewMemberCountResult
    Inherits TChildResultBase

    Sub New(ByVal oParentEnquiry As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate, _
            ByVal dResult As Double)
        MyBase.New(oParentEnquiry, dResult)
    End Sub 'New

    Overrides Function GetChildEnquiry() As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate
        Dim oTbl As Sales.CMemberTbl
        oTbl = New Sales.CMemberTbl(Me.App, True, True)
        ' Alias a matches the a. prefix of the summary filters, so the parent's where segment
        ' resolves against this table.
        oTbl.TableAlias = "a"
        ' Turns off the leading checked column and its editing, so the drill-down grid shows no
        ' editable selection column.
        With oTbl.GridOpArgs
            .InsertCheckedColumnAtFirst = False
            .EditableCheckedColumn = False
        End With
        oTbl.UserFilterWhere = Me.ParentEnquiry.GetWhereSegment
        GetChildEnquiry = oTbl
    End Function 'GetChildEnquiry

    Overrides Function GetName() As String
        GetName = "NewMemberCount"
    End Function 'GetName

    Overrides Function GetText() As String
        GetText = "新增会员数量"
    End Function 'GetText
End Class 'TNewMemberCountResult
End Namespace
