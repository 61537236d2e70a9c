Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sales
Imports VIPCardLibrary.Sales.Order
Imports VIPCardLibrary.Formulas

''' <summary>Storing value, top-ups, card sales, deposits, transfers, shop accounts, undo.</summary>
Public Class StoredValueTests

    ''' <summary>
    ''' Creates and stores a member grade with a card sale price, an initial stored value and
    ''' initial points, all 0 by default; the assert stops the test at once if the grade cannot be
    ''' stored, and the card-sale tests pass 100, 50 and 20 here.
    ''' </summary>
    Private Shared Function SvGrade(ByVal oApp As TCommonApplicationLib, Optional ByVal fPrice As Single = 0, Optional ByVal fInitValue As Single = 0, Optional ByVal fInitScore As Single = 0) As CMemberGradeTbl.CMemberGradeRecord
        Dim oRec As CMemberGradeTbl.CMemberGradeRecord = New CMemberGradeTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        oRec.GradeName = "金卡" : oRec.CardSalePrice = fPrice : oRec.InitStoredValueAmount = fInitValue : oRec.InitStoredScoreQty = fInitScore
        Assert.True(oRec.SubmitExtend(False), "grade not stored")
        Return oRec
    End Function

    ''' <summary>
    ''' The member's name is built from the card number, and the grade ID defaults to 1; with bStore
    ''' False the record comes back unsaved, so the caller can set more fields first, as the card
    ''' sale does with SalesPersonWorkerID before its own SubmitExtend.
    ''' </summary>
    Private Shared Function SvMember(ByVal oApp As TCommonApplicationLib, ByVal sCard As String, Optional ByVal nGradeID As Short = 1, Optional ByVal bStore As Boolean = True) As CMemberTbl.CMemberRecord
        Dim oRec As CMemberTbl.CMemberRecord = New CMemberTbl(oApp, False, False).NewRecord(lbeRecordState.NewAdd)
        oRec.CardNo = sCard : oRec.MemberName = "会员" & sCard : oRec.MemberGradeID = nGradeID
        If bStore Then Assert.True(oRec.SubmitExtend(False), "member not stored")
        Return oRec
    End Function

    ''' <summary>
    ''' Returns a new, unsaved order header of the given type; the formula built on it fills it in,
    ''' and SvCheckOut stores it, which is when OrderID gets its value.
    ''' </summary>
    Private Shared Function SvOrder(ByVal oApp As TCommonApplicationLib, ByVal eType As lbeSalesOrderType) As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord
        Return New CSalesOrderHeaderTbl(oApp, False, eType).NewRecord(lbeRecordState.NewAdd)
    End Function

    ''' <summary>The member's balance row as stored now.</summary>
    Private Shared Function SvData(ByVal oApp As TCommonApplicationLib, ByVal nMemberID As Integer) As CMemberDataTbl.CMemberDataRecord
        ' A new read-only member record is built on each call with only MemberID set, so the tests
        ' call this again after every checkout or undo instead of reusing a returned record.
        Dim oRec As CMemberTbl.CMemberRecord = New CMemberTbl(oApp, False, False).NewRecord(lbeRecordState.ReadOnly)
        oRec.MemberID = nMemberID
        Return oRec.MemberDataRecord
    End Function

    ''' <summary>
    ''' Takes the first column of the first row as a Double, turning an empty result or DBNull into
    ''' 0, so a sum() over no rows compares equal to 0; the assert shows the failing SQL if the
    ''' query itself errs.
    ''' </summary>
    Private Shared Function SvScalar(ByVal oApp As TCommonApplicationLib, ByVal sSql As String) As Double
        Dim dt As DataTable = oApp.DB.GetDataTable(sSql)
        Assert.False(oApp.DB.HasError(), sSql)
        Return If(dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0)(0)), CDbl(dt.Rows(0)(0)), 0)
    End Function

    Private Shared Sub SvNoErrors(ByVal oApp As TCommonApplicationLib)
        Dim oErrs = oApp.DB.Errors
        ' On failure, lists every collected database error as "Source: Message", joined by " | ",
        ' so one failed checkout reports all of its causes.
        Assert.True(oErrs.Count = 0, String.Join(" | ", Enumerable.Range(0, oErrs.Count).Select(Function(i) oErrs(i).Source & ": " & oErrs(i).Message)))
    End Sub

    Private Shared Sub SvQuick(ByVal oApp As TVIPCardApplicationLib, ByVal oMember As CMemberTbl.CMemberRecord, ByVal oAction As Action(Of CQuickStoreHeaderFormula))
        ' Each call makes its own quick-store order and formula; the action sets the amount, and
        ' the checkout writes a separate order and history row, which
        ' QuickTopUpAndPointAdjustments counts.
        Dim oFormula As New CQuickStoreHeaderFormula(oApp, oMember, SvOrder(oApp, lbeSalesOrderType.快速储值积分))
        oAction(oFormula)
        SvCheckOut(oFormula)
    End Sub

    Private Shared Function SvShopData(ByVal oApp As TCommonApplicationLib, ByVal nShopID As Integer) As CShopDataTbl.CShopDataRecord
        ' Read fresh on every call, so balances changed by an earlier formula are seen only
        ' through a new call.
        Dim oRec As CShopDataTbl.CShopDataRecord = New CShopDataTbl(oApp).NewRecord(lbeRecordState.ReadOnly)
        oRec.ShopID = nShopID
        oRec.GetDetail()
        Return oRec
    End Function

    ''' <summary>As the shop account screen does it: check, then store and log.</summary>
    Private Shared Function SvShopChange(ByVal oFormula As CShopChangeDataFormula, ByVal fAmount As Single) As Boolean
        ' The same amount goes into ShopAdjustdData and TotalAmountDiscount; when OnValid refuses,
        ' nothing is stored or logged, and the tests count the one message box raised for each
        ' refusal.
        oFormula.ShopAdjustdData = fAmount : oFormula.TotalAmountDiscount = fAmount : oFormula.OrderNote = "调整"
        If Not oFormula.OnValid() Then Return False
        Assert.True(oFormula.SubmitExtend())
        ' Each successful change adds one log entry; ShopAccountTopUpAndDeduction expects two
        ' after two changes.
        oFormula.AddSysLog()
        Return True
    End Function

    ''' <summary>As a host checks an order out: calculate, batch, check out with the keyed amount.</summary>
    Private Shared Sub SvCheckOut(ByVal oFormula As COrderHeaderFormulaBase, Optional ByVal fKeyed As Double = 0)
        ' The steps run in this order: totals are worked out, the records are queued for the
        ' batch, then the order is checked out with the keyed amount (0 by default), and any
        ' database error fails the test.
        oFormula.CalculateFts()
        oFormula.AddRecordsToBatchSubmit()
        oFormula.CheckOutOrder(fKeyed)
        SvNoErrors(oFormula.App)
    End Sub

    <Fact>
    Public Sub StoreValueCreditsBalancePointsAndHistory()
        Dim oApp = NewLoggedOnApp()
        Dim oGrade = SvGrade(oApp)
        Dim oMember = SvMember(oApp, "A001", oGrade.MemberGradeID)
        Dim oOrder = SvOrder(oApp, lbeSalesOrderType.快速储值积分)
        Dim oFormula As New CStoreValueHeaderFormula(oApp, oMember, oOrder)
        ' Total and discount are both 300 with 30 points; the 200 keyed at checkout adds to the
        ' 300, giving the 500 asserted below.
        oOrder.TotalAmount = 300 : oOrder.TotalAmountDiscount = 300 : oOrder.StoredScoreQty = 30
        SvCheckOut(oFormula, 200)

        ' 300 paid plus 200 keyed: 500 on the card, 30 points, one history row of 500.
        Dim oData = SvData(oApp, oMember.MemberID)
        Assert.Equal(500.0F, oData.StoredValueAmount)
        Assert.Equal(30.0F, oData.StoredScoreQty)
        ' The accumulated points equal the 30 stored, since this is the member's first credit.
        Assert.Equal(30.0F, oData.AccTotalScoreQty)
        Assert.Equal(500.0, SvScalar(oApp, "select StoredValueAmount from Sales_SalesOrderHeader where OrderID=" & oOrder.OrderID))
        ' Summing by member, order and reason shows the whole 500 is written under the quick-store
        ' reason, not split across rows.
        Assert.Equal(500.0, SvScalar(oApp, "select sum(StoredValueAmount) from Sales_MemberStoredValHistory where MemberID=" & oMember.MemberID & " and OrderID=" & oOrder.OrderID & " and ReasonID=" & CInt(lbeStoredValReasonID.快速储值积分)))
        ' Commission is a licensed function: without it no commission row is written.
        Assert.Equal(0.0, SvScalar(oApp, "select count(*) from Human_EmployeeStoredValHistory"))
    End Sub

    <Fact>
    Public Sub QuickTopUpAndPointAdjustments()
        Dim oApp = NewLoggedOnApp()
        Dim oGrade = SvGrade(oApp)
        Dim oMember = SvMember(oApp, "A001", oGrade.MemberGradeID)
        ' The quick-store rules table is bound to this grade, so the formula below finds these
        ' rules through the member's grade.
        Dim oQuickTbl As New CMemberGradeQuickStoreValueTbl(oApp, oGrade)
        Dim oRule As CMemberGradeQuickStoreValueTbl.CMemberGradeQuickStoreValueRecord = oQuickTbl.NewRecord(lbeRecordState.NewAdd)
        ' One enabled rule: 1000 with a 10% gift.
        oRule.StoredValueAmount = 1000 : oRule.GivePercent = 10
        Assert.True(oRule.SubmitExtend(False))
        Dim oOff As CMemberGradeQuickStoreValueTbl.CMemberGradeQuickStoreValueRecord = oQuickTbl.NewRecord(lbeRecordState.NewAdd)
        ' A second rule, disabled, so it should not be offered.
        oOff.StoredValueAmount = 500 : oOff.State = lbeState.Disabled
        Assert.True(oOff.SubmitExtend(False))

        ' 1000 at 10% bonus stores 1100; 1000 is what was received. Only the enabled rule is offered.
        Dim oOrder = SvOrder(oApp, lbeSalesOrderType.快速储值积分)
        Dim oQuick As New CQuickStoreHeaderFormula(oApp, oMember, oOrder)
        ' Only one row is loaded, so the disabled 500 rule is left out.
        Assert.Equal(1, oQuick.MemberGradeTbl.MemberGradeQuickStoreValueTbl.Rows.Count)
        ' The amount and the chosen rule are given together; the bonus is 10% of 1000, so 1000 +
        ' 100 = 1100 goes on the card.
        oQuick.SetStoredRule(1000, oQuick.MemberGradeTbl.MemberGradeQuickStoreValueTbl.Rows(0))
        SvCheckOut(oQuick)
        ' The order records only the 1000 received, not the 1100 stored.
        Assert.Equal(1000.0, SvScalar(oApp, "select TotalAmountDiscount from Sales_SalesOrderHeader where OrderID=" & oOrder.OrderID))
        Assert.Equal(1100.0F, SvData(oApp, oMember.MemberID).StoredValueAmount)

        ' +50 points (sign forced), -20 points, -300 stored value: each its own order.
        SvQuick(oApp, oMember, Sub(f) f.QuickAddScoreQty(-50))
        ' 50 - 20 leaves 30 points.
        SvQuick(oApp, oMember, Sub(f) f.QuickDeductScoreQty(20))
        ' 1100 - 300 leaves 800 on the card.
        SvQuick(oApp, oMember, Sub(f) f.QuickDeductStoredValue(300))
        Dim oData = SvData(oApp, oMember.MemberID)
        Assert.Equal(800.0F, oData.StoredValueAmount)
        Assert.Equal(30.0F, oData.StoredScoreQty)
        ' Four history rows: the rule top-up plus the three SvQuick orders, one each.
        Assert.Equal(4.0, SvScalar(oApp, "select count(*) from Sales_MemberStoredValHistory where MemberID=" & oMember.MemberID))
    End Sub

    <Fact>
    Public Sub RuleTopUpWritesRuleHistory()
        Dim oApp = NewLoggedOnApp()
        Dim oGrade = SvGrade(oApp)
        Dim oMember = SvMember(oApp, "A001", oGrade.MemberGradeID)
        Dim oRule As CMemberGradeStoreValueRuleTbl.CMemberGradeStoreValueRuleRecord = New CMemberGradeStoreValueRuleTbl(oApp, oGrade).NewRecord(lbeRecordState.NewAdd)
        ' The rule takes 1000, gives 200 and 100 points on the first top-up, then 50 every 30
        ' days, 3 times.
        oRule.StoredValueAmount = 1000 : oRule.FirstGiveAmount = 200 : oRule.FirstGiveScoreQty = 100
        oRule.SeperateDays = 30 : oRule.GiveAmountEveryTime = 50 : oRule.GiveTotalCount = 3
        Assert.True(oRule.SubmitExtend(False))

        Dim oOrder = SvOrder(oApp, lbeSalesOrderType.规则储值单)
        Dim oFormula As New CRuleStoreHeaderFormula(oApp, oMember, oOrder)
        ' The rule is read back through the member's grade, and the formula works out the order
        ' from it.
        oFormula.SetStoredRule(oFormula.MemberGradeTbl.MemberGradeStoreValueRuleTbl.Rows(0))
        SvCheckOut(oFormula)

        ' The order: 1000 received, 1200 in total; the card gets the 1000 and the first gift of 200, and 100 points.
        Assert.Equal(1200.0F, oOrder.TotalAmount)
        Assert.Equal(1000.0F, oOrder.TotalAmountDiscount)
        Dim oData = SvData(oApp, oMember.MemberID)
        Assert.Equal(1200.0F, oData.StoredValueAmount)
        Assert.Equal(100.0F, oData.StoredScoreQty)
        ' The rule is copied to the member's rule history, not completed (0 of 3 gifts given).
        Dim dt = oApp.DB.GetDataTable("select OrderID, GiveTotalCount, GiveAmountEveryTime, Completed from Sales_RuleStoredValHistory where MemberID=" & oMember.MemberID)
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(oOrder.OrderID, CLng(dt.Rows(0)("OrderID")))
        ' Compared as Doubles so all three columns share one type; Completed 0 means none of the 3
        ' later gifts has been given yet.
        Assert.Equal({3.0, 50.0, 0.0}, {CDbl(dt.Rows(0)("GiveTotalCount")), CDbl(dt.Rows(0)("GiveAmountEveryTime")), CDbl(dt.Rows(0)("Completed"))})
    End Sub

    <Fact>
    Public Sub FixedTermDepositOpenAndClose()
        Dim oApp = NewLoggedOnApp()
        Dim oMember = SvMember(oApp, "A001", SvGrade(oApp).MemberGradeID)
        Dim oRule As CMemberInvestRuleTbl.CMemberInvestRuleRecord = New CMemberInvestRuleTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        ' A 12-month term.
        oRule.RuleName = "一年期" : oRule.InvestPeriod = 12 : oRule.PeriodType = lbeInvestPeriodType.月
        ' PeriodOp 小于 with 6% interest; the close below relies on these values for its interest.
        oRule.PeriodOp = lbeInvestPeriodOp.小于 : oRule.InterestRate = 6
        Assert.True(oRule.SubmitExtend(False))

        Dim oOrder = SvOrder(oApp, lbeSalesOrderType.理财投资)
        Dim oInvest As New CInvestStoreHeaderFormula(oApp, oMember, oOrder)
        ' The deposit amount is given along with the rule.
        oInvest.SetStoredRule(10000, oRule)
        SvCheckOut(oInvest)
        ' The deposit is on the order and its history row, never on the card's balance or points.
        Dim oHistory As CMemberInvestHistoryTbl.CMemberInvestHistoryRecord = New CMemberInvestHistoryTbl(oApp).NewRecord(lbeRecordState.ReadOnly)
        ' The history row is found by the InvestID the formula produced, then read back from the
        ' database.
        oHistory.InvestID = oInvest.MemberInvestHistoryRecord.InvestID
        Assert.True(oHistory.GetDetail())
        Assert.Equal({CDbl(oOrder.OrderID), oMember.MemberID, 10000.0, 0}, {CDbl(oHistory.OrderID), oHistory.MemberID, CDbl(oHistory.StoredValueAmount), oHistory.Completed})
        ' Twelve months of PeriodType 月 from today give the due date.
        Assert.Equal(Today.AddMonths(12), oHistory.DueDate.Date)
        Assert.Equal(10000.0F, oOrder.TotalAmountDiscount)
        ' The 10000 is only on the order (discount) and the history row; the card balance stays 0.
        Assert.Equal(0.0F, SvData(oApp, oMember.MemberID).StoredValueAmount)

        ' Closed after six months under 小于: half the 6% interest, 300.
        oHistory.InvestDate = Now.AddMonths(-6)
        Dim oClose = SvOrder(oApp, lbeSalesOrderType.理财投资结算)
        ' 10000 at 6% for half a year: 10000 × 0.06 × 6 / 12 = 300 interest, so 10300 is paid
        ' back.
        oClose.TotalAmountDiscount = 10300
        ' The closing formula is given the history record, so the deposit row and the closing
        ' order are linked.
        SvCheckOut(New CInvestClosingHeaderFormula(oApp, oMember, oClose, oHistory))
        Assert.True(oHistory.GetDetail())
        ' After the close the row is completed, points to the closing order and holds 10300 in
        ' total, of which 300 is interest.
        Assert.Equal({1.0, CDbl(oClose.OrderID), 10300.0, 300.0}, {CDbl(oHistory.Completed), CDbl(oHistory.ClosedOrderID), CDbl(oHistory.ClosedAmount), CDbl(oHistory.InterestAmount)})
        Dim oData = SvData(oApp, oMember.MemberID)
        ' Paying out does not credit the card: balance and points are still 0.
        Assert.Equal({0.0F, 0.0F}, {oData.StoredValueAmount, oData.StoredScoreQty})
    End Sub

    <Fact>
    Public Sub SellCardChargesGradePriceAndStartsBalance()
        Dim oApp = NewLoggedOnApp()
        Dim oGrade = SvGrade(oApp, 100, 50, 20)
        ' Stored only after the sales person is set on the next line.
        Dim oMember = SvMember(oApp, "A001", oGrade.MemberGradeID, False)
        oMember.SalesPersonWorkerID = 7
        Assert.True(oMember.SubmitExtend(False))
        Dim oOrder = SvOrder(oApp, lbeSalesOrderType.开卡收费单)
        ' 30 keyed at checkout, on top of the grade's initial 50.
        SvCheckOut(New CSaleCardHeaderFormula(oApp, oMember, oOrder), 30)

        ' The card costs 100 (consumed); the grade starts it at 50 plus 30 keyed, and 20 points.
        Assert.Equal({100.0F, 80.0F, 20.0F, 7.0F}, {oOrder.TotalAmountDiscount, oOrder.StoredValueAmount, oOrder.StoredScoreQty, CSng(oOrder.SalesWorkerID)})
        Dim oData = SvData(oApp, oMember.MemberID)
        ' ConsumedAmount takes the 100 card price; accumulated points equal the 20 given.
        Assert.Equal({80.0F, 20.0F, 20.0F, 100.0F}, {oData.StoredValueAmount, oData.StoredScoreQty, oData.AccTotalScoreQty, oData.ConsumedAmount})
        ' Selling the card sets InUsing to 1.
        Assert.Equal(1.0, SvScalar(oApp, "select InUsing from Sales_Member where MemberID=" & oMember.MemberID))
        ' The 80 is written under the card-sale reason.
        Assert.Equal(80.0, SvScalar(oApp, "select StoredValueAmount from Sales_MemberStoredValHistory where OrderID=" & oOrder.OrderID & " and ReasonID=" & CInt(lbeStoredValReasonID.开卡收费单)))
    End Sub

    <Fact>
    Public Sub TransferMovesBalanceAndPointsBetweenMembers()
        Dim oApp = NewLoggedOnApp()
        Dim nGrade As Short = SvGrade(oApp).MemberGradeID
        Dim oFrom = SvMember(oApp, "A001", nGrade)
        Dim oTo = SvMember(oApp, "A002", nGrade)
        Dim oStore As New CStoreValueHeaderFormula(oApp, oFrom, SvOrder(oApp, lbeSalesOrderType.快速储值积分))
        ' Only TotalAmount is set here, with no keyed amount; the checkout still credits 500 and
        ' 60 points to A001.
        oStore.SalesOrderHeaderRecord.TotalAmount = 500 : oStore.SalesOrderHeaderRecord.StoredScoreQty = 60
        SvCheckOut(oStore)

        ' 100 and 20 points out of A001 into A002: an order and a history row for each side.
        Dim oOrder = SvOrder(oApp, lbeSalesOrderType.会员转出单)
        ' The outgoing order carries negative amounts for the giving side.
        oOrder.StoredValueAmount = -100 : oOrder.StoredScoreQty = -20
        ' The receiving member is the fourth argument; the formula creates the incoming order for
        ' it.
        Dim oTran As New CTranAccountHeaderFormula(oApp, oFrom, oOrder, oTo)
        SvCheckOut(oTran)
        Dim oData = SvData(oApp, oFrom.MemberID)
        ' A001 goes 500 - 100 = 400 and 60 - 20 = 40, while its accumulated points stay 60.
        Assert.Equal({400.0F, 40.0F, 60.0F}, {oData.StoredValueAmount, oData.StoredScoreQty, oData.AccTotalScoreQty})
        oData = SvData(oApp, oTo.MemberID)
        ' A002 gets 100 and 20 points, but its accumulated points stay 0, so points received by
        ' transfer do not add to them.
        Assert.Equal({100.0F, 20.0F, 0.0F}, {oData.StoredValueAmount, oData.StoredScoreQty, oData.AccTotalScoreQty})
        ' The incoming order has its own OrderID, distinct from the outgoing one.
        Dim nIn As Long = oTran.TranSalesOrderHeaderRecord.OrderID
        Assert.True(nIn > 0 AndAlso nIn <> oOrder.OrderID)
        Assert.Equal(CDbl(lbeSalesOrderType.会员转入单), SvScalar(oApp, "select OrderType from Sales_SalesOrderHeader where OrderID=" & nIn & " and MemberID=" & oTo.MemberID))
        ' History mirrors the move: -100 on the giver's outgoing order, +100 on the receiver's
        ' incoming order under the transfer-in reason.
        Assert.Equal(-100.0, SvScalar(oApp, "select StoredValueAmount from Sales_MemberStoredValHistory where MemberID=" & oFrom.MemberID & " and OrderID=" & oOrder.OrderID))
        Assert.Equal(100.0, SvScalar(oApp, "select StoredValueAmount from Sales_MemberStoredValHistory where MemberID=" & oTo.MemberID & " and OrderID=" & nIn & " and ReasonID=" & CInt(lbeStoredValReasonID.会员转入单)))
    End Sub

    <Fact>
    Public Sub ShopAccountTopUpAndDeduction()
        Dim oApp = NewLoggedOnApp()
        ' Shop 1 gets 1000 stored value.
        Assert.True(SvShopChange(New CShopChangeDataFormula(SvShopData(oApp, 1), lbeShopDataType.StoredValue, lbeShopDataOpType.Increase), 1000))
        ' And 50 message credits, kept as a separate count from stored value.
        Dim oMsg As New CShopChangeDataFormula(SvShopData(oApp, 1), lbeShopDataType.StoredMsg, lbeShopDataOpType.Increase)
        Assert.True(SvShopChange(oMsg, 50))
        Assert.Equal({1000.0F, 50.0F}, {SvShopData(oApp, 1).StoredValueAmount, CSng(SvShopData(oApp, 1).StoredMsgCount)})
        Assert.Equal(CDbl(lbeSalesOrderType.店面充短信), SvScalar(oApp, "select OrderType from Sales_SalesOrderHeader where OrderID=" & oMsg.SalesOrderHeaderRecord.OrderID))
        Assert.Equal(50.0, SvScalar(oApp, "select StoredMsgCount from Sales_ShopStoredValHistory where RefOrderID=" & oMsg.SalesOrderHeaderRecord.OrderID & " and StoredMsgReasonID=" & CInt(lbeShopStoredMsgReason.总店增加短信)))
        ' One log entry per successful SvShopChange, so two here.
        Assert.Equal(2.0, SvScalar(oApp, "select count(*) from Sys_Log where LogOpType=" & CInt(lbeLogOpType.店面操作)))

        ' Deducting more than the shop holds is refused with a message; 400 leaves 600.
        Dim oTooMuch As New CShopChangeDataFormula(SvShopData(oApp, 1), lbeShopDataType.StoredValue, lbeShopDataOpType.Decrease)
        Dim bOK As Boolean = True
        ' 1500 is more than the 1000 held: one message box and a False result.
        Assert.Equal(1, AnswerMessageBoxes(Sub() bOK = SvShopChange(oTooMuch, 1500)).Count)
        Assert.False(bOK)
        Dim oDeduct As New CShopChangeDataFormula(SvShopData(oApp, 1), lbeShopDataType.StoredValue, lbeShopDataOpType.Decrease)
        ' 1000 - 400 leaves 600.
        Assert.True(SvShopChange(oDeduct, 400))
        Assert.Equal(600.0F, SvShopData(oApp, 1).StoredValueAmount)
        ' The deduction is written as -400 under its own reason.
        Assert.Equal(-400.0, SvScalar(oApp, "select StoredValueAmount from Sales_ShopStoredValHistory where StoredValueReasonID=" & CInt(lbeShopStoredValueReason.运营商扣除储值)))

        ' Shop orders may not be undone; recycling the history entry takes its amount back off.
        Dim oUndo As New Formulas.Undo.CUndoSimplyOrder(oApp, oDeduct.SalesOrderHeaderRecord.OrderID)
        ' The shop order cannot be undone; the refusal text is left in the last database error.
        Assert.False(oUndo.CanUndo())
        Assert.Contains("店面充储值单禁止撤单", oApp.DB.Errors.LastError.Message)
        ' Recycling the history entry reverses it: 600 + 400 is back to 1000.
        Assert.True(oDeduct.ShopStoredValHistoryRecord.PutToRecycle())
        Assert.Equal(1000.0F, SvShopData(oApp, 1).StoredValueAmount)
    End Sub

    <Fact>
    Public Sub ShopDataMovesBetweenParentAndChild()
        Dim oApp = NewLoggedOnApp()
        ' The parent, shop 1, starts with 1000.
        Assert.True(SvShopChange(New CShopChangeDataFormula(SvShopData(oApp, 1), lbeShopDataType.StoredValue, lbeShopDataOpType.Increase), 1000))

        ' The parent gives 300 to the child: +300 and -300, one order, two mirrored entries.
        Dim oMove As New CShopTranlateDataFormula(SvShopData(oApp, 2), SvShopData(oApp, 1), lbeShopDataType.StoredValue, lbeShopDataOpType.Increase)
        ' 300 goes to the child and leaves 1000 - 300 = 700 with the parent.
        Assert.True(SvShopChange(oMove, 300))
        Assert.Equal({300.0F, 700.0F}, {SvShopData(oApp, 2).StoredValueAmount, SvShopData(oApp, 1).StoredValueAmount})
        ' The +300 and -300 entries share one order, so they sum to 0.
        Assert.Equal(0.0, SvScalar(oApp, "select sum(StoredValueAmount) from Sales_ShopStoredValHistory where RefOrderID=" & oMove.SalesOrderHeaderRecord.OrderID))
        ' Both entries are tagged as a move between shops.
        Assert.Equal(CDbl(lbeShopStoredType.TranslateData), SvScalar(oApp, "select min(StoredType) from Sales_ShopStoredValHistory where RefOrderID=" & oMove.SalesOrderHeaderRecord.OrderID))

        ' The giving shop must hold enough: the parent for an increase, the child for a decrease.
        Dim bOK As Boolean = True
        Dim oTexts = AnswerMessageBoxes(Sub()
                                            ' 800 is more than the parent's 700, so the increase
                                            ' is refused.
                                            bOK = SvShopChange(New CShopTranlateDataFormula(SvShopData(oApp, 2), SvShopData(oApp, 1), lbeShopDataType.StoredValue, lbeShopDataOpType.Increase), 800)
                                            ' OrElse runs the second call only when the first
                                            ' returned False; 301 is more than the child's 300, so
                                            ' the decrease is refused too.
                                            bOK = bOK OrElse SvShopChange(New CShopTranlateDataFormula(SvShopData(oApp, 2), SvShopData(oApp, 1), lbeShopDataType.StoredValue, lbeShopDataOpType.Decrease), 301)
                                        End Sub)
        Assert.False(bOK)
        ' One message per refusal.
        Assert.Equal(2, oTexts.Count)
        ' Giving back 100: the child 200, the parent 800.
        Assert.True(SvShopChange(New CShopTranlateDataFormula(SvShopData(oApp, 2), SvShopData(oApp, 1), lbeShopDataType.StoredValue, lbeShopDataOpType.Decrease), 100))
        Assert.Equal({200.0F, 800.0F}, {SvShopData(oApp, 2).StoredValueAmount, SvShopData(oApp, 1).StoredValueAmount})

        ' Points and messages move the same way, the child's entry tagged with the kind moved.
        For Each eType In {lbeShopDataType.Score, lbeShopDataType.Message}
            ' The parent is first topped up with 100 of this kind, so it can give 40.
            Assert.True(SvShopChange(New CShopChangeDataFormula(SvShopData(oApp, 1), eType, lbeShopDataOpType.Increase), 100))
            Dim oMoveData As New CShopTranlateDataFormula(SvShopData(oApp, 2), SvShopData(oApp, 1), eType, lbeShopDataOpType.Increase)
            Assert.True(SvShopChange(oMoveData, 40))
            ' The child's entry carries the reason matching the kind moved: points or messages.
            Assert.Equal(CDbl(If(eType = lbeShopDataType.Score, lbeStoredValReasonID.店面充积分, lbeStoredValReasonID.店面充短信)),
                         SvScalar(oApp, "select RefReasonID from Sales_ShopStoredValHistory where ShopID=2 and RefOrderID=" & oMoveData.SalesOrderHeaderRecord.OrderID))
        Next
    End Sub

    <Fact>
    Public Sub UndoStoredValueOrdersPutsTheCardBack()
        Dim oApp = NewLoggedOnApp()
        ' Price 100, initial 50 and 20 points, as in the card-sale test.
        Dim oGrade = SvGrade(oApp, 100, 50, 20)
        Dim oMember = SvMember(oApp, "A001", oGrade.MemberGradeID)
        Dim oCard = SvOrder(oApp, lbeSalesOrderType.开卡收费单)
        ' Card sale with nothing keyed: 50 on the card, 20 points, 100 consumed.
        SvCheckOut(New CSaleCardHeaderFormula(oApp, oMember, oCard))
        Dim oStore As New CStoreValueHeaderFormula(oApp, oMember, SvOrder(oApp, lbeSalesOrderType.快速储值积分))
        ' 500 and 30 more points: 550 and 50.
        oStore.SalesOrderHeaderRecord.TotalAmount = 500 : oStore.SalesOrderHeaderRecord.StoredScoreQty = 30
        SvCheckOut(oStore)
        Dim oRule As CMemberGradeStoreValueRuleTbl.CMemberGradeStoreValueRuleRecord = New CMemberGradeStoreValueRuleTbl(oApp, oGrade).NewRecord(lbeRecordState.NewAdd)
        ' 1000 with a first gift of 200 and no first points.
        oRule.StoredValueAmount = 1000 : oRule.FirstGiveAmount = 200 : oRule.GiveTotalCount = 2
        Assert.True(oRule.SubmitExtend(False))
        Dim oRuleStore As New CRuleStoreHeaderFormula(oApp, oMember, SvOrder(oApp, lbeSalesOrderType.规则储值单))
        oRuleStore.SetStoredRule(oRule)
        SvCheckOut(oRuleStore)
        Dim oData = SvData(oApp, oMember.MemberID)
        ' 50 + 500 + 1200 = 1750; points 20 + 30 = 50; consumed still 100.
        Assert.Equal({1750.0F, 50.0F, 100.0F}, {oData.StoredValueAmount, oData.StoredScoreQty, oData.ConsumedAmount})

        ' Undoing the rule top-up and the top-up leaves the card as sold: 50 and 20 points.
        Dim oUndoRule As New Formulas.Undo.CUndoStoreValueOrder(oApp, oRuleStore.SalesOrderHeaderRecord.OrderID)
        ' The rule top-up is undone first, then the plain top-up.
        Assert.True(oUndoRule.ExecUndo())
        Assert.True(New Formulas.Undo.CUndoStoreValueOrder(oApp, oStore.SalesOrderHeaderRecord.OrderID).ExecUndo())
        oData = SvData(oApp, oMember.MemberID)
        ' Only the card sale's 50 and 20 points remain, and the accumulated points drop back to
        ' 20.
        Assert.Equal({50.0F, 20.0F, 20.0F}, {oData.StoredValueAmount, oData.StoredScoreQty, oData.AccTotalScoreQty})
        ' Undo flags the rule history as deleted rather than removing it.
        Assert.Equal(1.0, SvScalar(oApp, "select DeleteFlag from Sales_RuleStoredValHistory where MemberID=" & oMember.MemberID))
        ' Two undone orders, each with one flagged history row.
        Assert.Equal(2.0, SvScalar(oApp, "select count(*) from Sales_SalesOrderHeader where DeleteFlag=1"))
        Assert.Equal(2.0, SvScalar(oApp, "select count(*) from Sales_MemberStoredValHistory where DeleteFlag=1"))
        ' Undone once: refused the second time, as is an order that does not exist.
        Assert.False(oUndoRule.CanUndo())
        ' Order 999 does not exist, so the undo fails.
        Assert.False(New Formulas.Undo.CUndoSimplyOrder(oApp, 999).ExecUndo())
        ' The card sale undone: balance, points and consumed amount back to 0.
        Assert.True(New Formulas.Undo.CUndoSimplyOrder(oApp, oCard.OrderID).ExecUndo())
        oData = SvData(oApp, oMember.MemberID)
        Assert.Equal({0.0F, 0.0F, 0.0F, 0.0F}, {oData.StoredValueAmount, oData.StoredScoreQty, oData.AccTotalScoreQty, oData.ConsumedAmount})

        ' Transfers are never undone.
        Dim oTo = SvMember(oApp, "A002", oGrade.MemberGradeID)
        Dim oOut = SvOrder(oApp, lbeSalesOrderType.会员转出单)
        ' A transfer with no amounts set still produces outgoing and incoming orders.
        Dim oTran As New CTranAccountHeaderFormula(oApp, oMember, oOut, oTo)
        SvCheckOut(oTran)
        Dim oUndoOut As New Formulas.Undo.CUndoSimplyOrder(oApp, oOut.OrderID)
        ' Refused, with the refusal text in the last database error.
        Assert.False(oUndoOut.CanUndo())
        Assert.Contains("会员转出单禁止撤单", oApp.DB.Errors.LastError.Message)
        ' The incoming order is refused as well.
        Assert.False(New Formulas.Undo.CUndoSimplyOrder(oApp, oTran.TranSalesOrderHeaderRecord.OrderID).ExecUndo())
    End Sub

    ''' <summary>An order of the type with one line of the product, worked out as the sales screen does.</summary>
    Private Shared Function SvSell(ByVal oApp As TVIPCardApplicationLib, ByVal eType As lbeSalesOrderType, ByVal oMember As CMemberTbl.CMemberRecord, ByVal oProduct As Products.CProductTbl.CProductRecord, ByVal fQty As Single) As Long
        ' Built through CreateSalesOrder with the member, not through NewRecord.
        Dim oHeader As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord = New CSalesOrderHeaderTbl(oApp, False, eType).CreateSalesOrder(oMember)
        Dim oLine As CSalesOrderDetailTbl.CSalesOrderDetailRecord = oHeader.OrderDetailTbl.NewRecord(lbeRecordState.NewAdd)
        ' One line priced at the product's sale price.
        oLine.ProductID = oProduct.ProductID : oLine.UnitPrice = oProduct.SalePrice : oLine.QtyOrdered = fQty
        oHeader.OrderDetailTbl.Rows.AddObject(oLine)
        Dim oFormula As COrderHeaderFormulaBase
        ' Stored-count and count-use orders get their own formulas; every other type uses the
        ' general sales formula.
        Select Case eType
            Case lbeSalesOrderType.储次单 : oFormula = New CStoreCountHeaderFormula(oApp, oMember, oHeader)
            Case lbeSalesOrderType.计次消费单 : oFormula = New CCountConsumeHeaderFormula(oApp, oMember, oHeader)
            Case Else : oFormula = New CSalesOrderHeaderFormula(oApp, oMember, oHeader)
        End Select
        ' The cast to Object makes the call late-bound, so Add is found at run time on the
        ' concrete formula; CalculateFts then runs on whatever Add returns.
        CType(oFormula, Object).Add(oLine, oProduct).CalculateFts()
        ' The header totals are worked out after the line is added.
        oFormula.CalculateFts()
        ' A plain sale is checked out with minus its total keyed, so 2 × 30 gives -60 and the card
        ' pays the 60; other types key 0.
        SvCheckOut(oFormula, If(eType = lbeSalesOrderType.销售单, -oHeader.TotalAmountDiscount, 0))
        Return oHeader.OrderID
    End Function

    <Fact>
    Public Sub UndoSalesAndCountOrdersPutsStockAndCountsBack()
        Dim oApp = NewLoggedOnApp()
        Dim oMember = SvMember(oApp, "A001", SvGrade(oApp).MemberGradeID)
        Dim oProduct As Products.CProductTbl.CProductRecord = New Products.CProductTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        ' Sale price 30.
        oProduct.ProductCode = "A" : oProduct.ProductName = "洗剪吹" : oProduct.SalePrice = 30
        Assert.True(oProduct.SubmitExtend(False))
        Dim oInv As Products.CProductInventoryTbl.CProductInventoryRecord = New Products.CProductInventoryTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        oInv.ProductID = oProduct.ProductID : oInv.ShopID = oApp.OpShopID
        ' Stock for the logged-on shop starts at 10.
        oInv.UpdateCoreData(10)
        Dim sStock As String = "select Quantity from Prod_ProductInventory where ProductID=" & oProduct.ProductID
        Dim sCounts As String = "select Quantity from Sales_MemberProductInventory where MemberID=" & oMember.MemberID
        Dim sTotal As String = "select TotalQty from Sales_MemberProductInventory where MemberID=" & oMember.MemberID

        ' A sale of 2 (stock 8), 5 counts stored, 2 of them used (3 left).
        Dim nSale As Long = SvSell(oApp, lbeSalesOrderType.销售单, oMember, oProduct, 2)
        Dim nStore As Long = SvSell(oApp, lbeSalesOrderType.储次单, oMember, oProduct, 5)
        ' Counts stored 5, used 2, so 3 are left.
        Dim nUse As Long = SvSell(oApp, lbeSalesOrderType.计次消费单, oMember, oProduct, 2)
        Assert.Equal({8.0, 3.0}, {SvScalar(oApp, sStock), SvScalar(oApp, sCounts)})
        Dim oData = SvData(oApp, oMember.MemberID)
        ' Paid 60 from the card; 60 points for the sale and 150 for the counts bought.
        Assert.Equal({-60.0F, 210.0F}, {oData.StoredValueAmount, oData.StoredScoreQty})

        ' Each undone: the stock back to 10, the used counts back (5) with the lifetime total
        ' unchanged (5), the stored counts gone with their total (0).
        Assert.True(New Formulas.Undo.CUndoNormalSalesOrder(oApp, nSale).ExecUndo())
        Assert.True(New Formulas.Undo.CUndoCountConsumeOrder(oApp, nUse).ExecUndo())
        Assert.Equal({10.0, 5.0, 5.0}, {SvScalar(oApp, sStock), SvScalar(oApp, sCounts), SvScalar(oApp, sTotal)})
        ' Undoing the stored counts clears both the counts and their total.
        Assert.True(New Formulas.Undo.CUndoStoreCountOrder(oApp, nStore).ExecUndo())
        Assert.Equal({0.0, 0.0}, {SvScalar(oApp, sCounts), SvScalar(oApp, sTotal)})
        oData = SvData(oApp, oMember.MemberID)
        ' With all three undone, balance and points are back to 0.
        Assert.Equal({0.0F, 0.0F}, {oData.StoredValueAmount, oData.StoredScoreQty})
    End Sub

End Class
