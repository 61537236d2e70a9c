Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardExample
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sales
Imports VIPCardLibrary.Sales.Order
Imports VIPCardLibrary.Products
Imports VIPCardLibrary.HumanResources
Imports VIPCardLibrary.Formulas

''' <summary>Sales orders through the order formulas and the order tables and reports.</summary>
Public Class SalesTests

#Region "Helpers"
    Private Shared Sub Save(ByVal oRec As TRecordBase)
        Assert.True(oRec.SubmitExtend(False), oRec.GetType().Name & ": " & oRec.DB.Errors.ToString())
    End Sub

    Private Shared Function NewMember(ByVal oApp As TExampleApplication, ByVal sCardNo As String, Optional ByVal nIntroducerID As Integer = 0) As CMemberTbl.CMemberRecord
        Dim oRec As CMemberTbl.CMemberRecord = New CMemberTbl(oApp, False, False).NewRecord(lbeRecordState.NewAdd)
        oRec.CardNo = sCardNo : oRec.MemberName = "M" & sCardNo : oRec.MemberGradeID = 1 : oRec.IntroducerID = nIntroducerID
        Save(oRec)
        Return oRec
    End Function

    Private Shared Function NewProduct(ByVal oApp As TExampleApplication, ByVal sCode As String, ByVal fPrice As Single, ByVal fStock As Single) As CProductTbl.CProductRecord
        Dim oRec As CProductTbl.CProductRecord = New CProductTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        oRec.ProductCode = sCode : oRec.ProductName = "P" & sCode : oRec.SalePrice = fPrice
        Save(oRec)
        If fStock <> 0 Then
            Dim oInv As CProductInventoryTbl.CProductInventoryRecord = New CProductInventoryTbl(oApp).NewRecord(lbeRecordState.lbrsNewRecord_SysCreated)
            oInv.ProductID = oRec.ProductID : oInv.ShopID = oApp.OpShopID
            oInv.UpdateCoreData(fStock)
        End If
        Return oRec
    End Function

    Private Shared Function NewWorker(ByVal oApp As TExampleApplication, ByVal sNo As String) As CWorkerTbl.CWorkerRecord
        Dim oRec As CWorkerTbl.CWorkerRecord = New CWorkerTbl(oApp, False, oApp.CurrentUser, False).NewRecord(lbeRecordState.NewAdd)
        oRec.WorkerNo = sNo : oRec.WorkerName = "W" & sNo : oRec.ShopID = oApp.OpShopID
        Save(oRec)
        Return oRec
    End Function

    Private Shared Function Scalar(ByVal oApp As TExampleApplication, ByVal sSql As String) As Double
        Dim oDt As DataTable = oApp.DB.GetDataTable(sSql)
        Assert.False(oApp.DB.HasError(), sSql)
        Return CDbl(IIf(oDt.Rows.Count = 0 OrElse IsDBNull(oDt.Rows(0)(0)), 0, oDt.Rows(0)(0)))
    End Function

    Private Shared Sub AssertRows(ByVal nRows As Integer, ByVal oEnq As TEnquiryBase)
        Dim nCount As Integer = oEnq.GetDataTable().Rows.Count
        Assert.True(nCount = nRows, nCount & " rows: " & oEnq.GetSelectAllSql() & " " & If(oEnq.DB.Errors.Count > 0, oEnq.DB.Errors.LastError.Message, ""))
    End Sub

    ''' <summary>A new order of the type for the member, one line per (product, quantity, worker).</summary>
    Private Shared Function NewOrder(ByVal oApp As TExampleApplication, ByVal eType As lbeSalesOrderType, ByVal oMember As CMemberTbl.CMemberRecord, ByVal ParamArray oLines() As Object) As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord
        Dim oHeader As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord = New CSalesOrderHeaderTbl(oApp, False, eType).CreateSalesOrder(oMember)
        For i As Integer = 0 To oLines.Length - 1 Step 3
            Dim oProduct As CProductTbl.CProductRecord = oLines(i)
            Dim oLine As CSalesOrderDetailTbl.CSalesOrderDetailRecord = oHeader.OrderDetailTbl.NewRecord(lbeRecordState.NewAdd)
            oLine.ProductID = oProduct.ProductID : oLine.UnitPrice = oProduct.SalePrice
            oLine.QtyOrdered = oLines(i + 1) : oLine.SalesWorkerID = oLines(i + 2)
            oHeader.OrderDetailTbl.Rows.AddObject(oLine)
        Next
        Return oHeader
    End Function

    ''' <summary>Works the order out and checks it out as the sales screen does.</summary>
    Private Shared Sub CheckOut(ByVal oFormula As CSalesOrderHeaderFormula, ByVal oProducts As CProductTbl.CProductRecord(), ByVal fStoredValue As Double)
        Dim oLines As CSalesOrderDetailTbl = oFormula.SalesOrderHeaderRecord.OrderDetailTbl
        For i As Integer = 0 To oLines.Rows.UBound
            oFormula.Add(oLines.Rows(i), oProducts(i)).CalculateFts()
            oFormula.CalculateFts()
        Next
        oFormula.CalculateFts()
        oFormula.AddRecordsToBatchSubmit()
        oFormula.CheckOutOrder(fStoredValue)
    End Sub
#End Region

    <Fact>
    Public Sub SellProductsToMember()
        Dim oApp = NewLoggedOnApp()
        Dim nShop As Integer = oApp.OpShopID
        Dim oGrade As CMemberGradeTbl.CMemberGradeRecord = New CMemberGradeTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        oGrade.MemberGradeID = 1 : oGrade.GradeName = "金卡" : oGrade.DiccountFactor = 90 : oGrade.ScoreFactor = 100
        Save(oGrade)
        Dim oRule As CIntroducerRuleTbl.CIntroducerRuleRecord = New CIntroducerRuleTbl(oApp, False).NewRecord(lbeRecordState.NewAdd)
        oRule.IntroducerLevel = 0 : oRule.MemtionType = lbeMentionValueType.ByPercent : oRule.MemtionValue = 20
        Save(oRule)
        Dim oIntroducer = NewMember(oApp, "1000")
        Dim oMember = NewMember(oApp, "1001", oIntroducer.MemberID)
        Dim oA = NewProduct(oApp, "A", 100, 10), oB = NewProduct(oApp, "B", 50, 10)
        Dim oWorker = NewWorker(oApp, "07")
        Dim oMention As CEmployeeConsumeMentionTbl.CEmployeeConsumeMentionRecord = New CEmployeeConsumeMentionTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        oMention.ShopID = nShop : oMention.ProductID = oA.ProductID : oMention.CashMentionType = lbeMentionValueType.ByPercent : oMention.CashMentionValue = 5
        Save(oMention)

        ' 2 x A at 100 and 3 x B at 50, grade discount 90%: 180 + 135 = 315 due, 315 points.
        Dim oHeader = NewOrder(oApp, lbeSalesOrderType.销售单, oMember, oA, 2, oWorker.WorkerID, oB, 3, 0)
        Dim oFormula As New CSalesOrderHeaderFormula(oApp, oMember, oHeader)
        CheckOut(oFormula, {oA, oB}, -315)

        Assert.Equal(315.0, Scalar(oApp, "select TotalAmountDiscount from Sales_SalesOrderHeader where OrderID=" & oHeader.OrderID), 2)
        Assert.Equal(350.0, Scalar(oApp, "select TotalAmount from Sales_SalesOrderHeader where OrderID=" & oHeader.OrderID), 2)
        Assert.Equal(2.0, Scalar(oApp, "select count(*) from Sales_SalesOrderDetail where OrderID=" & oHeader.OrderID))
        Assert.Equal(135.0, Scalar(oApp, "select LineAmountDiscount from Sales_SalesOrderDetail where ProductID=" & oB.ProductID), 2)
        Assert.Equal(-315.0, Scalar(oApp, "select StoredValueAmount from Sales_MemberData where MemberID=" & oMember.MemberID), 2)
        Assert.Equal(315.0, Scalar(oApp, "select StoredScoreQty from Sales_MemberData where MemberID=" & oMember.MemberID), 2)
        ' The sign-up licenses neither staff commission nor introducer points: none for the worker or the introducer.
        Assert.Equal(0.0, Scalar(oApp, "select count(*) from Human_EmployeeStoredValHistory"))
        Assert.Equal(0.0, Scalar(oApp, "select count(*) from Sales_MemberData where StoredScoreQty<>0 and MemberID=" & oIntroducer.MemberID))
        Assert.Equal(8.0, Scalar(oApp, "select Quantity from Prod_ProductInventory where ProductID=" & oA.ProductID & " and ShopID=" & nShop))
        Assert.Equal(7.0, Scalar(oApp, "select Quantity from Prod_ProductInventory where ProductID=" & oB.ProductID & " and ShopID=" & nShop))
    End Sub

    <Fact>
    Public Sub SellServiceCounts()
        Dim oApp = NewLoggedOnApp()
        Dim oMember = NewMember(oApp, "2001")
        Dim oCut = NewProduct(oApp, "C", 30, 0)
        Dim oWorker = NewWorker(oApp, "08")
        Dim oMention As CEmployeeStoreValMentionTbl.CEmployeeStoreValMentionRecord = New CEmployeeStoreValMentionTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        oMention.ShopID = oApp.OpShopID : oMention.StartAmount = 100 : oMention.MentionType = lbeMentionValueType.ByPercent : oMention.MentionValue = 10
        Save(oMention)

        ' 5 counts at 30, grade 1 without a grade row: 150 due, twice; no commission without the licence.
        For n As Integer = 1 To 2
            Dim oHeader = NewOrder(oApp, lbeSalesOrderType.储次单, oMember, oCut, 5, 0)
            Dim oFormula As New CStoreCountHeaderFormula(oApp, oMember, oHeader)
            oHeader.SalesWorkerID = oWorker.WorkerID
            oFormula.SetSalesWorkerID(oWorker.WorkerID)
            CheckOut(oFormula, {oCut}, 0)
            Assert.Equal(150.0, Scalar(oApp, "select TotalAmountDiscount from Sales_SalesOrderHeader where OrderID=" & oHeader.OrderID), 2)
        Next
        Assert.Equal(10.0, Scalar(oApp, "select Quantity from Sales_MemberProductInventory where MemberID=" & oMember.MemberID & " and ProductID=" & oCut.ProductID))
        Assert.Equal(10.0, Scalar(oApp, "select TotalQty from Sales_MemberProductInventory where MemberID=" & oMember.MemberID & " and ProductID=" & oCut.ProductID))
        Assert.Equal(0.0, Scalar(oApp, "select count(*) from Human_EmployeeStoredValHistory"))
    End Sub

    <Fact>
    Public Sub ConsumePrepaidCounts()
        Dim oApp = NewLoggedOnApp()
        Dim oMember = NewMember(oApp, "3001")
        Dim oCut = NewProduct(oApp, "C", 30, 0)
        Dim oWorker = NewWorker(oApp, "09")
        Dim oMention As CEmployeeConsumeMentionTbl.CEmployeeConsumeMentionRecord = New CEmployeeConsumeMentionTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        oMention.ShopID = oApp.OpShopID : oMention.ProductID = oCut.ProductID : oMention.CashMentionType = lbeMentionValueType.ByValue : oMention.CashMentionValue = 3
        Save(oMention)
        CheckOut(New CStoreCountHeaderFormula(oApp, oMember, NewOrder(oApp, lbeSalesOrderType.储次单, oMember, oCut, 5, 0)), {oCut}, 0)

        ' 2 of the 5 counts used: no amount, no points, no commission without the licence.
        Dim oHeader = NewOrder(oApp, lbeSalesOrderType.计次消费单, oMember, oCut, 2, oWorker.WorkerID)
        CheckOut(New CCountConsumeHeaderFormula(oApp, oMember, oHeader), {oCut}, 0)
        Assert.Equal(0.0, Scalar(oApp, "select TotalAmountDiscount+StoredScoreQty from Sales_SalesOrderHeader where OrderID=" & oHeader.OrderID))
        Assert.Equal(3.0, Scalar(oApp, "select Quantity from Sales_MemberProductInventory where MemberID=" & oMember.MemberID & " and ProductID=" & oCut.ProductID))
        Assert.Equal(5.0, Scalar(oApp, "select TotalQty from Sales_MemberProductInventory where MemberID=" & oMember.MemberID & " and ProductID=" & oCut.ProductID))
        Assert.Equal(0.0, Scalar(oApp, "select count(*) from Human_EmployeeStoredValHistory"))
        ' The member keeps the 150 points of buying the counts (5 x 30) and gets none for using them.
        Assert.Equal(150.0, Scalar(oApp, "select StoredScoreQty from Sales_MemberData where MemberID=" & oMember.MemberID))
    End Sub

    ''' <summary>Shop factor, whole-order rule, rounding-off, walk-in customers, manual discount; no commission or introducer points without the licensed functions.</summary>
    <Fact>
    Public Sub OrderRules()
        Dim oApp = NewLoggedOnApp()
        Dim oParam As CShopParameterTbl.CShopParameterRecord = New CShopParameterTbl(oApp, False, oApp.OpShopID).NewRecord(lbeRecordState.NewAdd)
        oParam.ShopDiscountFactor = 80 : oParam.AllowWholeOrderRule = 1 : oParam.BirthdayDiscountFactor = 50
        Save(oParam)
        Dim oTier As CShopParamOrderRuleTbl.CShopParamOrderRuleRecord = New CShopParamOrderRuleTbl(oApp, oParam).NewRecord(lbeRecordState.NewAdd)
        oTier.MinSalesAmount = 100 : oTier.DiscountSpecialFavour = 10 : oTier.ScoreSpecialFavour = 50
        Save(oTier)
        Dim oRule As CIntroducerRuleTbl.CIntroducerRuleRecord = New CIntroducerRuleTbl(oApp, False).NewRecord(lbeRecordState.NewAdd)
        oRule.MemtionValue = 20
        Save(oRule)
        Dim oIntroducer = NewMember(oApp, "1000"), oMember = NewMember(oApp, "1001", oIntroducer.MemberID)
        Dim oA = NewProduct(oApp, "A", 100, 0), oWorker = NewWorker(oApp, "07")
        Dim oMention As CEmployeeConsumeMentionTbl.CEmployeeConsumeMentionRecord = New CEmployeeConsumeMentionTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        oMention.ShopID = oApp.OpShopID : oMention.ProductID = oA.ProductID : oMention.CashMentionValue = 5
        Save(oMention)

        ' 2 x 100 at the shop's 80% = 160 payable; the tier from 100 takes 10% off (144) and adds 50%
        ' points (240); 0.50 rounded off leaves 143.50.
        Dim oHeader = NewOrder(oApp, lbeSalesOrderType.销售单, oMember, oA, 2, oWorker.WorkerID)
        oHeader.RemoveZeroAmount = 0.5F
        Dim oFormula As New CSalesOrderHeaderFormula(oApp, oMember, oHeader)
        CheckOut(oFormula, {oA}, 0)
        Assert.Equal(160.0, oHeader.TotalAmountPayable, 2)
        Assert.Equal(143.5, Scalar(oApp, "select TotalAmountDiscount from Sales_SalesOrderHeader where OrderID=" & oHeader.OrderID), 2)
        Assert.Equal(16.0, oHeader.WholeOrdDiscountAmount, 2)
        Assert.Equal(240.0, Scalar(oApp, "select StoredScoreQty from Sales_MemberData where MemberID=" & oMember.MemberID))
        Assert.Equal(143.5, Scalar(oApp, "select ConsumedAmount from Sales_MemberData where MemberID=" & oMember.MemberID), 2)
        Assert.Equal(0.0, Scalar(oApp, "select count(*) from Human_EmployeeStoredValHistory"))
        Assert.Equal(0.0, Scalar(oApp, "select count(*) from Sales_MemberData where StoredScoreQty<>0 and MemberID=" & oIntroducer.MemberID))

        ' On the birthday the shop's birthday factor comes on top: 100 x 80% x 50% = 40, below the tier.
        Dim oBirthday As CMemberTbl.CMemberRecord = New CMemberTbl(oApp, False, False).NewRecord(lbeRecordState.NewAdd)
        oBirthday.CardNo = "1002" : oBirthday.MemberName = "B" : oBirthday.Birthday = Today.AddYears(-30)
        Save(oBirthday)
        oHeader = NewOrder(oApp, lbeSalesOrderType.销售单, oBirthday, oA, 1, 0)
        CheckOut(New CSalesOrderHeaderFormula(oApp, oBirthday, oHeader), {oA}, 0)
        Assert.Equal(40.0, Scalar(oApp, "select TotalAmountDiscount from Sales_SalesOrderHeader where OrderID=" & oHeader.OrderID), 2)

        ' A walk-in customer gets neither discount nor points, but a manual 85% given by a user applies.
        Dim oWalkIn As CMemberTbl.CMemberRecord = New CMemberTbl(oApp, False, False).NewRecord(lbeRecordState.EmptyRecord)
        oWalkIn.MemberID = 0
        oHeader = NewOrder(oApp, lbeSalesOrderType.销售单, oWalkIn, oA, 1, 0)
        oHeader.DiscountFactorPointed = 0.85F : oHeader.DiscountUserID = oApp.CurrentUser.UserID
        CheckOut(New CSalesOrderHeaderFormula(oApp, oWalkIn, oHeader), {oA}, 0)
        Assert.Equal(85.0, Scalar(oApp, "select TotalAmountDiscount from Sales_SalesOrderHeader where OrderID=" & oHeader.OrderID), 2)
        Assert.Equal(0.0, Scalar(oApp, "select StoredScoreQty from Sales_SalesOrderHeader where OrderID=" & oHeader.OrderID))
        Assert.Equal(0.0, Scalar(oApp, "select count(*) from Sales_MemberData where MemberID=0"))
    End Sub

    <Fact>
    Public Sub OrderHeaderTable()
        Dim oApp = NewLoggedOnApp()
        Dim oMember = NewMember(oApp, "1001"), oOther = NewMember(oApp, "1002")
        Dim oA = NewProduct(oApp, "A", 100, 0)
        Dim oHeader = NewOrder(oApp, lbeSalesOrderType.销售单, oMember, oA, 2, 0)
        CheckOut(New CSalesOrderHeaderFormula(oApp, oMember, oHeader), {oA}, 0)

        With oHeader.OrderDate
            Assert.Equal(((.Year Mod 100) * 10000 + .Month * 100 + .Day) * 10000000000L + oHeader.OrderID, oHeader.OrderNumber)
        End With
        Assert.Equal(-200.0F, oHeader.GenIncreaseData().StoredValueAmount)
        Dim oTbl As New CSalesOrderHeaderTbl(oApp, False, lbeSalesOrderType.销售单)
        Dim oGrid As New DataGridView
        oTbl.FillGridByMemberID(oGrid, oMember.MemberID)
        Assert.Equal(1, CType(oGrid.DataSource, DataTable).Rows.Count)
        oTbl.FillGridByMemberID(oGrid, oOther.MemberID)
        Assert.Equal(0, CType(oGrid.DataSource, DataTable).Rows.Count)
        Assert.Equal(1, New CMemberSalesOrderHeaderTbl(oApp, oMember, False, lbeSalesOrderType.销售单).LoadFromTable())
        Assert.Equal(0, New CSalesOrderHeaderTbl(oApp, False, lbeSalesOrderType.储次单).LoadFromTable())
        Assert.Equal(0, New CQuickStoreValueHeaderTbl(oApp).LoadFromTable() + New CRuleStoreValueHeaderTbl(oApp).LoadFromTable())
        Assert.Equal(oA.ProductID, Scalar(oApp, oTbl.GetProductInWhereSegment("h.MemberID=" & oMember.MemberID, "sum(d.QtyOrdered)>1")))
        Assert.Equal(0.0, Scalar(oApp, "select count(*) from (" & oTbl.GetProductInWhereSegment("h.MemberID=" & oOther.MemberID, "") & ") x"))
        Assert.Equal(oMember.MemberID, Scalar(oApp, oTbl.GetUnConsumedDaysInWhereSeg(-1)))
        Assert.Equal(0.0, Scalar(oApp, "select count(*) from (" & oTbl.GetUnConsumedDaysInWhereSeg(0) & ") x"))

        ' One of the two returned: 100 back, saved alone.
        CType(oHeader.OrderDetailTbl.Rows(0), CSalesOrderDetailTbl.CSalesOrderDetailRecord).QtyRejected = 1
        oHeader.CalcTotalAmountRejected()
        oHeader.UpdateRejectedInfo()
        Assert.Equal(100.0, Scalar(oApp, "select TotalAmountRejected from Sales_SalesOrderHeader where OrderID=" & oHeader.OrderID), 2)
        oHeader.CalcTotal()
        Assert.Equal(200.0F, oHeader.TotalAmount)

        ' Exchange, transfer, shop and return orders cannot be undone; a sale can, and leaves the member without orders.
        For Each eType As lbeSalesOrderType In {lbeSalesOrderType.积分换礼品, lbeSalesOrderType.会员转出单, lbeSalesOrderType.店面充储值}
            Dim oOrder As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord = oTbl.NewRecord(lbeRecordState.EmptyRecord)
            oOrder.StoredOrderType = eType
            Assert.False(oOrder.CanDelete())
        Next
        oHeader.RefOrderNumber = 1
        Assert.False(oHeader.CanDelete())
        oHeader.RefOrderNumber = 0
        Assert.True(CSalesOrderHeaderTbl.gCheckExistOfMemberID(oApp, oMember.MemberID))
        Assert.True(oHeader.PutToRecycle())
        Assert.False(CSalesOrderHeaderTbl.gCheckExistOfMemberID(oApp, oMember.MemberID))
    End Sub

    ''' <summary>Two orders of one day keep their own 16-digit numbers, and each is found again by it.</summary>
    <Fact>
    Public Sub OrderNumbersOfOneDay()
        Dim oApp = NewLoggedOnApp()
        Dim oM1 = NewMember(oApp, "1001"), oM2 = NewMember(oApp, "1002")
        Dim oA = NewProduct(oApp, "A", 80, 0), oB = NewProduct(oApp, "B", 30, 0)
        Dim oFirst = NewOrder(oApp, lbeSalesOrderType.销售单, oM1, oA, 3, 0, oB, 2, 0)
        CheckOut(New CSalesOrderHeaderFormula(oApp, oM1, oFirst), {oA, oB}, 0)
        Dim oSecond = NewOrder(oApp, lbeSalesOrderType.销售单, oM2, oB, 1, 0)
        CheckOut(New CSalesOrderHeaderFormula(oApp, oM2, oSecond), {oB}, 0)

        For Each oOrder In {oFirst, oSecond}
            Assert.True(oOrder.OrderNumber > 999999999999999L)
            Assert.Equal(CDbl(oOrder.OrderNumber), Scalar(oApp, "select OrderNumber from Sales_SalesOrderHeader where OrderID=" & oOrder.OrderID))
            Assert.Equal(oOrder.OrderID, Scalar(oApp, "select OrderID from Sales_SalesOrderHeader where OrderNumber=" & oApp.DB.AddC(CDec(oOrder.OrderNumber))))
        Next
    End Sub

    <Fact>
    Public Sub HeldOrder()
        Dim oApp = NewLoggedOnApp()
        Dim oMember = NewMember(oApp, "1001")
        Dim oA = NewProduct(oApp, "A", 100, 0)
        Dim oTbl As New CSalesOrderHeaderCacheTbl(oApp)
        Dim oHeld As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord = oTbl.CreateSalesOrder(oMember)
        oHeld.OrderNote = "等人"
        Save(oHeld)
        For n As Integer = 1 To 2
            Dim oLine As CSalesOrderDetailTbl.CSalesOrderDetailRecord = oHeld.OrderDetailTbl.NewRecord(lbeRecordState.NewAdd)
            oLine.ProductID = oA.ProductID : oLine.QtyOrdered = n : oLine.UnitPrice = 100
            Save(oLine)
        Next

        ' Taken up again on another screen: the held order with its two lines.
        Dim oAgain As New CSalesOrderHeaderCacheTbl(oApp)
        Assert.Equal(1, oAgain.LoadFromTable())
        Dim oRec As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord = oAgain.Rows(0)
        Assert.Equal(oMember.MemberID, oRec.MemberID)
        Assert.Equal(2, oRec.OrderDetailTbl.LoadFromTable())
        Assert.Equal(0, New CSalesOrderHeaderTbl(oApp, False, lbeSalesOrderType.销售单).LoadFromTable())
        Assert.True(oRec.Delete())
        Assert.Equal(0.0, Scalar(oApp, "select count(*) from Sales_SalesOrderDetailCache"))
        Assert.Equal(0.0, Scalar(oApp, "select count(*) from Sales_SalesOrderHeaderCache"))
    End Sub

    <Fact>
    Public Sub ShowOneOrder()
        Dim oApp = NewLoggedOnApp()
        Dim oMember = NewMember(oApp, "1001")
        Dim oA = NewProduct(oApp, "A", 100, 0), oB = NewProduct(oApp, "B", 50, 0), oWorker = NewWorker(oApp, "07")
        Dim oMention As CEmployeeConsumeMentionTbl.CEmployeeConsumeMentionRecord = New CEmployeeConsumeMentionTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        oMention.ShopID = oApp.OpShopID : oMention.ProductID = oA.ProductID : oMention.CashMentionValue = 5
        Save(oMention)
        Dim oHeader = NewOrder(oApp, lbeSalesOrderType.销售单, oMember, oA, 1, oWorker.WorkerID, oB, 1, 0)
        CheckOut(New CSalesOrderHeaderFormula(oApp, oMember, oHeader), {oA, oB}, 0)

        Dim oTbl As New CSalesOrderHeaderTbl(oApp, False, lbeSalesOrderType.销售单)
        oTbl.LoadFromTable()
        Dim oDetail As New CGetOrderDetail(oTbl.Rows(0))
        Assert.Equal(2, oDetail.OrderDetailTbl.Rows.Count)
        Assert.Equal("PB", CType(oDetail.OrderDetailTbl.Rows(1), CSalesOrderDetailTbl.CSalesOrderDetailRecord).ProductName)
        Assert.Equal("M1001", oDetail.MemberRecord.MemberName)
        Dim oHistory As DataTable = oDetail.OrderStoredValHistoryEnquiry.GetDataTable()
        Assert.Equal(1, oHistory.Rows.Count)
        Assert.Equal(150.0, CDbl(oHistory.Rows(0)("StoredScoreQty")))
        Assert.Equal(0, oDetail.OrderWorkerStoredValEnqiry.GetDataTable().Rows.Count)
    End Sub

    <Fact>
    Public Sub SalesReports()
        Dim oApp = NewLoggedOnApp()
        Dim oMember = NewMember(oApp, "1001")
        Dim oA = NewProduct(oApp, "A", 100, 0), oB = NewProduct(oApp, "B", 50, 0)
        Dim oSale = NewOrder(oApp, lbeSalesOrderType.销售单, oMember, oA, 2, 0, oB, 1, 0)
        CheckOut(New CSalesOrderHeaderFormula(oApp, oMember, oSale), {oA, oB}, 0)
        CheckOut(New CStoreCountHeaderFormula(oApp, oMember, NewOrder(oApp, lbeSalesOrderType.储次单, oMember, oB, 4, 0)), {oB}, 0)
        Dim oUndone = NewOrder(oApp, lbeSalesOrderType.销售单, oMember, oA, 1, 0)
        CheckOut(New CSalesOrderHeaderFormula(oApp, oMember, oUndone), {oA}, 0)
        Assert.True(oUndone.PutToRecycle())
        Dim fnSales = Function() New CSalesOrderHeaderTbl(oApp, False, lbeSalesOrderType.销售单)

        ' The order list takes its types from the screen's filter: both live orders, the sale of 250
        ' alone, or the undone one.
        Dim oEnq As New CSalesOrderHeaderEnquiry(fnSales())
        AssertRows(2, oEnq)
        Dim oTypes As New CSalesOrderTypeMgr
        oTypes.AddOrderType(lbeSalesOrderType.销售单)
        oEnq.UserFilterWhere = oTypes.GetOrderTypeWhere()
        Dim oRows As DataTable = oEnq.GetDataTable()
        Assert.Equal(1, oRows.Rows.Count)
        Assert.Equal(250.0, CDbl(oRows.Rows(0)("TotalAmountDiscount")), 2)
        oEnq.UserFilterWhere = "a.DeleteFlag=1"
        Assert.Equal(oUndone.OrderID, CLng(oEnq.GetDataTable().Rows(0)("OrderID")))
        ' The member's page lists every order that moved points, the undone one too.
        AssertRows(3, New CAllSalesOrderEnquiry(New CSalesOrderHeaderTbl(oApp, False, lbeSalesOrderType.Unknown), oMember))
        ' Without a member it lists the register's live orders: the sale and the count top-up.
        AssertRows(2, New CAllSalesOrderEnquiry(New CSalesOrderHeaderTbl(oApp, False, lbeSalesOrderType.Unknown), Nothing))
        AssertRows(2, New CSalesProductEnquiry(fnSales()))
        AssertRows(2, New CSalesOrderDetailEnq_Mention(oSale.OrderDetailTbl, oSale.OrderID))
        AssertRows(1, New CProdSalesOrderDetailEnquiry(fnSales(), CProdSalesOrderDetailEnquiry.lbeEnquiryType.消售明细, oB))
        AssertRows(1, New CSalesRejectedHeadEnquiry(fnSales()))
        AssertRows(2, New CSalesRejectedDetailEnquiry(fnSales()))
        AssertRows(1, New CSalesUndoEnquiry(fnSales()))
        Assert.Equal(1, CInt(New CSalesUndoCountEnquiry(fnSales()).GetDataTable().Rows(0)(0)))
        Dim oMonth As DataTable = New CMemberTotalByMonthEnquiry(fnSales(), CMemberTotalByMonthEnquiry.lbeGroupByOption.ByMember).GetDataTable()
        Assert.Equal(1, oMonth.Rows.Count)
    End Sub

End Class
