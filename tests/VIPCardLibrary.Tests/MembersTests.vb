' Exercises VIPCardLibrary's member, grade, upgrade, shop-balance and report classes, each test on
' a freshly logged-on application. The private Mbr helpers create records the way the screens save
' them and assert every SubmitExtend, so a test fails at the step whose save was refused rather
' than later. Balances change only through increment objects, procedures or history entries. Many
' checks then read the result back through fresh tables, views, enquiries or plain SQL, so they
' see what was stored and not only the in-memory record. Several tests build small worked cases
' whose expected numbers follow from the amounts written earlier in the same test.
Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary
Imports VIPCardLibrary.Sales

Public Class MembersTests

    ''' <summary>A grade as the grade screen saves it.</summary>
    Private Shared Function MbrGrade(ByVal oApp As TVIPCardApplicationLib, ByVal nID As Short, ByVal sName As String, ByVal fDiscount As Single) As CMemberGradeTbl.CMemberGradeRecord
        ' NewRecord(NewAdd) gives a record for insertion; the discount factor is stored as given,
        ' and 95 is later expected to read back as the text 9.5折.
        Dim oRec As CMemberGradeTbl.CMemberGradeRecord = New CMemberGradeTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        oRec.MemberGradeID = nID : oRec.GradeName = sName : oRec.DiccountFactor = fDiscount
        Assert.True(oRec.SubmitExtend(False), "grade not stored")
        Return oRec
    End Function

    ''' <summary>A member as the member screen saves it, with its data row.</summary>
    Private Shared Function MbrAdd(ByVal oApp As TVIPCardApplicationLib, ByVal sCardNo As String, Optional ByVal nGradeID As Short = 1, Optional ByVal nIntroducerID As Integer = 0) As CMemberTbl.CMemberRecord
        ' SubmitExtend(False) returns False when the save is refused, and the assert turns that
        ' into a failure naming the card number.
        Dim oRec As CMemberTbl.CMemberRecord = New CMemberTbl(oApp, False, False).NewRecord(lbeRecordState.NewAdd)
        oRec.CardNo = sCardNo : oRec.MemberName = "M-" & sCardNo : oRec.MemberGradeID = nGradeID : oRec.IntroducerID = nIntroducerID
        Assert.True(oRec.SubmitExtend(False), "member not stored: " & sCardNo)
        ' The member's data row, holding balance and points, is made only after the member row
        ' exists; tests read and change it through MemberDataRecord.
        oRec.SafeCreateMemberData()
        Return oRec
    End Function

    ''' <summary>A shop as the shop screen saves it.</summary>
    Private Shared Sub MbrShop(ByVal oApp As TVIPCardApplicationLib, ByVal nShopID As Integer, ByVal sName As String, ByVal nParentShopID As Integer)
        Dim oRec As CShopTbl.CShopRecord = New CShopTbl(oApp, False).NewRecord(lbeRecordState.NewAdd)
        ' Every shop gets owner user 1; on a refused save the failure message carries the first
        ' database error, so it says why.
        oRec.ShopID = nShopID : oRec.ShopName = sName : oRec.ParentShopID = nParentShopID : oRec.ShopOwnerUserID = 1
        Assert.True(oRec.SubmitExtend(False), "shop not stored " & If(oApp.DB.HasError(), oApp.DB.Errors(0).Message, ""))
    End Sub

    ''' <summary>A stored-value history entry of the member (as an order writes it).</summary>
    Private Shared Sub MbrHistory(ByVal oMember As CMemberTbl.CMemberRecord, ByVal fValue As Single, ByVal fScore As Single)
        Dim oRec As CMemberStoredValHistoryTbl.CMemberStoredValHistoryRecord = New CMemberStoredValHistoryTbl(oMember.App, oMember).NewRecord(lbeRecordState.NewAdd)
        ' Positive and negative amounts go into the same kind of entry; the report enquiries later
        ' split them into added and deducted totals.
        oRec.StoredValueAmount = fValue : oRec.StoredScoreQty = fScore : oRec.ReasonID = Enums.lbeStoredValReasonID.快速储值积分
        Assert.True(oRec.SubmitExtend(False), "history not stored")
    End Sub

    ''' <summary>The shop's Sales_ShopData row as CShopDataTbl reads it.</summary>
    Private Shared Function MbrShopData(ByVal oApp As TVIPCardApplicationLib, ByVal nShopID As Integer) As CShopDataTbl.CShopDataRecord
        ' A Readonly record keyed by ShopID alone; GetDetail loads the stored row, so each call
        ' returns a fresh read rather than an earlier in-memory record.
        Dim oRec As CShopDataTbl.CShopDataRecord = New CShopDataTbl(oApp).NewRecord(lbeRecordState.Readonly)
        oRec.ShopID = nShopID
        oRec.GetDetail()
        Return oRec
    End Function

    ''' <summary>The loaded records of a table.</summary>
    Private Shared Function MbrRows(Of T As TRecordBase)(ByVal oTbl As TTableBase) As List(Of T)
        ' Rows is read by index and each item cast to T, giving a typed list that LINQ can filter
        ' and sort.
        Return Enumerable.Range(0, oTbl.Rows.Count()).Select(Function(i) CType(oTbl.Rows(i), T)).ToList()
    End Function

    ''' <summary>
    ''' Grades 1 and 2 are created first so members can refer to them; members then get IDs 1 and 2
    ''' in creation order, and both belong to the logged-on shop 1.
    ''' </summary>
    <Fact>
    Public Sub Members_AddFindDataGradeAndDeleteRules()
        Dim oApp = NewLoggedOnApp()
        MbrGrade(oApp, 1, "普通卡", 100)
        Dim oGold = MbrGrade(oApp, 2, "金卡", 95)
        Dim oA = MbrAdd(oApp, "C001", 2)
        Dim oB = MbrAdd(oApp, "C002")
        Assert.Equal(1, oA.MemberID) : Assert.Equal(2, oB.MemberID)
        Assert.Equal(1, oA.ShopID)

        ' found again by card number, as the card reader's lookup does
        Dim oTbl = oApp.AppService.MemberTbl
        oTbl.UserFilterWhere = "CardNo=" & oApp.DB.AddC("C001")
        ' LoadFromTable returns the number of rows loaded; the card number goes through DB.AddC
        ' rather than being pasted into the filter as a literal.
        Assert.Equal(1, oTbl.LoadFromTable())
        Dim oFound As CMemberTbl.CMemberRecord = oTbl.Rows(0)
        Assert.Equal("M-C001", oFound.MemberName)
        ' Member C001 holds grade 2, whose factor of 95 reads back as 9.5折.
        Assert.Equal("9.5折", oFound.GetGradeRecord().GetDiscountText())

        ' a card number is unique within the merchant
        Dim oDup As CMemberTbl.CMemberRecord = New CMemberTbl(oApp, False, False).NewRecord(lbeRecordState.NewAdd)
        oDup.CardNo = "C001" : oDup.MemberName = "dup"
        Assert.False(oDup.SubmitExtend(False))

        ' balance and points change by increments on the member's data row
        Dim oInc As New CIncreaseData With {.StoredValueAmount = 100, .GiveValueAmount = 20, .StoredScoreQty = 30, .AccTotalScoreQty = 30}
        ' Increments add to the stored totals: value 100 then -50 ends at 70, the GiveValueAmount
        ' of 20 is not folded into StoredValueAmount, and AccTotalScoreQty keeps the single 30.
        oFound.MemberDataRecord.OnUpdateCoreData(oInc)
        oFound.MemberDataRecord.OnUpdateCoreData(New CIncreaseData With {.StoredValueAmount = -50})
        Assert.Equal(70.0F, oFound.MemberDataRecord.StoredValueAmount)
        Assert.Equal(30.0F, oFound.MemberDataRecord.AccTotalScoreQty)

        ' a member in use, and a grade members hold, may not be deleted
        oFound.SetUsingIfNeed()
        Assert.False(oFound.Delete())
        Assert.Contains("已经使用", oApp.DB.Errors(0).Message)
        Assert.False(oGold.Delete())
        ' Deleting the unused member also removes its Sales_MemberData row, checked with plain SQL
        ' for MemberID 2.
        Assert.True(oB.Delete())
        Assert.Equal(0, oApp.DB.GetDataTable("select * from Sales_MemberData where MemberID=2").Rows.Count)
    End Sub

    <Fact>
    Public Sub AutoUpgradeMovesGradeDeductsPointsAndWritesHistory()
        Dim oApp = NewLoggedOnApp()
        ' Each array is one rule: grade before, score needed, grade after, score deducted. Grade 1
        ' rises to 2 at 100 and costs 50 points; grade 3 rises to 4 at 500 at no cost.
        For Each r In {New Short() {1, 100, 2, 50}, New Short() {3, 500, 4, 0}}
            Dim oRule As CMemberUpgradeTbl.CMemberUpgradeTblRecord = New CMemberUpgradeTbl(oApp).NewRecord(lbeRecordState.NewAdd)
            oRule.MemberGradeIDBefore = r(0) : oRule.StoredScoreQty = r(1) : oRule.MemberGradeIDAfter = r(2) : oRule.DeductScoreQty = r(3)
            Assert.True(oRule.SubmitExtend(False))
        Next
        Dim oUp = MbrAdd(oApp, "U1"), oLow = MbrAdd(oApp, "U2"), oTop = MbrAdd(oApp, "U3", 2)
        ' Both members hold 80 stored points, below the rule's 100, yet oUp's accumulated 120 is
        ' expected to pass and oLow's 99 to fail, so the threshold is measured on
        ' AccTotalScoreQty.
        oUp.MemberDataRecord.OnUpdateCoreData(New CIncreaseData With {.StoredScoreQty = 80, .AccTotalScoreQty = 120})
        oLow.MemberDataRecord.OnUpdateCoreData(New CIncreaseData With {.StoredScoreQty = 80, .AccTotalScoreQty = 99})

        Dim oOp As New Arithmetic.CMemberUpgradeOp(oApp)
        Dim sMsg As String = ""
        Assert.True(oOp.AutoUpgrade(oUp, sMsg))
        Assert.Equal("", sMsg)
        Dim dt = oApp.DB.GetDataTable("select m.MemberGradeID, d.StoredScoreQty, d.AccTotalScoreQty from Sales_Member m inner join Sales_MemberData d on m.RegisterID=d.RegisterID and m.MemberID=d.MemberID where m.MemberID=" & oUp.MemberID)
        ' After the upgrade: grade 2, stored points 80 - 50 = 30, accumulated total still 120.
        Assert.Equal({2L, 30L, 120L}, {CLng(dt.Rows(0)(0)), CLng(dt.Rows(0)(1)), CLng(dt.Rows(0)(2))})
        dt = oApp.DB.GetDataTable("select StoredScoreQty, ReasonID from Sales_MemberStoredValHistory where MemberID=" & oUp.MemberID)
        Assert.Equal(1, dt.Rows.Count)
        ' One history row records the deduction as -50 points with ReasonID 50.
        Assert.Equal({-50L, 50L}, {CLng(dt.Rows(0)(0)), CLng(dt.Rows(0)(1))})

        ' below the rule: stays, told why; a grade no rule starts from: stays, nothing said
        Assert.True(oOp.AutoUpgrade(oLow, sMsg))
        Assert.Equal("会员累积积分数量不足，不能够升级！", sMsg)
        sMsg = ""
        ' oTop is on grade 2, which no rule starts from, so it stays with an empty message and
        ' AutoUpgrade still returns True.
        Assert.True(oOp.AutoUpgrade(oTop, sMsg))
        Assert.Equal("", sMsg)
        Assert.Equal("1,2", String.Join(",", oApp.DB.GetDataTable("select MemberGradeID from Sales_Member where MemberID in (" & oLow.MemberID & "," & oTop.MemberID & ") order by MemberID").Rows.Cast(Of DataRow)().Select(Function(r) r(0))))
        ' Only oUp's upgrade wrote history; the two members left in place added nothing.
        Assert.Equal(1, oApp.DB.GetDataTable("select * from Sales_MemberStoredValHistory").Rows.Count)
    End Sub

    <Fact>
    Public Sub MemberReportsReturnTheMembersAndHistories()
        ' R1's birthday is today and R2's is in 20 days. History gives R1 +100/+10 and -30/-4 and
        ' R2 +50/0, and R1's data row is raised to 70 value and 6 points, matching its history
        ' sums.
        Dim oApp = NewLoggedOnApp()
        Dim oA = MbrAdd(oApp, "R1"), oB = MbrAdd(oApp, "R2")
        oA.Birthday = DateSerial(1992, Today.Month, Today.Day)
        oB.Birthday = DateSerial(1992, Today.AddDays(20).Month, Today.AddDays(20).Day)
        Assert.True(oA.SubmitExtend(False) And oB.SubmitExtend(False))
        MbrHistory(oA, 100, 10) : MbrHistory(oA, -30, -4) : MbrHistory(oB, 50, 0)
        oA.MemberDataRecord.OnUpdateCoreData(New CIncreaseData With {.StoredValueAmount = 70, .StoredScoreQty = 6})
        Dim oGift As CMemberExchangeGiftTbl.CMemberExchangeGiftRecord = New CMemberExchangeGiftTbl(oApp, False, oA).NewRecord(lbeRecordState.NewAdd)
        oGift.MemberID = oA.MemberID : oGift.GiftID = 1 : oGift.Quantity = 1 : oGift.StoredScoreQty = 4
        Assert.True(oGift.SubmitExtend(False))

        Dim oMain As New CMemberMainEnquiry(New CMemberTbl(oApp, False, False))
        Assert.Equal(2, oMain.GetDataTable().Rows.Count)
        ' The window of 0 to 7 days from today keeps R1, whose birthday is today, and drops R2,
        ' whose birthday is 20 days away.
        oMain.SetBirthdayUserFilter(0, 7)
        Dim oCards = oMain.GetDataTable().Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("CardNo"))).ToList()
        Assert.Contains("R1", oCards) : Assert.DoesNotContain("R2", oCards)
        Assert.Equal(2, New CMemberCountEnquiry(New CMemberTbl(oApp, False, False)).GetRecordCount())
        Dim dt = New CMemberDataEnquiry(New CMemberTbl(oApp, False, False)).GetDataTable()
        Assert.Equal(2, dt.Rows.Count)
        Assert.Equal(70.0, CDbl(dt.Select("MemberID=" & oA.MemberID)(0)("StoredValueAmount")))

        dt = New Order.CMemberStoredValHistoryEnquiry(New CMemberStoredValHistoryTblEx(oApp)).GetDataTable()
        ' All three history entries appear; the first row belongs to R2, whose entry was written
        ' last.
        Assert.Equal(3, dt.Rows.Count)
        Assert.Equal("M-R2", CStr(dt.Rows(0)("MemberName")))
        ' Score added is R1's 10 and score deducted its -4; stored value added is 100 + 50 = 150,
        ' and deducted is -30.
        Assert.Equal(10, New CMbrScoreAddedAmountEnquiry(New CMemberStoredValHistoryTblEx(oApp)).GetScoreChangedAmount())
        Assert.Equal(-4, New CMbrScoreDeductedAmountEnquiry(New CMemberStoredValHistoryTblEx(oApp)).GetScoreChangedAmount())
        Assert.Equal(150, New CMbrStoredValAddedAmountEnq(New CMemberStoredValHistoryTblEx(oApp)).GetStoredValChangedAmount())
        Assert.Equal(-30, New CMbrStoredValDeductedAmountEnq(New CMemberStoredValHistoryTblEx(oApp)).GetStoredValChangedAmount())
        Dim oPeriod As New CMemberPeriodDataTbl(oApp, Today, Today)
        oPeriod.LoadFromTable()
        ' Rows are keyed by MemberID as a string. Today's period gives R1 100 - 30 = 70 value and
        ' 10 - 4 = 6 points; a window ending yesterday finds no rows.
        Dim oPA As CMemberPeriodDataTbl.CMemberPeriodDataRecord = oPeriod.Rows.ItemByKey(CStr(oA.MemberID))
        Assert.Equal({70.0F, 6.0F}, {oPA.StoredValueAmount, oPA.StoredScoreQty})
        Assert.Equal(0, New CMemberPeriodDataTbl(oApp, Today.AddDays(-9), Today.AddDays(-1)).LoadFromTable())
        ' Counts the single gift exchange made by R1.
        Assert.Equal(1, New CGiftExgGiftCountEnquiry(New CMemberExchangeGiftTbl(oApp, False)).GetRecordCount())
    End Sub

    ''' <summary>Days to a birthday count to the next one: next year's once this year's has passed.</summary>
    <Fact>
    Public Sub BirthdayDaysCountToTheNextBirthday()
        ' Card numbers are the birthday's MMdd, so each result names the member it matched.
        Dim oApp = NewLoggedOnApp()
        For Each d In {Today.AddDays(5), Today.AddDays(-1)}
            Dim oM = MbrAdd(oApp, Format(d, "MMdd"))
            oM.Birthday = DateSerial(1992, d.Month, d.Day)
            Assert.True(oM.SubmitExtend(False))
        Next
        Dim oMain As New CMemberMainEnquiry(New CMemberTbl(oApp, False, False))
        oMain.SetBirthdayUserFilter(0, 7)
        Assert.Equal(Format(Today.AddDays(5), "MMdd"), CStr(oMain.GetDataTable().Rows.Cast(Of DataRow)().Single()("CardNo")))
        ' The birthday that passed yesterday is next due a year on: yesterday plus one year minus
        ' today is 364 days, or 365 when a 29 February falls between. Filtering on exactly that
        ' day must find it.
        Dim nDays As Integer = (Today.AddDays(-1).AddYears(1) - Today).Days
        oMain.SetBirthdayUserFilter(nDays, nDays)
        Assert.Equal(Format(Today.AddDays(-1), "MMdd"), CStr(oMain.GetDataTable().Rows.Cast(Of DataRow)().Single()("CardNo")))
    End Sub

    <Fact>
    Public Sub BirthdayWindowOverTheView()
        ' The birth years differ from each other and from the base year 2023, so the window has to
        ' match on month and day.
        Dim oApp = NewLoggedOnApp()
        For Each d In {#12/30/1985#, #1/2/1990#, #1/10/1990#, #12/28/1980#}
            Dim oM = MbrAdd(oApp, Format(d, "MMdd"))
            oM.Birthday = d
            Assert.True(oM.SubmitExtend(False))
        Next
        MbrAdd(oApp, "none")
        Dim oTbl As New CMemberBirthdayTbl(oApp)
        Assert.Equal(4, oTbl.LoadFromTable()) ' the member without a birthday is not in the view
        ' The window from 12/28 crosses the year end: it is expected to hold the 12/30 and 1/2
        ' birthdays, but not 1/10, and not 12/28 itself.
        oTbl.UserFilterWhere = oTbl.GenUserFilterWhere(#12/28/2023#, 7)
        Assert.Equal(2, oTbl.LoadFromTable())
        Assert.Equal({"0102", "1230"}, MbrRows(Of CMemberBirthdayTbl.CMemberFileRecord)(oTbl).Select(Function(r) r.CardNo).OrderBy(Function(c) c).ToArray())
        ' With a window of 0, only the member born on the base date 12/28 is returned.
        oTbl.UserFilterWhere = oTbl.GenUserFilterWhere(#12/28/2023#, 0)
        Assert.Equal(1, oTbl.LoadFromTable())
        Assert.Equal("1228", CType(oTbl.Rows(0), CMemberBirthdayTbl.CMemberFileRecord).CardNo)
    End Sub

    <Fact>
    Public Sub TeamOfIntroducedMembersWithPeriodTotals()
        ' The introducers form a chain: T2 and T3 under T1, T4 under T2, and T5 under T4.
        Dim oApp = NewLoggedOnApp()
        Dim oA = MbrAdd(oApp, "T1"), oB = MbrAdd(oApp, "T2", 1, 1), oC = MbrAdd(oApp, "T3", 1, 1)
        Dim oD = MbrAdd(oApp, "T4", 1, 2), oE = MbrAdd(oApp, "T5", 1, 4)
        MbrHistory(oB, 100, 10) : MbrHistory(oD, 50, 0)
        Dim oTeam As New CMemberTeamTbl(oApp)
        ' With a limit of 3, the expected IDs 1 to 4 include T1 itself and leave out T5, which
        ' sits below T4.
        oTeam.LoadAllLowerMembers(oA.MemberID, 3)
        Assert.Equal({1, 2, 3, 4}, MbrRows(Of CMemberTeamTbl.CMemberTeamRecord)(oTeam).Select(Function(r) r.MemberID).ToArray())
        ' Period totals come from today's history: 100 for T2, 50 for T4, and 0 for T3, which has
        ' none.
        oTeam.FillPeriodData(Today, Today)
        Assert.Equal(100.0, CType(oTeam.Rows.ItemByKey("2"), CMemberTeamTbl.CMemberTeamRecord).PeriodStoredValueAmount)
        Assert.Equal(50.0, CType(oTeam.Rows.ItemByKey("4"), CMemberTeamTbl.CMemberTeamRecord).PeriodStoredValueAmount)
        Assert.Equal(0.0, CType(oTeam.Rows.ItemByKey("3"), CMemberTeamTbl.CMemberTeamRecord).PeriodStoredValueAmount)

        ' the procedure the other databases use returns the same lower members
        Dim oParams As New lbDataAccessHelper.lbnDB.CProcParamList
        oParams.AddParam("RegisterID", oApp.RegisterID) : oParams.AddParam("MemberID", 1) : oParams.AddParam("MaxLevelLtd", 3)
        ' The procedure is given the same member and limit but returns only the lower members 2 to
        ' 4, without T1.
        Dim dt = oApp.DB.ExecProcReturnDTEx("lbsGetAllLowerMembers", oParams)
        Assert.Equal({2L, 3L, 4L}, dt.Rows.Cast(Of DataRow)().Select(Function(r) CLng(r("MemberID"))).ToArray())
    End Sub

    <Fact>
    Public Sub CallInHistoryPerMemberAndView()
        Dim oApp = NewLoggedOnApp()
        Dim oA = MbrAdd(oApp, "P1"), oB = MbrAdd(oApp, "P2")
        ' oA is listed twice, so P1 has two call-ins and P2 one; each phone number ends in the
        ' member's ID, which makes P1's 1391.
        For Each m In {oA, oA, oB}
            Dim oRec As CMemberCallInHistoryTbl.CMemberCallInHistoryRecord = New CMemberCallInHistoryTbl(oApp, m, False).NewRecord(lbeRecordState.NewAdd)
            oRec.MemberID = m.MemberID : oRec.CallInPhoneNo = "139" & m.MemberID
            Assert.True(oRec.SubmitExtend(False))
        Next
        Assert.Equal(2, New CMemberCallInHistoryTbl(oApp, oA, False).LoadFromTable())
        ' Passing Nothing as the member loads the entries of every member.
        Assert.Equal(3, New CMemberCallInHistoryTbl(oApp, Nothing, False).LoadFromTable())
        Dim oView As New CMemberCallInHistoryView(oApp, False)
        Assert.Equal(3, oView.LoadFromTable())
        ' The view rows carry the member's CardNo next to the call-in phone number.
        Assert.Equal(2, MbrRows(Of CMemberCallInHistoryView.CMemberCallInHistoryViewRecord)(oView).Where(Function(r) r.CardNo = "P1" AndAlso r.CallInPhoneNo = "1391").Count())
    End Sub

    <Fact>
    Public Sub ShopBalancesThroughProceduresAndHistory()
        Dim oApp = NewLoggedOnApp()
        ' Shop 2 is a branch under shop 1.
        MbrShop(oApp, 2, "分店", 1)
        Dim oShop = MbrShopData(oApp, 2)
        Assert.Equal("分店", New CShopDataTbl(oApp).GetShopName(2))
        ' An unknown shop ID gives an empty name rather than an error.
        Assert.Equal("", New CShopDataTbl(oApp).GetShopName(9))
        oShop.StoreStoredValue(300) : oShop.StoreStoredScore(40) : oShop.StoreStoredMsgCount(10)
        oShop.ShopIncreaseData.Clear() : oShop.ShopIncreaseData.ConsumedCount = 1 : oShop.ShopIncreaseData.ConsumedAmount = 25
        oShop.UpdateCoreData()
        ' SubStoredMsgCount adds its argument, so -3 brings 10 messages down to 7.
        oShop.SubStoredMsgCount(-3)
        oShop = MbrShopData(oApp, 2)
        ' Read back: 300 value, 40 points and 7 messages, plus the count of 1 and amount of 25
        ' that UpdateCoreData applied from ShopIncreaseData.
        Assert.Equal({300.0F, 40.0F, 7.0F, 1.0F, 25.0F}, {CSng(oShop.StoredValueAmount), CSng(oShop.StoredScoreQty), CSng(oShop.StoredMsgCount), CSng(oShop.ConsumedCount), oShop.ConsumedAmount})

        ' a history entry adds to the shop's balance; recycling it takes it off again
        Dim oHis As CShopStoredValHistoryTbl.CShopStoredValHistoryRecord = New CShopStoredValHistoryTbl(oApp, False).NewRecord(lbeRecordState.NewAdd)
        oHis.GenerateValuesForNewRecord()
        ' The -100 entry for shop 2 lowers its 300 to 200 once submitted.
        oHis.ShopID = 2 : oHis.StoredValueAmount = -100 : oHis.StoredValueReasonID = Enums.lbeShopStoredValueReason.运营商扣除储值
        Assert.True(oHis.SubmitExtend(False))
        Dim oHis2 As CShopStoredValHistoryTbl.CShopStoredValHistoryRecord = New CShopStoredValHistoryTbl(oApp, False).NewRecord(lbeRecordState.NewAdd)
        oHis2.GenerateValuesForNewRecord()
        ' No ShopID is set on this entry, and the assertion below finds its 5 points on shop 1.
        oHis2.StoredScoreQty = 5
        Assert.True(oHis2.SubmitExtend(False))
        Assert.Equal(200.0F, MbrShopData(oApp, 2).StoredValueAmount)
        Assert.Equal(5, MbrShopData(oApp, 1).StoredScoreQty)

        Dim oView As New CShopDataView(oApp)
        Assert.Equal(2, oView.LoadFromTable())
        Assert.Equal(200.0F, MbrRows(Of CShopDataView.CShopDataViewRecord)(oView).Single(Function(r) r.ShopID = 2).StoredValueAmount)
        ' The StoredValue view lists only the -100 entry; the StoredRecharge view lists both
        ' entries.
        Assert.Equal(1, New CShopStoredValHistoryView(oApp, Enums.lbeShopDataType.StoredValue).LoadFromTable())
        Assert.Equal(2, New CShopStoredValHistoryView(oApp, Enums.lbeShopDataType.StoredRecharge).LoadFromTable())
        Dim dt = New CShopTotalEnquiy(New CShopStoredValHistoryView(oApp, Enums.lbeShopDataType.StoredRecharge), CShopTotalEnquiy.lbeGroupByOption.ByShopYearMonth).GetDataTable()
        Assert.Equal(2, dt.Rows.Count)
        ' Grouped by shop, year and month, the two entries give two rows; the second is shop 2 for
        ' the current year with -100.
        Assert.Equal({2L, CLng(Today.Year), -100L}, {CLng(dt.Rows(1)("ShopID")), CLng(dt.Rows(1)("YearID")), CLng(dt.Rows(1)("StoredValueAmount"))})

        Dim oHisTbl As New CShopStoredValHistoryTbl(oApp, False)
        oHisTbl.UserFilterWhere = "ShopID=2"
        oHisTbl.LoadFromTable()
        ' Recycling the -100 entry restores shop 2 to 300 and leaves the StoredValue totals empty.
        Assert.True(CType(oHisTbl.Rows(0), CShopStoredValHistoryTbl.CShopStoredValHistoryRecord).PutToRecycle())
        Assert.Equal(300.0F, MbrShopData(oApp, 2).StoredValueAmount)
        Assert.Equal(0, New CShopTotalEnquiy(New CShopStoredValHistoryView(oApp, Enums.lbeShopDataType.StoredValue), CShopTotalEnquiy.lbeGroupByOption.ByShop).GetDataTable().Rows.Count)

        ' A balance of ten million with cents reads back whole.
        oShop.StoreStoredValue(10000000) : oShop.StoreStoredValue(0.5)
        ' This needs more than Single precision: between 2^23 and 2^24 a Single steps by 1, so it
        ' cannot hold 10000300.5.
        Assert.Equal(10000300.5, MbrShopData(oApp, 2).StoredValueAmount)
        oView.LoadFromTable()
        Assert.Equal(10000300.5, MbrRows(Of CShopDataView.CShopDataViewRecord)(oView).Single(Function(r) r.ShopID = 2).StoredValueAmount)
    End Sub

    <Fact>
    Public Sub ShopThatMustCoverItsBalanceIsRefusedAnOverdraw()
        Dim oApp = NewLoggedOnApp()
        ' the operating shop (made with the registrant) must cover what it gives out
        Dim oRec As CShopTbl.CShopRecord = New CShopTbl(oApp, False).NewRecord(lbeRecordState.Readonly)
        oRec.ShopID = 1
        Assert.True(oRec.GetDetail())
        oRec.CheckStoredValueAmount = Enums.lbeYesNo.是
        Assert.True(oRec.SubmitExtend(False))
        Assert.True(oApp.Logon("shop-a", "0001", "pw-shop-a"))
        Dim oShop = MbrShopData(oApp, 1)
        oShop.StoreStoredValue(100)
        ' 100 - 150 would go below zero, so this change is refused with the error checked next,
        ' and the balance stays at 100.
        oShop.StoreStoredValue(-150)
        Assert.Contains("店面储值余额不足", oApp.DB.Errors(0).Message)
        ' Points are not held to the cover rule: -5 raises no error.
        oShop.StoreStoredScore(-5)
        Assert.False(oApp.DB.HasError())
        ' Marked as the undo of an order, the same -150 passes the check, which gives the final
        ' 100 - 150 = -50.
        oShop.ShopIncreaseData.Clear() : oShop.ShopIncreaseData.StoredValueAmount = -150 : oShop.ShopIncreaseData.IsUndoOrder = 1
        oShop.UpdateCoreData()
        Assert.Equal({-50.0F, -5.0F}, {MbrShopData(oApp, 1).StoredValueAmount, CSng(MbrShopData(oApp, 1).StoredScoreQty)})
    End Sub

    <Fact>
    Public Sub AppServiceTablesAndManualCardInput()
        Dim oApp = NewLoggedOnApp()
        Dim oSvc = oApp.AppService
        ' Tables returns the same instances as the named properties, and Nothing for a table it
        ' does not serve.
        Assert.Same(oSvc.MemberTbl, oSvc.Tables("Sales_Member"))
        Assert.IsType(Of Products.CProductTbl)(oSvc.ProductTbl)
        Assert.Same(oSvc.ProductTbl, oSvc.Tables("Prod_Product"))
        Assert.Null(oSvc.Tables("Sales_Shop"))
        Dim oFuncs As New TAppFuncs(oApp)
        ' IsStopInputCardNoManually is True only when the group stops manual input and the
        ' parameter disallows it; if either one allows it, the result is False.
        oApp.CurrentUser.CurrentGroup.StopInputCardNoManually = True
        oApp.CoreParameter.OtherParams.是否允许手动输入卡号 = Enums.lbeYesNo.是
        Assert.False(oFuncs.IsStopInputCardNoManually())
        oApp.CoreParameter.OtherParams.是否允许手动输入卡号 = Enums.lbeYesNo.否
        Assert.True(oFuncs.IsStopInputCardNoManually())
        oApp.CurrentUser.CurrentGroup.StopInputCardNoManually = False
        Assert.False(oFuncs.IsStopInputCardNoManually())
    End Sub

    <Fact>
    Public Sub MemberInfoPanelShowsTheMember()
        Dim oApp = NewLoggedOnApp()
        MbrGrade(oApp, 2, "金卡", 95)
        Dim oM = MbrAdd(oApp, "V1", 2)
        oM.MobilePhoneNo = "13900000000" : oM.Birthday = #3/5/1990#
        Assert.True(oM.SubmitExtend(False))
        oM.MemberDataRecord.OnUpdateCoreData(New CIncreaseData With {.StoredValueAmount = 88.5, .StoredScoreQty = 12})
        Using oCtl As New CtlMemberInfo()
            Dim oTbl As New CMemberTbl(oApp, False, False)
            oCtl.Init(oTbl, True)
            oTbl.UserFilterWhere = "CardNo='V1'"
            oTbl.LoadFromTable()
            oCtl.SetValuesToControl(oTbl.Rows(0))
            Dim t = Function(s As String) oCtl.Controls.Find(s, True)(0).Text
            ' The grade shows as its name plus the discount text, the birthday as yyyy-MM-dd, and
            ' the cut-off date, never set by MbrAdd, as 永久有效.
            Assert.Equal({"V1", "M-V1", "13900000000", "金卡(9.5折)", "1990-03-05", "永久有效", "12"},
                         {t("CardNo"), t("MemberName"), t("MobilePhoneNo"), t("MemberGradeID"), t("Birthday"), t("Cut_Off_Date"), t("StoredScoreQty")})
            ' The balance is checked by containment only, so any formatting around 88.5 still
            ' passes.
            Assert.Contains("88.5", t("StoredValueAmount"))
        End Using
    End Sub

End Class
