' Lists products whose stock has fallen below the warning level. It joins Prod_Product (a) to its
' category (b) and to inventory (c). The warning level is the product's SafetyStockLevel, or the
' category's when the product's level is below 1. The constructor adds the extra columns to the
' product table's fields and replaces the enquiry column list. Every SQL-building override sets
' the main table alias to "a" to match the joins.
Imports VIPCardLibrary.Enums
Imports lbDataAccessHelper.lbnDataAccess

Namespace Products
Public Class CProductWarningEnquiry
	Inherits TMultiTblEnquiry

	Public Sub New(ByVal oProductTbl As CProductTbl)
		MyBase.New(oProductTbl, CType(9, lbeEnquiryFieldGetOption))

		With oProductTbl.Fields
			.InsertAfter("ProductName", "CategoryName", "产品类别", 0, 2)
			.InsertAfter("ProductName", "Quantity", "库存数量", 0, 3)
			.InsertAfter("ProductName", "ShopID", "店铺", 2, 3)
			Dim sFormula As String, fld As TField
			' For example, a product level of 0 with a category level of 10 gives 10, while a
			' product level of 5 gives 5.
			sFormula = "(case when a.SafetyStockLevel<1 then b.SafetyStockLevel else a.SafetyStockLevel end) as SafetyStockLvl"
			fld = .AddFormulaField("SafetyStockLvl", "预警数量", sFormula, sFormula)

			' The list is cleared and rebuilt, so only these fields are shown, in this order.
			EnquiryFields.Clear()
			EnquiryFields.Add(.Item("RegisterID"))
			EnquiryFields.Add(.Item("ProductID"))
			EnquiryFields.Add(.Item("ProductCode"))
			EnquiryFields.Add(.Item("ProductName"))
			EnquiryFields.Add(.Item("Quantity"))
			With .Item("Quantity")
				.TextFormat = "0"
			End With
			EnquiryFields.Add(.Item("SafetyStockLvl"))
			With .Item("SafetyStockLvl")
				.TextFormat = "0"
			End With
			EnquiryFields.Add(.Item("SalePrice"))
			EnquiryFields.Add(.Item("ShopID"))
		End With
	End Sub
	Protected Overrides Function OnGetSelectAllSql() As String
		MainTable.TableAlias = "a"
		Return MyBase.OnGetSelectAllSql()
	End Function
	Protected Overrides Function OnGetConnectSegment() As String
		MainTable.TableAlias = "a"
		OnGetConnectSegment = ""
		OnGetConnectSegment = "Prod_Product a inner join Prod_ProductCategory b on a.RegisterID=b.RegisterID and a.CategoryID=b.CategoryID" _
			& " inner join Prod_ProductInventory c on a.RegisterID=c.RegisterID and a.ProductID=c.ProductID"
	End Function
	Protected Overrides Function OnGetWhereSegment() As String
		MainTable.TableAlias = "a"
		OnGetWhereSegment = MainTable.GetWhereSegment_SelectAll
		' This repeats the CASE expression from the SafetyStockLvl formula, so the two must be
		' changed together. Quantity 3 against a level of 5 is listed, while equal values are not.
		OnGetWhereSegment = MainTable.MergeWhere_And(OnGetWhereSegment, "b.CategoryType=1 and c.Quantity<(case when a.SafetyStockLevel<1 then b.SafetyStockLevel else a.SafetyStockLevel end)")
		' The user's own filter is added last, on top of the low-stock condition.
		OnGetWhereSegment = MainTable.MergeWhere_And(OnGetWhereSegment, UserFilterWhere)
	End Function

End Class

End Namespace
