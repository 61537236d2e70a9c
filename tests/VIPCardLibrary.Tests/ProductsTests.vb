' Tests of the product, stock, gift, vendor and spreadsheet import/export code, run against a
' fresh logged-on application per test. Each test builds its rows through the library's own record
' objects: NewRecord, setting fields, then SubmitExtend. It then checks the outcome either through
' the library's enquiries or with raw SQL through the application's DB object. Private helpers add
' categories and products, read single values, and click Yes on modal boxes. Two nested classes
' stand in for a spreadsheet and for a grid, so import and export can be traced cell by cell.
Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Products

''' <summary>
''' Every Fact creates its own application, so IDs restart in each test; several asserts depend on
''' that, such as the literal category id 3 and product id 1.
''' </summary>
Public Class ProductsTests

    ''' <summary>Each test starts as a host's first application (units ask CProductTbl.DefaultTbl before a delete).</summary>
    Public Sub New()
        UnbindDefaultTables()
    End Sub

    ''' <summary>A category, a unit and a product as the product screen adds them.</summary>
    Private Shared Function AddProduct(ByVal oTbl As CProductTbl, ByVal sCode As String, ByVal nCategID As Integer, Optional ByVal fPrice As Single = 0) As CProductTbl.CProductRecord
        ' Returns the record after it is stored, so callers can read its generated ProductID and
        ' RegisterID or change fields and submit again.
        Dim oRec As CProductTbl.CProductRecord = oTbl.NewRecord(lbeRecordState.NewAdd)
        ' The name is the code with a fixed prefix, so every product has a non-empty name without
        ' the caller giving one.
        oRec.ProductCode = sCode : oRec.ProductName = "品" & sCode : oRec.CategoryID = nCategID : oRec.SalePrice = fPrice
        Assert.True(oRec.SubmitExtend(False), "product not stored: " & sCode)
        Return oRec
    End Function

    Private Shared Function AddCategory(ByVal oApp As TCommonApplicationLib, ByVal sName As String, Optional ByVal nParentID As Integer = 0, Optional ByVal nSafety As Short = 0, Optional ByVal eType As lbeCategoryType = lbeCategoryType.普通项目) As Integer
        ' Each call makes a new category table, so categories can be added before or between
        ' product tables without sharing a current record.
        Dim oRec As CProductCategoryTbl.CProductCategoryRecord = New CProductCategoryTbl(oApp, True).NewRecord(lbeRecordState.NewAdd)
        oRec.CategoryName = sName : oRec.ParentID = nParentID : oRec.SafetyStockLevel = nSafety : oRec.CategoryType = eType
        Assert.True(oRec.SubmitExtend(False), "category not stored: " & sName)
        ' CategoryID is read after the submit because it is the stored id that products and child
        ' categories point at.
        Return oRec.CategoryID
    End Function

    ''' <summary>Runs the action and answers each message box it shows with its Yes button; returns their texts.</summary>
    Private Shared Function AnswerYes(ByVal oAction As Action) As List(Of String)
        ' Collects the Text of each box-like form that the timer finds open; callers assert on how
        ' many there are.
        Dim oTexts As New List(Of String)
        ' A 50 ms forms timer fires on the UI thread while a modal box pumps messages, so it can
        ' reach the box that the action is blocked on.
        Dim oTimer As New Timer With {.Interval = 50}
        AddHandler oTimer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        ' Matches by type name, so only forms whose class name
                                        ' contains that word are answered; setting DialogResult on
                                        ' a modal form closes it and lets the action continue.
                                        If f.GetType().Name.Contains("MessageBox") Then oTexts.Add(f.Text) : f.DialogResult = DialogResult.Yes
                                    Next
                                End Sub
        oTimer.Start()
        Try
            oAction()
        Finally
            ' Disposing in Finally stops the timer even when the action throws, so no later box in
            ' the test is answered by accident.
            oTimer.Dispose()
        End Try
        Return oTexts
    End Function

    Private Shared Function Scalar(ByVal oApp As TCommonApplicationLib, ByVal sSql As String) As Object
        Dim dt As DataTable = oApp.DB.GetDataTable(sSql)
        ' The SQL itself is the failure message, so a broken query shows what was run.
        Assert.False(oApp.DB.HasError(), sSql)
        ' No rows gives Nothing rather than an error, which lets a test assert that a row has
        ' gone, as after the category delete.
        Return If(dt.Rows.Count > 0, dt.Rows(0)(0), Nothing)
    End Function

    <Fact>
    Public Sub ProductMasterAddFindStockDelete()
        Dim oApp = NewLoggedOnApp()
        Dim nCateg As Integer = AddCategory(oApp, "饮料", nSafety:=7)
        Dim oTbl As New CProductTbl(oApp, lbeProductType.Normal, False)
        ' New product IDs are ten zero-padded digits, one past the highest stored: 1 on an empty
        ' table, then 3 after the two products below.
        Assert.Equal("0000000001", oTbl.CreateNewProductID())
        Dim oA = AddProduct(oTbl, "A01", nCateg, 12.5)
        Dim oB = AddProduct(oTbl, "B01", nCateg)
        Assert.Equal("0000000003", oTbl.CreateNewProductID())

        Dim oFound As CProductTbl.CProductRecord = oTbl.NewRecord(lbeRecordState.ReadOnly)
        Assert.True(oFound.GetDetailExtend("A01"))
        Assert.Equal(oA.ProductID, oFound.ProductID)
        Assert.Equal(12.5F, oFound.SalePrice)
        ' The product's own safety level was never set, so 7 is the category's level; compare the
        ' warning test, where the product's own 5 wins.
        Assert.Equal(7.0F, oFound.GetSafetyStockLevel())
        ' A failed lookup returns False and leaves the record's ProductID at 0 instead of keeping
        ' the earlier hit.
        Assert.False(oFound.GetDetailExtend("ZZ"))
        Assert.Equal(0, oFound.ProductID)

        ' Count products: sets and products of service (计次) categories only.
        AddProduct(New CProductTbl(oApp, lbeProductType.ProductSet, False), "S01", nCateg)
        AddProduct(oTbl, "W01", AddCategory(oApp, "洗车", eType:=lbeCategoryType.计次项目))
        ' Only S01 (a set) and W01 (in a count-type category) are expected back; A01 and B01 are
        ' normal products in a normal category.
        Dim oCount As New CProductTbl(oApp, lbeProductType.OnlyEnquiryAll, True)
        oCount.LoadCountProducts()
        Assert.Equal({"S01", "W01"}, Enumerable.Range(0, oCount.Rows.Count).Select(Function(i) CType(oCount.Rows(i), CProductTbl.CProductRecord).ProductCode).OrderBy(Function(c) c).ToArray())

        ' Stock in 10, sold 4: 6 on hand in the operating shop; EmptyQtys zeroes it.
        Dim oInv As CProductInventoryTbl.CProductInventoryRecord = New CProductInventoryTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        oInv.ProductID = oA.ProductID : oInv.ShopID = oApp.OpShopID
        ' No submit comes first: the two moves alone create and update the stock row, 10 in then 4
        ' out, giving 6 on hand.
        oInv.UpdateCoreData(10) : oInv.UpdateCoreData(-4)
        Assert.Equal(6.0F, oA.GetInventoryQty())
        ' The zeroing is called on the table but read back through product A's own record, so it
        ' must reach the stored stock row.
        oTbl.EmptyQtys()
        Assert.Equal(0.0F, oA.GetInventoryQty())

        ' Sold: refused; DeleteForever (confirmed) removes it and its rows.
        oApp.DB.NonQuery("insert into Sales_SalesOrderDetail (RegisterID, ProductID) values (" & oA.RegisterID & "," & oA.ProductID & ")")
        Assert.False(oA.CanDelete())
        Assert.True(oB.CanDelete())
        ' Clears any errors left by the earlier checks, so the later Scalar checks that follow the
        ' delete do not fail on stale state.
        oApp.DB.Errors.Clear()
        Dim oMsgs = AnswerYes(Sub() oA.DeleteForever())
        ' Exactly one box is expected: the single confirmation that DeleteForever asks before
        ' removing a sold product.
        Assert.Single(oMsgs)
        Assert.Equal(0L, CLng(Scalar(oApp, "select count(*) from Prod_Product where ProductID=" & oA.ProductID)))
        ' The sales detail and stock rows of A are removed together with A, leaving both tables
        ' empty.
        Assert.Equal(0L, CLng(Scalar(oApp, "select count(*) from Sales_SalesOrderDetail")))
        Assert.Equal(0L, CLng(Scalar(oApp, "select count(*) from Prod_ProductInventory")))
        ' Four products were added (A01, B01, S01, W01); with A01 gone, three remain.
        Assert.Equal(3L, CLng(Scalar(oApp, "select count(*) from Prod_Product")))
    End Sub

    <Fact>
    Public Sub StockMovesProductsSetItemsAndSubProducts()
        Dim oApp = NewLoggedOnApp()
        Dim nCateg As Integer = AddCategory(oApp, "饮料")
        Dim oTbl As New CProductTbl(oApp)
        Dim oA = AddProduct(oTbl, "A01", nCateg), oB = AddProduct(oTbl, "B01", nCateg)
        Dim oSetTbl As New CProductTbl(oApp, lbeProductType.ProductSet, False)
        ' The set table's current record is the same object its set-item table is bound to, so
        ' items added there belong to the set being edited.
        Assert.Same(oSetTbl.CurRecord, oSetTbl.ProductSetProductTbl.ProductSetRecord)
        Dim oSet As CProductTbl.CProductSetRecord = AddProduct(oSetTbl, "S01", nCateg)
        Dim oItems As New CProductSetProductTbl(oApp, oSet)
        ' Set S01 is made of 2 of A and 1 of B; these quantities drive the stock moves below.
        For Each x In {Tuple.Create(oA.ProductID, 2.0F), Tuple.Create(oB.ProductID, 1.0F)}
            Dim oItem As CProductSetProductTbl.CProductSetProductRecord = oItems.NewRecord(lbeRecordState.NewAdd)
            oItem.ProductID = x.Item1 : oItem.Qty = x.Item2
            Assert.True(oItem.SubmitExtend(False))
        Next
        Dim oInvTbl As New CProductInventoryTbl(oApp)
        Dim Move = Sub(nProductID As Integer, fQty As Single)
                       Dim oInv As CProductInventoryTbl.CProductInventoryRecord = oInvTbl.NewRecord(lbeRecordState.NewAdd)
                       oInv.ProductID = nProductID : oInv.ShopID = oApp.OpShopID
                       oInv.UpdateCoreData(fQty)
                   End Sub
        Move(oA.ProductID, 10) : Move(oB.ProductID, 10)
        ' Three sets sold: A falls by 3 x 2, B by 3 x 1.
        Move(oSet.ProductID, -3)
        ' The columns are read in the order TotalQty, Quantity, SalesQty, matching the arrays
        ' asserted below.
        Dim Row = Function(nID As Integer) oApp.DB.GetDataTable("select TotalQty, Quantity, SalesQty from Prod_ProductInventory where ProductID=" & nID).Rows(0)
        ' Trace: A had 10 in; 3 sets × 2 each = 6 sold, so total 10, on hand 4, sold 6.
        Assert.Equal({10.0, 4.0, 6.0}, Row(oA.ProductID).ItemArray.Select(Function(v) CDbl(v)).ToArray())
        Assert.Equal({10.0, 7.0, 3.0}, Row(oB.ProductID).ItemArray.Select(Function(v) CDbl(v)).ToArray())
        ' The set has no stock of its own: on hand goes to −3 and sold to 3, while its total stays
        ' 0.
        Assert.Equal({0.0, -3.0, 3.0}, Row(oSet.ProductID).ItemArray.Select(Function(v) CDbl(v)).ToArray())
        ' The sale undone puts the items back.
        CProductInventoryTbl.Undo_SalesProductInventory(oApp, oApp.OpShopID, oSet.ProductID, 0, -3, -3)
        Assert.Equal(10.0F, oA.GetInventoryQty())
        Assert.Equal(0.0, CDbl(Row(oA.ProductID)("SalesQty")))
        ' No product: nothing written, the reason in Errors.
        Move(0, 5)
        ' The exact error text is compared, so changing that message breaks this test.
        Assert.Equal("产品编号为空", oApp.DB.Errors.LastError.Message)
        oApp.DB.Errors.Clear()

        ' A sub-product's stock: 5 in, 2 out.
        Dim oSub As CSubProductTbl.CSubProductRecord = New CSubProductTbl(oApp, oA).NewRecord(lbeRecordState.NewAdd)
        oSub.Note = "红色"
        Assert.True(oSub.SubmitExtend(False))
        Dim oSubInv As CSubProductInventoryTbl.CSubProductInventoryRecord = New CSubProductInventoryTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        oSubInv.SubProductID = oSub.SubProductID : oSubInv.ShopID = oApp.OpShopID
        ' Unlike the product stock above, this row is stored before its quantities move.
        Assert.True(oSubInv.SubmitExtend(False))
        oSubInv.UpdateCoreData(5) : oSubInv.UpdateCoreData(-2)
        ' The join matches on both RegisterID and SubProductID, so only this owner's sub-product
        ' row is paired with its stock.
        Dim oSubRow = oApp.DB.GetDataTable("select ProductID, TotalQty, Quantity, SalesQty from Prod_SubProductInventory i inner join Prod_SubProduct s on i.RegisterID=s.RegisterID and i.SubProductID=s.SubProductID").Rows(0)
        ' Trace: 5 in, 2 out, so total 5, on hand 3 and sold 2, all under A's ProductID.
        Assert.Equal({CDbl(oA.ProductID), 5.0, 3.0, 2.0}, oSubRow.ItemArray.Select(Function(v) CDbl(v)).ToArray())

        ' An adjustment recorded, read back with the product's code.
        Dim oAdjTbl As New CInventoryAdjustHistoryTbl(oApp)
        Dim oAdj As CInventoryAdjustHistoryTbl.CInventoryAdjustHistoryRecord = oAdjTbl.NewRecord(lbeRecordState.NewAdd)
        oAdj.ShopID = oApp.OpShopID : oAdj.ProductID = oA.ProductID : oAdj.QtyBeforeAdjust = 10 : oAdj.QtyAfterAdjust = 8 : oAdj.QtyAdjusted = -2 : oAdj.AdjustNote = "盘点"
        Assert.True(oAdj.SubmitExtend(False))
        Dim dtAdj As DataTable = oApp.DB.GetDataTable(oAdjTbl.GetSelectAllSql())
        ' The history rows store only the ProductID; the table's select SQL is expected to join in
        ' the product code.
        Assert.Equal("A01", dtAdj.Rows.Cast(Of DataRow)().Single()("ProductCode"))
    End Sub

    <Fact>
    Public Sub CategoryTreeUnitsAndProductSearch()
        Dim oApp = NewLoggedOnApp()
        Dim nTop As Integer = AddCategory(oApp, "饮料"), nOther As Integer = AddCategory(oApp, "零食")
        Dim oRoot As CProductCategoryTbl.CProductCategoryRecord = New CProductCategoryTbl(oApp, True).NewRecord(lbeRecordState.ReadOnly)
        oRoot.CategoryID = nTop
        Assert.True(oRoot.GetDetail())
        Dim oChild As CProdCategDgTreeNode = New CProdCategDgTreeNode(oRoot).Create(nTop)
        Assert.Equal("商品3", oChild.Text)
        oChild.SaveTo()
        Dim ParentOf = Function() Scalar(oApp, "select ParentID from Prod_ProductCategory where CategoryID=3")
        Assert.Equal(CLng(nTop), CLng(ParentOf()))
        Assert.True(oChild.ChangeParent(nOther))
        Assert.Equal(CLng(nOther), CLng(ParentOf()))
        oApp.DB.NonQuery("insert into Prod_ProductCategoryShop (RegisterID, CategoryID, ShopID) values (" & oRoot.RegisterID & ",3,1)")
        Assert.True(oChild.Delete())
        Assert.Null(ParentOf())
        Assert.Equal(0L, CLng(Scalar(oApp, "select count(*) from Prod_ProductCategoryShop")))

        ' Units: a name once per owner; a unit in use stays.
        Dim oUnitTbl As New CUnitTbl(oApp)
        Dim NewUnit = Function(sName As String)
                          Dim oU As CUnitTbl.CUnitRecord = oUnitTbl.NewRecord(lbeRecordState.NewAdd)
                          oU.UnitName = sName
                          Return If(oU.SubmitExtend(False), oU, Nothing)
                      End Function
        Dim oBottle As CUnitTbl.CUnitRecord = NewUnit("瓶"), oBox As CUnitTbl.CUnitRecord = NewUnit("箱")
        Assert.Null(NewUnit("瓶"))
        oApp.DB.Errors.Clear()
        Dim oTbl As New CProductTbl(oApp)
        Dim oCola = AddProduct(oTbl, "A01", nTop, 3)
        oCola.ProductName = "可乐" : oCola.UnitID = oBottle.UnitID
        Assert.True(oCola.SubmitExtend(False))
        Dim oMsgs = AnswerMessageBoxes(Sub() Assert.False(oBottle.Delete()))
        Assert.Single(oMsgs)
        Assert.True(oBox.Delete())
        Assert.Equal(1L, CLng(Scalar(oApp, "select count(*) from Prod_Unit")))

        ' Search: code (or short cut) for Latin text, name for Chinese; disabled products left out.
        AddProduct(oTbl, "A02", nTop)
        Dim oOff = AddProduct(oTbl, "A03", nTop)
        oOff.State = lbeProductState.Disabled
        Assert.True(oOff.SubmitExtend(False))
        AddProduct(oTbl, "B01", nTop)
        Dim oLike As New CProductLikeEnquiry(oTbl)
        Dim Found = Function(sText As String)
                        oLike.UserFilterWhere = oLike.GetUserFilterWhere(sText)
                        Return String.Join(",", oLike.GetDataTable().Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("ProductCode"))).OrderBy(Function(c) c))
                    End Function
        Assert.Equal("A01,A02", Found("A0"))
        Assert.Equal("A01", Found("可乐"))
    End Sub

    <Fact>
    Public Sub StockEnquiriesAndLowStockWarning()
        Dim oApp = NewLoggedOnApp()
        ' The goods category has a safety level of 7; the service category is count-type, so it is
        ' not stock goods.
        Dim nGoods As Integer = AddCategory(oApp, "饮料", nSafety:=7), nService As Integer = AddCategory(oApp, "洗车", eType:=lbeCategoryType.计次项目)
        Dim oTbl As New CProductTbl(oApp)
        ' D gets no stock row below, which separates the enquiries that need a stock row from the
        ' one that does not.
        Dim oA = AddProduct(oTbl, "A01", nGoods, 4), oB = AddProduct(oTbl, "B01", nGoods, 2), oC = AddProduct(oTbl, "C01", nService), oD = AddProduct(oTbl, "D01", nGoods)
        ' Giving A its own safety level of 5 overrides the category's 7; the purchase price feeds
        ' the cost amount below.
        oA.SafetyStockLevel = 5 : oA.PurchasePrice = 2.5
        Assert.True(oA.SubmitExtend(False))
        For Each x In {Tuple.Create(oA.ProductID, 3.0F), Tuple.Create(oB.ProductID, 10.0F), Tuple.Create(oC.ProductID, 1.0F)}
            Dim oInv As CProductInventoryTbl.CProductInventoryRecord = New CProductInventoryTbl(oApp).NewRecord(lbeRecordState.NewAdd)
            oInv.ProductID = x.Item1 : oInv.ShopID = oApp.OpShopID
            oInv.UpdateCoreData(x.Item2)
        Next
        Dim Codes = Function(dt As DataTable) String.Join(",", dt.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("ProductCode"))).OrderBy(Function(c) c))

        ' Warning: A (3 under its own 5); B (10) is above its category's 7; C is no stock goods.
        Dim dtWarn As DataTable = New CProductWarningEnquiry(New CProductTbl(oApp)).GetDataTable()
        Assert.Equal("A01", Codes(dtWarn))
        ' The warning row shows A's own level, 5, not the category's 7.
        Assert.Equal(5.0, CDbl(dtWarn.Rows(0)("SafetyStockLvl")))

        ' Stock of goods with their amounts: A 2.5 x 3 at cost, 4 x 3 at sale price.
        Dim oInvEnq As New CProductInventoryEnquiryTbl(oApp)
        Dim dtInv As DataTable = oApp.DB.GetDataTable(oInvEnq.GetSelectAllSql())
        ' C is left out as a service product and D as having no stock row.
        Assert.Equal("A01,B01", Codes(dtInv))
        Dim oRowA As DataRow = dtInv.Select("ProductCode='A01'")(0)
        ' Trace: cost 2.5 × 3 on hand = 7.5; sale price 4 × 3 = 12.
        Assert.Equal({7.5, 12.0}, {CDbl(oRowA("StdCostAmount")), CDbl(oRowA("SalePriceAmount"))})
        ' The product filter is set as UserFilterWhere and takes effect in the next
        ' GetSelectAllSql.
        oInvEnq.UserFilterWhere = oInvEnq.GetProductFilterWhere("B0")
        Assert.Equal("B01", Codes(oApp.DB.GetDataTable(oInvEnq.GetSelectAllSql())))

        ' One product's stock per shop.
        Dim dtQty As DataTable = oApp.DB.GetDataTable(New CProductInventoryQtyEnquiry(oApp, oB.ProductID).GetSelectAllSql())
        Assert.Equal(10.0, CDbl(dtQty.Rows.Cast(Of DataRow)().Single()("Quantity")))

        ' For adjusting: every goods product of the shop, with or without a stock row.
        Dim oAdjView As New CProductWithCategoryView(oApp)
        Dim dtAdj As DataTable = New CProductInvEnquiryForAdjust(oAdjView, oApp.OpShopID).GetDataTable()
        ' The adjust list holds goods only: D is in despite having no stock row, and service
        ' product C is out.
        Assert.Equal("A01,B01,D01", Codes(dtAdj))
        ' The stock quantity reads back into its field as a number.
        oAdjView.Fields.GetValuesFromDataRow(dtAdj.Select("ProductCode='B01'")(0))
        ' 10D is a Decimal, so this checks that the field's value was converted to a number, not
        ' left as text or a Single.
        Assert.Equal(10D, oAdjView.Fields("Quantity").Value)
        Dim oView As New CProductWithCategoryView(oApp)
        oView.LoadFromTable()
        ' All four products are loaded, the service product among them, since the view does not
        ' filter by category type.
        Assert.Equal(4, oView.Rows.Count)
        Assert.Equal("洗车", oApp.DB.GetDataTable(oView.GetSelectAllSql()).Select("ProductCode='C01'")(0)("CategoryName"))
    End Sub

    <Fact>
    Public Sub PriceDiscountCommissionAndOverTimeRules()
        Dim oApp = NewLoggedOnApp()
        Dim nCateg As Integer = AddCategory(oApp, "美发")
        Dim oTbl As New CProductTbl(oApp)
        Dim oA = AddProduct(oTbl, "A01", nCateg, 30), oB = AddProduct(oTbl, "B01", nCateg, 50)
        Dim oGradeTbl As New VIPCardLibrary.Sales.CMemberGradeTbl(oApp)
        ' The grades are stored in this order and get ids 1, 2 and 3, which the rule's id list and
        ' Find calls below rely on.
        For Each sName In {"金卡", "银卡", "普通卡"}
            Dim oGrade As VIPCardLibrary.Sales.CMemberGradeTbl.CMemberGradeRecord = oGradeTbl.NewRecord(lbeRecordState.NewAdd)
            oGrade.GradeName = sName
            Assert.True(oGrade.SubmitExtend(False))
        Next

        ' Discount rule of A for grades 1 and 2, also applied to its category.
        Dim oParamTbl As New CProductParamTbl(oApp, oApp.OpShopID)
        Dim oParam As CProductParamTbl.CProductParamRecord = oParamTbl.NewRecord(lbeRecordState.NewAdd)
        ' ApplyToSameCategoryProduct = 1 extends A's rule to other products of the same category,
        ' for grades 1 and 2 only.
        oParam.ProductID = oA.ProductID : oParam.DiscountFactor = 80 : oParam.MemberGradeIDList = "1,2" : oParam.ApplyToSameCategoryProduct = 1
        Assert.True(oParam.SubmitExtend(False))
        ' The id list "1,2" turns into the names of the first two grades, joined by a comma in
        ' list order.
        Assert.Equal("金卡,银卡", oParamTbl.GetMemberGradeListDesc(oParam.MemberGradeIDList))
        oParamTbl.LoadFromTable()
        ' Find searches the rows loaded just before, so LoadFromTable must run after the submit.
        Assert.Equal(80.0F, oParamTbl.Find(oA.ProductID, nCateg, 2).DiscountFactor)
        ' B has no rule of its own, so the category-wide rule of A is returned; its ProductID is
        ' still A's.
        Assert.Equal(oA.ProductID, oParamTbl.Find(oB.ProductID, nCateg, 1).ProductID)
        ' Grade 3 is not in the list, so no rule applies and Nothing comes back.
        Assert.Null(oParamTbl.Find(oA.ProductID, nCateg, 3))

        ' Sale price history of A.
        Dim oHist As CProductSalePriceHistoryTbl.CProductSalePriceHistoryRecord = New CProductSalePriceHistoryTbl(oApp, oA).NewRecord(lbeRecordState.NewAdd)
        oHist.ProductID = oA.ProductID : oHist.StartDate = #2024-01-01# : oHist.EndDate = #2024-06-30# : oHist.SalePrice = 28
        Assert.True(oHist.SubmitExtend(False))
        ' The stored start date is matched as text with a midnight time part, so the format
        ' written by the record is part of what this checks.
        Assert.Equal(28.0, CDbl(Scalar(oApp, "select SalePrice from Prod_ProductSalePriceHistory where ProductID=" & oA.ProductID & " and StartDate='2024-01-01 00:00:00'")))
        ' This constructor loads a record by product id and start date, giving a second path to
        ' the same price.
        Assert.Equal(28.0, New CProductSalePriceHistoryTbl.CProductSalePriceHistoryRecord(oHist.Table, oA.ProductID, #2024-01-01#).SalePrice)

        ' Commissions of A: read per product, once, through the dictionary.
        Dim oMentionTbl As New CProductMentionTbl(oApp, oA)
        For Each x In {Tuple.Create("剪发", 10.0F), Tuple.Create("洗头", 5.0F)}
            Dim oM As CProductMentionTbl.CProductMentionRecord = oMentionTbl.NewRecord(lbeRecordState.NewAdd)
            oM.MentionName = x.Item1 : oM.MentionValue = x.Item2 : oM.ShopID = oApp.OpShopID
            Assert.True(oM.SubmitExtend(False))
        Next
        ' The dictionary starts empty; nothing is loaded until SafeAdd is called for a product.
        Dim oDict As New CProductMentionDict(oTbl)
        Assert.Null(oDict.SafeItem(oA.ProductID))
        ' SafeAdd loads A's commissions and keeps them; the next assert shows SafeItem returns
        ' that same object, not a reload.
        Dim oMentions As CProductMentionTblEx = oDict.SafeAdd(oA)
        Assert.Same(oMentions, oDict.SafeItem(oA.ProductID))
        ' The commissions come back in the order they were added.
        Assert.Equal({"剪发", "洗头"}, Enumerable.Range(0, oMentions.Rows.Count).Select(Function(i) CType(oMentions.Rows(i), CProductMentionTblEx.CProductMentionRecordEx).MentionName).ToArray())
        ' A product without commissions still gets an empty table rather than Nothing.
        Assert.Equal(0, oDict.SafeAdd(oB).Rows.Count)

        ' Over-time rule: under half a period counts as one.
        Dim oRule As CProductOverTimeRuleTbl.CProductOverTimeRuleRecord = New CProductOverTimeRuleTbl(oApp, oA).NewRecord(lbeRecordState.NewAdd)
        ' With these two values the rule's description is compared as exact text, and its
        ' LineNumber is expected to be 1 as the product's first rule.
        oRule.LessThanTimePeriod = 2 : oRule.ChargeTimePeriod = "3"
        Assert.True(oRule.SubmitExtend(False))
        Assert.Equal("不足1/2 个周期, 按1 个周期计算", oRule.GetDescription())
        Assert.Equal(1, oRule.LineNumber)
    End Sub

    <Fact>
    Public Sub GiftsByCategoryValidityAndExchangedStock()
        Dim oApp = NewLoggedOnApp()
        Dim oCategTbl As New CGiftCategoryTbl(oApp)
        oCategTbl.LoadFromTable()
        ' Loading then creating defaults twice must still leave one default category; the
        ' group_concat below shows a single name.
        oCategTbl.CreateDefaultRecords()
        oCategTbl.LoadFromTable()
        oCategTbl.CreateDefaultRecords()
        Assert.Equal("默认类型", CStr(Scalar(oApp, "select group_concat(CategoryName) from Prod_GiftCategory")))

        Dim oGiftTbl As New CGiftTbl(oApp, False)
        Dim AddGift = Function(sName As String, nCateg As Integer, dCutOff As Date)
                          Dim oGift As CGiftTbl.CGiftRecord = oGiftTbl.NewRecord(lbeRecordState.NewAdd)
                          oGift.GiftName = sName : oGift.GiftCategoryID = nCateg : oGift.CutOffDate = dCutOff : oGift.Quantity = 10
                          Assert.True(oGift.SubmitExtend(False))
                          Return oGift
                      End Function
        ' One gift expires tomorrow and one yesterday, so both sides of the cut-off check are
        ' covered.
        Dim oCup = AddGift("水杯", 1, Today.AddDays(1)), oPen = AddGift("钢笔", 2, Today.AddDays(-1))
        Assert.True(oCup.TodayIsValid())
        Assert.False(oPen.TodayIsValid())
        ' A cut-off today, as a date picker gives it, still counts.
        Dim oLastDay As CGiftTbl.CGiftRecord = oGiftTbl.NewRecord(lbeRecordState.NewAdd)
        ' Today has no time part, as a picker gives it; the check must still count the whole
        ' cut-off day as valid.
        oLastDay.CutOffDate = Today
        Assert.True(oLastDay.TodayIsValid())
        Dim oItems = oGiftTbl.GiftIDComboBoxFillItems()
        ' The combo items map each stored gift id to its name.
        Assert.Equal({"水杯", "钢笔"}, {oItems.GetValue(oCup.GiftID), oItems.GetValue(oPen.GiftID)})

        Using oGrid As New DataGridView
            ' The search binds a DataTable to the grid as its DataSource; category 2 holds only
            ' the second gift.
            oGiftTbl.SearchByCategID(2, oGrid)
            Assert.Equal("钢笔", CStr(DirectCast(oGrid.DataSource, DataTable).Rows.Cast(Of DataRow)().Single()("GiftName")))
            ' Category 0 means no category filter, so both stored gifts are listed.
            oGiftTbl.SearchByCategID(0, oGrid)
            Assert.Equal(2, DirectCast(oGrid.DataSource, DataTable).Rows.Count)
        End Using

        ' Three exchanged (the sign does not matter): 7 left, 3 out.
        oCup.UpdateCoreData(-3)
        Assert.Equal({7.0, 3.0}, oApp.DB.GetDataTable("select Quantity, SalesQty from Prod_Gift where GiftID=" & oCup.GiftID).Rows(0).ItemArray.Select(Function(v) CDbl(v)).ToArray())

        ' A member's product counts, listed, then emptied: the total stays.
        Dim oProduct = AddProduct(New CProductTbl(oApp), "A", 0)
        Dim oQtyTbl As New CMemberProductQtyTbl(oApp, False)
        ' Adds 5 to the counts under the product's id; the row's total and current counts both
        ' start from it.
        Assert.True(CType(oQtyTbl.NewRecord(lbeRecordState.NewAdd), CMemberProductQtyTbl.CMemberProductQtyRecord).AddConsumedQty(1, oProduct.ProductID, 5))
        ' LoadFromTable returns the number of rows loaded, here one.
        Assert.Equal(1, oQtyTbl.LoadFromTable())
        oQtyTbl.EmptyCurrentQty()
        ' Emptying sets the current count to 0 but keeps the total at 5.
        Assert.Equal({5.0, 0.0}, oApp.DB.GetDataTable("select TotalQty, CurrentQty from Prod_MemberProductQty").Rows(0).ItemArray.Select(Function(v) CDbl(v)).ToArray())
    End Sub

    <Fact>
    Public Sub VendorsPaymentsAndPurchaseOrders()
        Dim oApp = NewLoggedOnApp()
        Dim oVendorTbl As New VIPCardLibrary.Purchase.CVendorTbl(oApp, lbeVendorType.Vendor, True)
        Dim AddVendor = Function(oTbl As VIPCardLibrary.Purchase.CVendorTbl, sName As String)
                            Dim oV As VIPCardLibrary.Purchase.CVendorTbl.CVendorRecord = oTbl.NewRecord(lbeRecordState.NewAdd)
                            oV.VendorName = sName : oV.ContactName = "王" & sName
                            Assert.True(oV.SubmitExtend(False))
                            Return oV.VendorID
                        End Function
        Dim nVendor As Integer = AddVendor(oVendorTbl, "甲厂"), nOther As Integer = AddVendor(oVendorTbl, "乙厂")
        ' A record of the customer type, so the lookups and enquiries below can be shown to keep
        ' the two types apart.
        AddVendor(New VIPCardLibrary.Purchase.CVendorTbl(oApp, lbeVendorType.Customer, True), "丙店")
        Dim oFind As VIPCardLibrary.Purchase.CVendorTbl.CVendorRecord = oVendorTbl.NewRecord(lbeRecordState.ReadOnly)
        ' A match returns the VendorID; a name held only by a customer returns −1 on this
        ' vendor-type table.
        Assert.Equal(nOther, oFind.GetDetailExtend("乙厂"))
        Assert.Equal(-1, oFind.GetDetailExtend("丙店"))
        Dim Names = Function(dt As DataTable) String.Join(",", dt.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("VendorName"))).OrderBy(Function(n) n))
        ' The two vendor-type names are listed without the customer; the order is that of an
        ' ordinary string sort.
        Assert.Equal("乙厂,甲厂", Names(New VIPCardLibrary.Purchase.CSearchVendorEnquiry(oVendorTbl).GetDataTable()))
        Dim oCustPay As New VIPCardLibrary.Purchase.CVendorPayEnquiryTbl(oApp, lbeVendorType.Customer)
        ' The customer-type pay enquiry lists only the customer.
        Assert.Equal("丙店", Names(oApp.DB.GetDataTable(oCustPay.GetSelectAllSql())))

        ' A payment of 100 with an adjustment of -5 counts 95.
        Dim oPayTbl As New VIPCardLibrary.Purchase.CPurchPayTbl(oApp)
        Dim oPay As VIPCardLibrary.Purchase.CPurchPayTbl.CPurchPayRecord = oPayTbl.NewRecord(lbeRecordState.NewAdd)
        oPay.VendorID = nVendor : oPay.PayAmount = 100 : oPay.AdjustAmount = -5
        Assert.True(oPay.SubmitExtend(False))
        ' Trace: TotalPayAmount = 100 + (−5) = 95; the adjustment is added, so a negative one
        ' lowers the total.
        Assert.Equal(95.0, CDbl(oApp.DB.GetDataTable(oPayTbl.GetSelectAllSql()).Rows(0)("TotalPayAmount")))

        ' Purchase orders, newest first.
        Dim oHeadTbl As New VIPCardLibrary.Purchase.CPurchOrderHeaderTbl(oApp)
        For Each nV In {nVendor, nOther}
            Dim oHead As VIPCardLibrary.Purchase.CPurchOrderHeaderTbl.CPurchOrderHeaderRecord = oHeadTbl.NewRecord(lbeRecordState.NewAdd)
            oHead.VendorID = nV : oHead.TotalAmount = 50
            Assert.True(oHead.SubmitExtend(False))
        Next
        Dim dtOrders As DataTable = New VIPCardLibrary.Purchase.CPurchOrderEnquiry(oHeadTbl).GetDataTable()
        ' The second order comes first, so the enquiry sorts newest first.
        Assert.Equal({CLng(nOther), CLng(nVendor)}, dtOrders.Rows.Cast(Of DataRow)().Select(Function(r) CLng(r("VendorID"))).ToArray())
    End Sub

    ''' <summary>A sheet kept in memory, standing for the Excel file that an import or export screen opens.</summary>
    Private Class CMemorySheet
        Implements VIPCardLibrary.lbnImport.IExcelOperation
        ''' <summary>
        ''' Cells are keyed "row,col", with 1-based rows and columns as SetRow writes them.
        ''' </summary>
        Public ReadOnly Cells As New Dictionary(Of String, String)
        Public ReadOnly Widths As New Dictionary(Of Integer, Integer)
        Default Public Property CellText(ByVal nRow As Integer, ByVal nCol As Integer) As String Implements VIPCardLibrary.lbnImport.IExcelOperation.CellText
            Get
                Dim s As String = Nothing
                ' An unwritten cell reads as an empty string, never Nothing, so readers can treat
                ' a blank cell like an empty one.
                Return If(Cells.TryGetValue(nRow & "," & nCol, s), s, "")
            End Get
            Set(ByVal value As String)
                Cells(nRow & "," & nCol) = value
            End Set
        End Property
        Public Sub SetRow(ByVal nRow As Integer, ParamArray sTexts() As String)
            For i As Integer = 0 To sTexts.Length - 1
                ' Texts fill columns 1 upwards of the given row.
                Me(nRow, i + 1) = sTexts(i)
            Next
        End Sub
        Public Function OpenExcelFile(ByVal sFileName As String) As Boolean Implements VIPCardLibrary.lbnImport.IExcelOperation.OpenExcelFile
            ' Opening clears every cell, so a second export on the same sheet starts from a blank
            ' sheet.
            Cells.Clear()
            Return True
        End Function
        Public Sub CloaseExcelFile() Implements VIPCardLibrary.lbnImport.IExcelOperation.CloaseExcelFile
        End Sub
        Public Sub SetColumnHAlign(ByVal nCol As Integer, ByVal nAlign As Integer) Implements VIPCardLibrary.lbnImport.IExcelOperation.SetColumnHAlign
        End Sub
        Public Sub MergeCells(ByVal nRow As Integer, ByVal nCol As Integer, ByVal nEndRow As Integer, ByVal nEndCol As Integer) Implements VIPCardLibrary.lbnImport.IExcelOperation.MergeCells
        End Sub
        Public Sub SetColumnWidth(ByVal nCol As Integer, ByVal nWidth As Integer) Implements VIPCardLibrary.lbnImport.IExcelOperation.SetColumnWidth
            ' Widths are kept per sheet column, so the test can check which grid column landed in
            ' each.
            Widths(nCol) = nWidth
        End Sub
    End Class

    <Fact>
    Public Sub ImportProductsFromSheet()
        Dim oApp = NewLoggedOnApp()
        Dim oSheet As New CMemorySheet
        oSheet.SetRow(1, "商品导入")
        oSheet.SetRow(2, "产品代码", "产品名称", "类别名称", "供货商名称", "UnitNameImport", "库存数量", "无此栏", "存放位置", "销售价")
        oSheet.SetRow(3, "A01", "可乐", "饮料", "甲厂", "瓶", "24", "x", "A-1", "3.5")
        oSheet.SetRow(4, "A02", "雪碧", "饮料", "甲厂", "瓶", "", "x", "", "3")
        oSheet.SetRow(5, "", "无码", "零食", "乙厂", "袋", "1", "x", "", "1")
        Dim oTbl As New CProductTbl(oApp)
        ' The import's required fields are added before reading, so their headers can be matched
        ' to fields.
        oTbl.AddImportMustFields()
        Dim oReader As New VIPCardLibrary.lbnImport.CExcelColumnReader(oTbl, oSheet)
        ' Row 1 holds the title and row 2 the headers; each header matched to a field becomes a
        ' column of the list.
        oReader.ReadColumns()
        Assert.Equal(9, oReader.MaxUsedColumn)
        ' Column 7's header matches no field, so it is skipped, while MaxUsedColumn still counts
        ' up to column 9.
        Assert.Equal({1, 2, 3, 4, 5, 6, 8, 9}, oReader.ExcelColumnList.Select(Function(c) c.ColIndex).ToArray())

        ' The caller's row loop, as the import screen runs it.
        Dim oResults As New List(Of Boolean)
        For nRow As Integer = 3 To 5
            Dim oRec As CProductTbl.CProductRecord = oTbl.NewRecord(lbeRecordState.NewAdd)
            ' The new record's values are pushed into its fields first, so a column the sheet
            ' leaves blank starts from the record's defaults.
            oRec.SetValuesToFields()
            For Each oCol In oReader.ExcelColumnList
                ' Cell text goes straight into the matched field; GetValuesFromFields then copies
                ' the fields back into the record.
                oCol.ReleatedField.Value = oSheet(nRow, oCol.ColIndex)
            Next
            oRec.GetValuesFromFields()
            Dim bOk As Boolean = oRec.CheckImportValidated()
            ' Submit and the after-import step run only for a valid row, and AndAlso skips the
            ' after-import step when the submit fails.
            If bOk Then bOk = oRec.SubmitExtend(False) AndAlso oRec.OnAfterImportRecord()
            oResults.Add(bOk)
        Next
        ' Row 5 has no code.
        Assert.Equal({True, True, False}, oResults.ToArray())
        Dim dt As DataTable = oApp.DB.GetDataTable("select p.ProductCode, c.CategoryName, v.VendorName, u.UnitName, p.SalePrice, p.ShortCut from Prod_Product p" _
            & " inner join Prod_ProductCategory c on c.CategoryID=p.CategoryID inner join Purch_Vendor v on v.VendorID=p.VendorID" _
            & " inner join Prod_Unit u on u.UnitID=p.UnitID order by p.ProductCode")
        ' ShortCut is filled for both products although the sheet has no such column.
        Assert.Equal({"A01|饮料|甲厂|瓶|3.5|KL", "A02|饮料|甲厂|瓶|3|XB"}, dt.Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray)).ToArray())
        ' The category, vendor and unit named on rows 3 and 4 are stored once each, and the names
        ' of the failed row 5 are not stored at all.
        Assert.Equal({1L, 1L, 1L}, {CLng(Scalar(oApp, "select count(*) from Prod_ProductCategory")), CLng(Scalar(oApp, "select count(*) from Purch_Vendor")), CLng(Scalar(oApp, "select count(*) from Prod_Unit"))})
        Dim oStock = oApp.DB.GetDataTable("select ProductID, ShopID, Quantity, Shelf from Prod_ProductInventory where ProductID=1").Rows.Cast(Of DataRow)().Single()
        ' Row 3's stock of 24 and its shelf end up in the operating shop's stock row for product
        ' 1.
        Assert.Equal("1|" & oApp.OpShopID & "|24|A-1", String.Join("|", oStock.ItemArray))
    End Sub

    ''' <summary>An export over a DataTable shown in a grid, as the list screens write one; hidden columns stay out.</summary>
    Private Class CTableGridExport
        Inherits VIPCardLibrary.lbnImport.CExportGridToExcel
        ''' <summary>
        ''' The table stands in for the grid's data, and the hidden column names stand in for
        ''' columns the grid keeps out of view.
        ''' </summary>
        Private ReadOnly m_Data As DataTable, m_Hidden As String()
        Public Sub New(ByVal oSheet As VIPCardLibrary.lbnImport.IExcelOperation, ByVal dt As DataTable, ParamArray sHidden() As String)
            MyBase.New(oSheet)
            m_Data = dt : m_Hidden = sHidden
        End Sub
        Protected Overrides Function OnGridColumnsCount() As Integer
            Return m_Data.Columns.Count
        End Function
        Protected Overrides Function OnGridRowsCount() As Integer
            Return m_Data.Rows.Count
        End Function
        Protected Overrides Function OnGridCellText(ByVal nRowIndex As Integer, ByVal nColIndex As Integer) As String
            ' A negative row index asks for the header, which is the column's Caption, so SQL
            ' aliases become the header texts.
            Return If(nRowIndex < 0, m_Data.Columns(nColIndex).Caption, CStr(m_Data.Rows(nRowIndex)(nColIndex)))
        End Function
        Protected Overrides Function OnColumnVisible(ByVal nCol As Integer) As Boolean
            Return Not m_Hidden.Contains(m_Data.Columns(nCol).ColumnName)
        End Function
        Protected Overrides Function OnGridColumnWidth(ByVal nCol As Integer) As Integer
            ' Width grows with the grid column index: here ProductCode (index 1) gets 20 and
            ' SalePrice (index 3) gets 40.
            Return 10 * (nCol + 1)
        End Function
    End Class

    <Fact>
    Public Sub ExportGridToSheet()
        Dim oApp = NewLoggedOnApp()
        Dim nCateg As Integer = AddCategory(oApp, "饮料")
        Dim oTbl As New CProductTbl(oApp)
        AddProduct(oTbl, "A01", nCateg, 3.5) : AddProduct(oTbl, "B01", nCateg, 2)
        Dim dt As DataTable = oApp.DB.GetDataTable("select ProductID, ProductCode as 产品代码, PurchasePrice as 进货价, SalePrice as 销售价 from Prod_Product order by ProductCode")
        Dim oSheet As New CMemorySheet
        ' ProductID is hidden, so it never reaches the sheet.
        Dim oExport As New CTableGridExport(oSheet, dt, "ProductID")
        oExport.ReportTitleName = "商品列表"
        ' The purchase price column is excepted by its caption, so it is left out as well.
        oExport.ExceptColumns.Add("进货价", 0)
        Assert.True(oExport.OpenExcelFile("products.xls"))
        oExport.ExecExport()
        oExport.CloaseExcelFile()
        ' Trace: title in row 1, headers in row 2, data from row 3; after dropping the hidden and
        ' excepted columns, the remaining two fill sheet columns 1 and 2.
        Assert.Equal({"1,1=商品列表", "2,1=产品代码", "2,2=销售价", "3,1=A01", "3,2=3.5", "4,1=B01", "4,2=2"},
                     oSheet.Cells.Select(Function(kv) kv.Key & "=" & kv.Value).OrderBy(Function(x) x).ToArray())
        ' Sheet columns 1 and 2 get the widths of grid columns 1 and 3, because the skipped
        ' columns use no sheet column.
        Assert.Equal({20, 40}, {oSheet.Widths(1), oSheet.Widths(2)})

        ' Without a title or excepted columns the headers take row 1.
        Dim oPlain As New CTableGridExport(oSheet, dt, "ProductID")
        ' Reopening clears the first export's cells, so only the plain export's layout remains.
        oPlain.OpenExcelFile("plain.xls")
        oPlain.ExecExport()
        ' With no title the headers move up to row 1 and the data starts in row 2, so B01 is in
        ' row 3; the purchase price column is back.
        Assert.Equal({"产品代码", "进货价", "销售价", "B01"}, {oSheet(1, 1), oSheet(1, 2), oSheet(1, 3), oSheet(3, 1)})
    End Sub

End Class
