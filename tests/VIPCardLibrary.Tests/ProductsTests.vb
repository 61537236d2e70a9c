Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary
Imports VIPCardLibrary.Products

Public Class ProductsTests

    ''' <summary>A category, a unit and a product as the product screen adds them.</summary>
    Private Shared Function AddProduct(ByVal oTbl As CProductTbl, ByVal sCode As String, ByVal nCategID As Integer, Optional ByVal fPrice As Single = 0) As CProductTbl.CProductRecord
        Dim oRec As CProductTbl.CProductRecord = oTbl.NewRecord(lbeRecordState.NewAdd)
        oRec.ProductCode = sCode : oRec.ProductName = "品" & sCode : oRec.CategoryID = nCategID : oRec.SalePrice = fPrice
        Assert.True(oRec.SubmitExtend(False), "product not stored: " & sCode)
        Return oRec
    End Function

    Private Shared Function AddCategory(ByVal oApp As TCommonApplicationLib, ByVal sName As String, Optional ByVal nParentID As Integer = 0, Optional ByVal nSafety As Short = 0, Optional ByVal eType As lbeCategoryType = lbeCategoryType.普通项目) As Integer
        Dim oRec As CProductCategoryTbl.CProductCategoryRecord = New CProductCategoryTbl(oApp, True).NewRecord(lbeRecordState.NewAdd)
        oRec.CategoryName = sName : oRec.ParentID = nParentID : oRec.SafetyStockLevel = nSafety : oRec.CategoryType = eType
        Assert.True(oRec.SubmitExtend(False), "category not stored: " & sName)
        Return oRec.CategoryID
    End Function

    ''' <summary>The logged-on user's operating shop, as the shop screen stores it.</summary>
    Private Shared Sub AddOpShop(ByVal oApp As TVIPCardApplicationLib)
        Dim oShop As VIPCardLibrary.Sales.CShopTbl.CShopRecord = New VIPCardLibrary.Sales.CShopTbl(oApp, False).NewRecord(lbeRecordState.NewAdd)
        oShop.ShopID = oApp.OpShopID : oShop.ShopName = "总店"
        Assert.True(oShop.SubmitExtend(False), "shop not stored")
    End Sub

    ''' <summary>Runs the action and answers each message box it shows with its Yes button; returns their texts.</summary>
    Private Shared Function AnswerYes(ByVal oAction As Action) As List(Of String)
        Dim oTexts As New List(Of String)
        Dim oTimer As New Timer With {.Interval = 50}
        AddHandler oTimer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        Dim oYes = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.DialogResult = DialogResult.Yes)
                                        If oYes IsNot Nothing Then oTexts.Add(f.Text) : oYes.PerformClick()
                                    Next
                                End Sub
        oTimer.Start()
        Try
            oAction()
        Finally
            oTimer.Dispose()
        End Try
        Return oTexts
    End Function

    Private Shared Function Scalar(ByVal oApp As TCommonApplicationLib, ByVal sSql As String) As Object
        Dim dt As DataTable = oApp.DB.GetDataTable(sSql)
        Assert.False(oApp.DB.HasError(), sSql)
        Return If(dt.Rows.Count > 0, dt.Rows(0)(0), Nothing)
    End Function

    <Fact>
    Public Sub J63_ProductMasterAddFindStockDelete()
        Dim oApp = NewLoggedOnApp()
        AddOpShop(oApp)
        Dim nCateg As Integer = AddCategory(oApp, "饮料", nSafety:=7)
        Dim oTbl As New CProductTbl(oApp, lbeProductType.Normal, False)
        Assert.Equal("0000000001", oTbl.CreateNewProductID())
        Dim oA = AddProduct(oTbl, "A01", nCateg, 12.5)
        Dim oB = AddProduct(oTbl, "B01", nCateg)
        Assert.Equal("0000000003", oTbl.CreateNewProductID())

        Dim oFound As CProductTbl.CProductRecord = oTbl.NewRecord(lbeRecordState.ReadOnly)
        Assert.True(oFound.GetDetailExtend("A01"))
        Assert.Equal(oA.ProductID, oFound.ProductID)
        Assert.Equal(12.5F, oFound.SalePrice)
        Assert.Equal(7.0F, oFound.GetSafetyStockLevel())
        Assert.False(oFound.GetDetailExtend("ZZ"))
        Assert.Equal(0, oFound.ProductID)

        ' Stock in 10, sold 4: 6 on hand in the operating shop; EmptyQtys zeroes it.
        Dim oInv As CProductInventoryTbl.CProductInventoryRecord = New CProductInventoryTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        oInv.ProductID = oA.ProductID : oInv.ShopID = oApp.OpShopID
        oInv.UpdateCoreData(10) : oInv.UpdateCoreData(-4)
        Assert.Equal(6.0F, oA.GetInventoryQty())
        oTbl.EmptyQtys()
        Assert.Equal(0.0F, oA.GetInventoryQty())

        ' Sold: refused; DeleteForever (confirmed) removes it and its rows.
        oApp.DB.NonQuery("insert into Sales_SalesOrderDetail (RegisterID, ProductID) values (" & oA.RegisterID & "," & oA.ProductID & ")")
        Assert.False(oA.CanDelete())
        Assert.True(oB.CanDelete())
        oApp.DB.Errors.Clear()
        Dim oMsgs = AnswerYes(Sub() oA.DeleteForever())
        Console.WriteLine("MSGS: " & String.Join("|", oMsgs) & " ERR: " & oApp.DB.Errors.Count)
        Assert.Equal(0L, CLng(Scalar(oApp, "select count(*) from Prod_Product where ProductID=" & oA.ProductID)))
        Assert.Equal(0L, CLng(Scalar(oApp, "select count(*) from Sales_SalesOrderDetail")))
        Assert.Equal(0L, CLng(Scalar(oApp, "select count(*) from Prod_ProductInventory")))
        Assert.Equal(1L, CLng(Scalar(oApp, "select count(*) from Prod_Product")))
    End Sub

End Class
