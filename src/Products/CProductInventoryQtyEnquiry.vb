' Lists how much stock each shop holds, from Prod_ProductInventory, as a read-only enquiry that
' can be limited to one product. The product ID, if one is given, is set before the fields are
' built. When the enquiry selects all rows, the WHERE clause joins three parts: the product
' filter, a shop filter taken from the ShopID combo items, and the base class's own condition.
' OnNewRecord returns Nothing, so this table never builds record objects.
Imports System.Data.SqlClient
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports lbDataAccessHelper.lbnDB

Namespace Products
Public Class CProductInventoryQtyEnquiry
	Inherits TVIPCardTable

	''' <summary>
	''' -1 means no product filter. Any other value, 0 included, adds a ProductID condition.
	''' </summary>
	Private m_ProductID As Integer = -1

	Public Sub New(ByVal oApp As TCommonApplicationLib)
		MyBase.New(oApp, "Prod_ProductInventory")
		pAddFields()
	End Sub
	Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal nProductID As Integer)
		MyBase.New(oApp, "Prod_ProductInventory")
		Me.ProductID = nProductID
		pAddFields()
	End Sub
	Private Sub pAddFields()
		Dim fld As TField
		With Fields

			fld = .AddNumericField("ProductID", "ProductID", 3, 0, 0)
			fld.IsPrimaryKey = True
			fld.ShowInGrid = False

			fld = .AddNumericField("ShopID", "店铺", 3, 0, 0)
			fld.IsPrimaryKey = True
			' These combo items are the shops the user can choose from.
			' OnGetWhereSegment_SelectAll also uses them to limit which rows are returned.
			fld.ComboBoxFillItems.AddFrom(App.UserShopComboBoxFillItems(False), True)

			fld = .AddNumericField("TotalQty", "总进货量", 6, 0, 0)
			fld.ShowInGrid = False
			fld = .AddNumericField("Quantity", "库存量", 5, 0, 0)
			fld.ShowInGrid = True
			fld = .AddNumericField("SalesQty", "总销售量", 5, 0, 0)
			fld.ShowInGrid = False

		End With
	End Sub
	Public Property ProductID() As Integer
		Get
			Return m_ProductID
		End Get
		Set(ByVal Value As Integer)
			m_ProductID = Value
		End Set
	End Property

	Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
	End Function
	Protected Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase
		Return Nothing
	End Function

	Public Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
		' Uses the one-argument constructor, so the new table has no product filter (ProductID
		' stays -1).
		Return New CProductInventoryQtyEnquiry(Me.App)
	End Function
	Public Overrides Function OnGetWhereSegment_SelectAll() As String
		Dim sWhere As String, sWhere2 As String
		' For example, ProductID 12 with shop keys "1,3" gives "ProductID=12" and "ShopID in
		' (1,3)", and MergeWhere_And joins the two.
		sWhere = IIf(m_ProductID > -1, "ProductID=" & m_ProductID, "")
		sWhere2 = Fields.Item("ShopID").ComboBoxFillItems.GetWhereKeyList
		' If the key list is empty, no shop condition is added.
		If Len(sWhere2) > 0 Then sWhere2 = "ShopID in (" & sWhere2 & ")"
		sWhere = MergeWhere_And(sWhere, sWhere2)
		Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, sWhere)
	End Function

End Class

End Namespace
