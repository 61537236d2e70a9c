' Supplies the SQL pieces that the enquiry base class assembles for purchase order headers. These
' are every header field, the header table as the source, a where clause and a sort order. All
' pieces use the alias a, so the field list, source and where clause must agree on it.
Imports lbDataAccessHelper.lbnDataAccess

Namespace Purchase
''' <summary>
''' Represents  a  PurchOrderEnquiry object.
''' </summary> 
Public Class CPurchOrderEnquiry
    Inherits TMultiTblEnquiry

    ''' <summary>
    ''' Extra condition that OnGetWhereSegment joins with AND onto the where clause it builds.
    ''' </summary>
    Private m_GetSelectAll_WhereSql As String = ""
    Private m_VendorTbl As CVendorTbl = Nothing

    Public Sub New(ByVal oPurchOrderHeaderTbl As CPurchOrderHeaderTbl)
        MyBase.New(oPurchOrderHeaderTbl, lbeEnquiryFieldGetOption.Detail)
    End Sub


    Protected Overrides Function OnGetSelectedFieldList() As String
        Dim s As String
        s = MainTable.OnGetFieldList(MainTable.Fields, lbeFieldGetOption.All, "a")
        Return s
    End Function

    Protected Overrides Function OnGetSelectAllSql() As String
        Return MyBase.OnGetSelectAllSql()
    End Function

    Protected Overrides Function OnGetConnectSegment() As String
        Dim s As String
        s = MainTable.TableName & " " & "a "
        Return s
    End Function
    Protected Overrides Function OnGetWhereSegment() As String
        Dim s As String
        Dim p As String
        ' The alias is set before the base where clause is requested, so that clause is written
        ' against alias a.
        MainTable.TableAlias = "a"
        s = MainTable.GetWhereSegment_SelectAll
        p = ""
        Dim oApp As TCommonApplicationLib
        oApp = CType(MainTable.App, TCommonApplicationLib)
        p = "a.OrderType<9"
        ' Registry users get no shop filter. Any other user is limited to the shops in
        ' GetManagedShopWhereList, placed inside an IN list, for example " and a.ShopID in (1,2)".
        If oApp.CurrentUser.IsRegistryUser Then
            p = ""
        Else
            p = oApp.CurrentUser.GetManagedShopWhereList
            s &= " and a.ShopID in (" & p & ")"
        End If
        Return MainTable.MergeWhere_And(s, m_GetSelectAll_WhereSql)
    End Function
    Protected Overrides Function OnGetOrderBySegment() As String
        ' Highest PurchaseOrderID first, so the newest orders lead.
        Return "a.PurchaseOrderID desc"
    End Function
End Class
End Namespace
