' Reads Prod_ProductInventory joined to Prod_Product and changes stock through stored procedures.
' The nested record class holds one shop's stock for one product and copies it to and from the
' table fields. UpdateCoreQtys sends signed quantity changes to a stored procedure chosen by the
' database provider. For MySql and VistaDB it then calls the procedure again for each row of
' Prod_ProductSetProduct whose SetProductID is this product, scaling the change by that row's Qty.
' Undo_SalesProductInventory reverses a sale by passing the negated quantities.
Imports VIPCardLibrary.DB
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sales
Imports System.Data.SqlClient

Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnDB
Imports lbDataAccessHelper.lbnUtilities

Namespace Products
Public Class CProductInventoryTbl
	Inherits TWithShopTbl

	Public Sub New(ByVal oApp As TCommonApplicationLib, Optional ByVal bFillComboBoxItems As Boolean = False)
		MyBase.New(oApp, "Prod_ProductInventory", bFillComboBoxItems)
		pAddFields(bFillComboBoxItems)
	End Sub
	Private Sub pAddFields(ByVal bFillComboBoxItems As Boolean)
		Dim fld As TField
		With Fields

			fld = .AddNumericField("ProductID", "ProductID", 3, 0, 0)
			fld.IsPrimaryKey = True
			fld.ShowInGrid = False

			' ShopID is not added here; it already comes from TWithShopTbl. Marking it as a
			' primary key makes ProductID plus ShopID the key.
			fld = .Item("ShopID")
			fld.IsPrimaryKey = True

			fld = .AddTextField("ProductCode", "产品代码", 25)
			fld.FieldCategory = 2
			fld = .AddTextField("ProductName", "产品名称", 50)
			fld.FieldCategory = 2
			fld = .AddNumericField("UnitID", "单位", 3, 0, 0)
			fld.FieldCategory = 2
			If bFillComboBoxItems Then fld.ComboBoxFillItems.AddFrom(App.ObjectManager.EnumComboItems.AllUnitItems(), True)
			fld = .AddNumericField("PurchasePrice", "进货价", 5, 0, 0)
			fld.FieldCategory = 2
			fld = .AddNumericField("SalePrice", "销售价", 5, 0, 0)
			fld.FieldCategory = 2

			fld = .AddNumericField("TotalQty", "总进货量", 6, 0, 0)
			fld = .AddNumericField("Quantity", "库存数量", 5, 0, 0)
			fld = .AddNumericField("SalesQty", "总销售量", 5, 0, 0)
			fld = .AddTextField("Shelf", "存放位置", 10)
			fld.ShowInGrid = False
			fld = .AddNumericField("Bin", "格", 3, 0, 0)
			fld.ShowInGrid = False
			'流水帐相关的信息：
			fld = .AddDateTimeField("LastPurchDate", "最后进货日期", False)
			fld.TextFormat = "yyyy-MM-dd HH:mm"
			fld = .AddDateTimeField("LastSalesDate", "最后消费日期", False)
			fld.TextFormat = "yyyy-MM-dd HH:mm"
			fld = .AddNumericField("VendorID", "供应商", 3, 0, 0)

			.MoveFieldTo("ShopID", "ProductID")

		End With
	End Sub

	Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
	End Function
	Protected Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase
		Return New CProductInventoryRecord(Me)
	End Function

	Public Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
		' Passes False, so a table made this way does not fill the unit combo items.
		Return New CProductInventoryTbl(Me.App, False)
	End Function

	Public Overrides Function OnGetConnectSegment() As String
		' The connect segment names the inventory table "a", so the alias has to match it. The
		' inner join drops inventory rows that have no matching product for the same RegisterID.
		TableAlias = "a"
		OnGetConnectSegment = TableName & " a inner join Prod_Product b on a.RegisterID=b.RegisterID and a.ProductID=b.ProductID"
	End Function
	Public Overrides Function OnGetWhereSegment_SelectAll() As String
		Dim sWhere As String
		sWhere = ""
		' sWhere is empty, so only the base class's condition applies.
		Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, sWhere)
	End Function
	''' <summary>
	''' Each quantity is passed back negated, with the change type SalesRejected. For example, a
	''' sale recorded as TotalQty 0, Quantity -2, SalesQty -2 is undone with 0, 2, 2.
	''' </summary>
	Shared Sub Undo_SalesProductInventory(ByVal oApp As TVIPCardApplicationLib, ByVal nShopID As Integer, ByVal nProductID As Integer, ByVal fTotalQty As Double, ByVal fQuantity As Double, ByVal fSalesQty As Double)
		Dim orcd As CProductInventoryRecord
		Dim oTbl As New CProductInventoryTbl(oApp)

		' The record is built new, not loaded. ShopID and ProductID must be set before
		' UpdateCoreQtys, because that method checks ProductID > 0.
		orcd = oTbl.NewRecord(4)
		With orcd
			.ShopID = nShopID
			.ProductID = nProductID
			.ProductInvChangeType = lbeProductInvChangeType.SalesRejected
			.UpdateCoreQtys(-fTotalQty, -fQuantity, -fSalesQty)
		End With
	End Sub

	Public Class CProductInventoryRecord
		Inherits TWithShopRecord

		Public ProductID As Integer = 0
		''' <summary>
		''' TotalQty is a Double, while Quantity and SalesQty are Singles.
		''' </summary>
		Public TotalQty As Double = 0, Quantity As Single = 0, SalesQty As Single = 0, Shelf As String = "", Bin As Integer = 0
		Public LastPurchDate As Date = CFormat.ZeroDate, LastSalesDate As Date = CFormat.ZeroDate, VendorID As Integer = 0
		Public ProductInvChangeType As lbeProductInvChangeType = lbeProductInvChangeType.AdjustQty
		''' <summary>
		''' Created on first access through IncreaseData, so it is never Nothing when read through
		''' the property.
		''' </summary>
		Private m_IncreaseData As CIncreaseData = Nothing
		Public ReadOnly Property IncreaseData() As CIncreaseData
			Get
				If m_IncreaseData Is Nothing Then m_IncreaseData = New CIncreaseData
				Return m_IncreaseData
			End Get
		End Property
		''' <summary>
		''' Uses IncreaseData.StoredValueAmount as the ordered quantity.
		''' </summary>
		Public Sub UpdateCoreData()
			OnUpdateCoreData(IncreaseData)
		End Sub
		Public Sub OnUpdateCoreData(ByVal oIncreaseData As CIncreaseData)
			UpdateCoreData(oIncreaseData.StoredValueAmount)
		End Sub
		''' <summary>
		''' A positive amount counts as stock coming in and a negative one as a sale. For example, 5
		''' gives TotalQty 5, Quantity 5, SalesQty 0, and -3 gives 0, -3, -3. Zero still calls
		''' UpdateCoreQtys with all zeros.
		''' </summary>
		Public Sub UpdateCoreData(ByVal fQtyOrdered As Single)
			Dim fTotalQty As Single, fQuantity As Single, fSalesQty As Single
			fTotalQty = IIf(fQtyOrdered > 0, fQtyOrdered, 0)
			fQuantity = fQtyOrdered
			fSalesQty = IIf(fQtyOrdered < 0, fQtyOrdered, 0)
			UpdateCoreQtys(fTotalQty, fQuantity, fSalesQty)
		End Sub
		Public Sub UpdateCoreQtys(ByVal fTotalQty As Double, ByVal fQuantity As Double, ByVal fSalesQty As Double)
			Dim nValue As Integer, sSql As String, odtb As DataTable
			Dim nProductID As Integer, fSetQty As Single
			Dim oProcParams As CProcParamList

			GenerateValuesForNewRecord()
			' The update runs only when ProductID > 0 and App.ShopOwnerUserID is not empty.
			' Otherwise the reasons are added to DB.Errors and nothing is written.
			nValue = IIf((ProductID > 0) AndAlso (Len(App.ShopOwnerUserID) > 0), 1, 0)
			If nValue Then
				SetValuesToFields()
				Select Case DB.ProviderType
					Case lbeProviderType.MySql, lbeProviderType.VistaDB
						oProcParams = New CProcParamList
						With oProcParams
							.AddParam("RegisterID", RegisterID)
							.AddParam("ProductID", ProductID)
							.AddParam("ShopID", ShopID)
							.AddParam("TotalQty", fTotalQty)
							.AddParam("Quantity", fQuantity)
							.AddParam("SalesQty", fSalesQty)
							' The Shelf parameter length of 10 matches the width of the Shelf
							' field.
							.AddParam("Shelf", Shelf, , 10)
							.AddParam("Bin", Bin)
							.AddParam("OpUserID", OpUserID)
							.AddParam("ProductInvChangeType", ProductInvChangeType)
						End With
						DB.ExecProcEx("LBSINCPRODUCTINVENTORY_V1", oProcParams)

						'Update amount for set Qty
						sSql = "select * from Prod_ProductSetProduct where RegisterID=" & RegisterID & " and SetProductID=" & ProductID
						odtb = DB.GetDataTable(sSql)
						If odtb.Rows.Count > 0 Then
							For nIndex As Integer = 0 To odtb.Rows.Count - 1
								nProductID = odtb.Rows(nIndex).Item("ProductID")
								fSetQty = NZN(odtb.Rows(nIndex).Item("Qty"))
								With oProcParams
									' Reuses the same parameter list and changes only ProductID
									' and the three quantities, so RegisterID, ShopID, Shelf, Bin,
									' OpUserID and the change type carry over. For example, a
									' Quantity change of -2 with a component Qty of 3 gives -6 for
									' that component.
									.Item("ProductID").Value = nProductID
									.Item("TotalQty").Value = fTotalQty * fSetQty
									.Item("Quantity").Value = fQuantity * fSetQty
									.Item("SalesQty").Value = fSalesQty * fSetQty
								End With
								DB.ExecProcEx("LBSINCPRODUCTINVENTORY_V1", oProcParams)

							Next
						End If

					Case Else
						oProcParams = New CProcParamList
						With oProcParams
							.AddParam("RegisterID", RegisterID)
							.AddParam("ProductID", ProductID)
							.AddParam("ShopID", ShopID)
							.AddParam("ParentShopID", ParentShopID)
							.AddParam("ShopOwnerUserID", ShopOwnerUserID)
							.AddParam("TotalQty", fTotalQty)
							.AddParam("Quantity", fQuantity)
							.AddParam("SalesQty", fSalesQty)
							.AddParam("Shelf", Shelf, , 10)
							.AddParam("Bin", Bin)
							.AddParam("OpUserID", OpUserID)
							.AddParam("ProductInvChangeType", ProductInvChangeType)
						End With
						' For other providers the parent shop and shop owner are passed as well.
						' The code here calls the procedure once and has no loop over component
						' rows.
						DB.ExecProcEx("lbsIncProductSetInventory", oProcParams)

				End Select
			Else
				' Both checks run, so both error 1 and error 2 can be recorded on the same call.
				If ProductID < 1 Then
					DB.Errors.Add(1, "UpdateCoreData", "产品编号为空")
				End If
				If Len(App.ShopOwnerUserID) < 1 Then
					DB.Errors.Add(2, "UpdateCoreData", "操作店铺为空.")
				End If
			End If
		End Sub
		Public Sub New(ByVal oTable As TTableBase)
			MyBase.New(oTable)
		End Sub
		Public Sub New(ByVal oTable As TTableBase, ByVal nProductID As Integer, ByVal nShopID As Integer)
			MyBase.New(oTable)
			ProductID = nProductID
			ShopID = nShopID
			' After GetDetail the keys are set again, so the record keeps the requested ProductID
			' and ShopID whatever GetDetail leaves in them.
			GetDetail()
			ProductID = nProductID
			ShopID = nShopID
		End Sub

		''' <summary>
		''' True copies the record into the fields, and False reads the fields back. The base class
		''' is synced first. The joined product columns such as ProductCode are not copied by this
		''' record.
		''' </summary>
		Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
			MyBase.SyncWithFields(bRecordToField)

			With Table.Fields
				If bRecordToField Then
					.Item("ProductID").Value = ProductID
					.Item("ShopID").Value = ShopID
					.Item("TotalQty").Value = TotalQty
					.Item("Quantity").Value = Quantity
					.Item("SalesQty").Value = SalesQty
					.Item("Shelf").Value = Shelf
					.Item("Bin").Value = Bin
					.Item("LastPurchDate").Value = LastPurchDate
					.Item("LastSalesDate").Value = LastSalesDate
					.Item("VendorID").Value = VendorID
				Else
					ProductID = .Item("ProductID").Value
					ShopID = .Item("ShopID").Value
					TotalQty = .Item("TotalQty").Value
					Quantity = .Item("Quantity").Value
					SalesQty = .Item("SalesQty").Value
					Shelf = .Item("Shelf").Value
					Bin = .Item("Bin").Value
					LastPurchDate = .Item("LastPurchDate").Value
					LastSalesDate = .Item("LastSalesDate").Value
					VendorID = .Item("VendorID").Value
				End If
			End With
		End Sub
		Public Overrides Sub GenerateValuesForNewRecord()
			MyBase.GenerateValuesForNewRecord()
		End Sub

		Public Overrides Sub GenerateValuesForModify()
			MyBase.GenerateValuesForModify()
		End Sub

	End Class

End Class

End Namespace
