' Builds a multi-table enquiry that lists the shop owner's products from the product view, aliased
' a, next to one shop's inventory row, for inventory adjustment. The constructor reshapes the
' view's field list and picks the enquiry columns. The base class then asks the overrides for the
' select list, the join and the where clause. Each override sets MainTable.TableAlias to "a"
' first, because every piece of SQL here names the view as a. The shop id passed to the
' constructor is shared by the join and the where clause, and GetProductFilterWhere turns search
' text into a condition on the view's columns.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Namespace Products
Public Class CProductInvEnquiryForAdjust
    Inherits lbDataAccessHelper.lbnDataAccess.TMultiTblEnquiry

    Private m_ShopID As Integer = 0
    Public ReadOnly Property ShopID() As Integer
        Get
            Return m_ShopID
        End Get

    End Property

    Public Sub New(ByVal oProductTbl As CProductWithCategoryView, ByVal nShopID As Integer)

        MyBase.New(oProductTbl, lbDataAccessHelper.lbnDataAccess.lbeEnquiryFieldGetOption.lbgDefault)
        Dim oFields As lbDataAccessHelper.lbnDataAccess.TFieldList

        m_ShopID = nShopID

        ' Any existing OpUserID and ShopID fields are removed, so the InsertAfter calls below add
        ' them again without meeting a field of the same name.
        If oProductTbl.Fields.ContainsKey("OpUserID") Then
            oProductTbl.Fields.Remove("OpUserID")
        End If
        If oProductTbl.Fields.ContainsKey("ShopID") Then
            oProductTbl.Fields.Remove("ShopID")
        End If
        ' Each insert goes right after ProductName, so the last one ends up first: the resulting
        ' order is ProductName, OpUserID, ShopID, Quantity.
        oProductTbl.Fields.InsertAfter("ProductName", _
                                      "Quantity", "库存数量", lbDataAccessHelper.lbnDataAccess.MyDataCategory.NumericData, CType(3, lbDataAccessHelper.lbnDataAccess.lbeFieldCategory))
        oProductTbl.Fields.InsertAfter("ProductName", _
                                       "ShopID", "店铺", lbDataAccessHelper.lbnDataAccess.MyDataCategory.lbgString, CType(3, lbDataAccessHelper.lbnDataAccess.lbeFieldCategory))
        oProductTbl.Fields.InsertAfter("ProductName", _
                                     "OpUserID", "操作员", lbDataAccessHelper.lbnDataAccess.MyDataCategory.lbgString, CType(3, lbDataAccessHelper.lbnDataAccess.lbeFieldCategory))

        oFields = oProductTbl.Fields
        ' EnquiryFields is cleared and refilled, so only the columns added here, in this order,
        ' make up the enquiry.
        With EnquiryFields
            .Clear()
            'ID
            .Add(oFields("RegisterID"))
            .Add(oFields("ProductID"))
            'Name
            .Add(oFields("ProductCode"))
            .Add(oFields("ProductName"))
            .Add(oFields("Specification"))
            .Add(oFields("ShortCut"))
            oFields("ShortCut").ShowInGrid = True
            .Add(oFields("Quantity"))
            'set the TextFormat property
            oFields("Quantity").TextFormat = "0"

            .Add(oFields("SafetyStockLevel"))
            oFields("SafetyStockLevel").TextFormat = "0"
            .Add(oFields("SalePrice"))
            .Add(oFields("ShopID"))
            .Add(oFields("OpUserID"))
            oFields("OpUserID").ShowInGrid = True
            oFields("OpUserID").Hidden = False
        End With
        oFields = Nothing
    End Sub

    Protected Overrides Function OnGetSelectAllSql() As String
        MainTable.TableAlias = "a"
        Return MyBase.OnGetSelectAllSql()
    End Function

    Protected Overrides Function OnGetConnectSegment() As String
        MainTable.TableAlias = "a"
        Dim oApp As TCommonApplicationLib
        Dim sConnect As String = ""
        oApp = Me.App
        ' The owner and shop tests sit in the ON clause of the left join. A product with no
        ' inventory row for this shop therefore still appears, with its c columns null.
        sConnect = "lbvProductWithCategory a left outer join Prod_ProductInventory c on a.RegisterID=c.RegisterID and a.ProductID=c.ProductID and a.ShopOwnerUserID=" & oApp.ShopOwnerUserID & " and " & m_ShopID & "=c.ShopID"
        Return sConnect
    End Function

    Function GetProductFilterWhere(ByVal sSearchText As String) As String
        Dim sWhere As String = ""
        Dim sLikeString As String = ""

        ' Empty search text gives an empty condition, which adds nothing when it is merged.
        If Len(sSearchText) < 1 Then
            Return ""
        End If
        ' Text that contains Chinese characters is matched against name and specification. Other
        ' text is matched against code, shortcut and specification, with the ShortCut pattern
        ' upper-cased.
        If IfExistChinaWord(sSearchText) Then
            sLikeString = MainTable.DB.AddNCLike(sSearchText)
            sWhere = "( a.ProductName like " & sLikeString & _
                     " or a.Specification like " & sLikeString & ")"
        Else
            sLikeString = MainTable.DB.AddCLike(sSearchText)
            sWhere = "(a.ProductCode like " & sLikeString & _
                     " or a.ShortCut like " & UCase(sLikeString) & _
                     " or a.Specification like " & sLikeString & ")"
        End If
        Return sWhere
    End Function

    Protected Overrides Function OnGetWhereSegment() As String
        Dim sWhere As String
        Dim sWhere_shopid As String
        Dim oApp As TVIPCardApplicationLib

        MainTable.TableAlias = "a"
        sWhere = MainTable.GetWhereSegment_SelectAll

        oApp = Me.App
        sWhere = MainTable.MergeWhere_And(sWhere, _
                 "a.CategoryType=1 and " & _
                 "a.ShopOwnerUserID=" & oApp.ShopOwnerUserID)
        sWhere_shopid = ""
        ' IsNull maps a missing inventory row to m_ShopID, so products without stock still pass.
        ' With shop 5, a null c.ShopID becomes 5, and 5=5 holds.
        sWhere_shopid = Me.App.DB.AddIsNull("c.ShopID", m_ShopID) & "=" & m_ShopID
        sWhere = MainTable.MergeWhere_And(sWhere, sWhere_shopid)
        ' The caller's UserFilterWhere is merged last, after the category, owner and shop limits.
        Return MainTable.MergeWhere_And(sWhere, Me.UserFilterWhere)
    End Function
End Class
End Namespace
