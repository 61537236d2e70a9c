' Provides two vendor lookups: a search enquiry limited to five vendor columns, and a vendor table
' variant for payment enquiries that shows the vendor type.
Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums
Namespace Purchase
Public Class CSearchVendorEnquiry
    Inherits TEnquiry

    Sub New(ByVal oVendorTbl As CVendorTbl)
        MyBase.New(oVendorTbl, False)
        Me.AddEnquiryFields("VendorID,VendorName,ContactName,CreditRating,ActiveFlag")
    End Sub

End Class

Public Class CVendorPayEnquiryTbl
    Inherits CVendorTbl

    Sub New(ByVal oApp As TCommonApplicationLib, ByVal eVendorType As lbeVendorType)
        MyBase.New(oApp, eVendorType, True)
        Me.Fields("VendorType").ShowInGrid = True
        Me.Fields("VendorType").Text = "往来类型"
    End Sub
    ''' <summary>
    ''' This fixed column list replaces whatever the base table would return, whatever arguments are
    ''' passed.
    ''' </summary>
    Public Overrides Function OnGetFieldList(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        Return "RegisterID,VendorID,VendorName,AddressLine4,MobilePhoneNo,ContactName,VendorType,PayAmount"
    End Function

End Class
End Namespace
