' Prices one sales-order line for a member. It fills member-grade, product, birthday, shop and
' time-section factor groups and combines them with ProductCalcFactors.GetCalcResult. The result
' is written back to the detail record as discount and score factors, discounted prices, line and
' present amounts, and stored scores. Employee commission is worked out separately, either for the
' line's single sales worker or, when the registry requires it, for every worker listed in the
' product's mention table. Lookup tables, the member grade and worker history records come from
' the owning CSalesOrderHeaderFormula. Commission reads LineAmountDiscount as written by the
' factor pass, so it only sees current amounts if that pass has run first.
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sales
Imports VIPCardLibrary.Sales.Order
Imports VIPCardLibrary.Sales.Order.CSalesOrderDetailTbl
Namespace Formulas
    Public Class CSalesOrderDetailFormula
        Inherits COrderDetailFormulaBase
        ''' <summary>
        ''' Sales worker for this line. It is Nothing unless employee mention is allowed and the
        ''' line has a positive SalesWorkerID.
        ''' </summary>
        Protected m_SalesWorker As HumanResources.CWorkerTbl.CWorkerRecord = Nothing
        ''' <summary>
        ''' Cache behind ProductMentionTblWorker, built on first access.
        ''' </summary>
        Protected m_ProductMentionTblWorker As VIPCardLibrary.Products.CProductMentionTblEx
        Public Sub New(ByVal oOrderHeaderFormula As CSalesOrderHeaderFormula, ByVal oOrderDetailRecord As CSalesOrderDetailTbl.CSalesOrderDetailRecord, ByVal oProductRecord As VIPCardLibrary.Products.CProductTbl.CProductRecord)
            MyBase.New(oOrderHeaderFormula, oOrderDetailRecord, oProductRecord)
        End Sub
        Public ReadOnly Property ProductMentionTblWorker() As VIPCardLibrary.Products.CProductMentionTblEx
            Get
                ' The table is loaded for the ProductID at first access and kept for the life of
                ' this object, so a later change of ProductID on the record is not picked up.
                If m_ProductMentionTblWorker Is Nothing Then
                    m_ProductMentionTblWorker = New VIPCardLibrary.Products.CProductMentionTblEx(App, OrderDetailRecord.ProductID)
                End If
                Return m_ProductMentionTblWorker
            End Get
        End Property
        Public Overrides Sub LoadCalcParameters()
            ' Reset first so a worker from an earlier load does not survive when mention is now
            ' disallowed or the ID is zero.
            m_SalesWorker = Nothing
            If AllowEmployeeMention Then
                If Me.OrderDetailRecord.SalesWorkerID > 0 Then
                    m_SalesWorker = OrderHeaderFormula.GetSalesWorker(Me.OrderDetailRecord.SalesWorkerID)
                End If
            End If
        End Sub
        Public Overrides ReadOnly Property SalesWorker() As HumanResources.CWorkerTbl.CWorkerRecord
            Get
                Return m_SalesWorker
            End Get
        End Property
        Public ReadOnly Property OrderHeaderFormula() As CSalesOrderHeaderFormula
            Get
                Return m_OrderHeaderFormula
            End Get
        End Property

        Public ReadOnly Property EmployeeConsumeMentionTbl() As HumanResources.CEmployeeConsumeMentionTbl
            Get
                Return Me.OrderHeaderFormula.EmployeeConsumeMentionTbl
            End Get
        End Property
        Public ReadOnly Property ProductCategMemtionList() As VIPCardLibrary.HumanResources.CProductCategMemtionList
            Get
                Return Me.OrderHeaderFormula.ProductCategMemtionList
            End Get
        End Property
        Public ReadOnly Property ProductParamTbl() As VIPCardLibrary.Products.CProductParamTbl
            Get
                Return Me.OrderHeaderFormula.ProductParamTbl
            End Get
        End Property

        ''' <summary>
        ''' Builds each factor group from shop, member and product settings, then writes the
        ''' combined result and the derived amounts into OrderDetailRecord. oProductParamRecord
        ''' found here is reused further down for the product-only score override.
        ''' </summary>
        Protected Overrides Sub OnCalculateFts()
            Dim oMemberGradeRecord As CMemberGradeTbl.CMemberGradeRecord = Me.OrderHeaderFormula.MemberGradeRecord
            With Me.ProductCalcFactors.MemberGradeFt
                .DiscountFactor = oMemberGradeRecord.DiccountFactor
                .ScoreFactor = oMemberGradeRecord.ScoreFactor
                .SysScoreFactor = oMemberGradeRecord.SysScoreFactor
                .AllowDiscount = Me.ShopParameterRecord.AllowMemberGradeDiscount
                .AllowScore = Me.ShopParameterRecord.AllowMemberGradeScore
                ' For a walk-in (IsFIT) member the grade's score factors are zeroed and a note is
                ' appended. AllowScore is still set to 是.
                If Me.MemberRecord.IsFIT Then
                    .AllowScore = lbeYesNo.是
                    .Note &= ",散客不积分"
                    .ScoreFactor = 0
                    .SysScoreFactor = 0
                End If
            End With
            Dim oProductParamRecord As VIPCardLibrary.Products.CProductParamTbl.CProductParamRecord = Nothing
            With Me.ProductCalcFactors.ProductFt
                .InitValues()
                .AllowDiscount = Me.ShopParameterRecord.AllowProductDiscount
                .AllowScore = Me.ShopParameterRecord.AllowProductScore
                ' The product parameter lookup sits inside the discount gate, so when product
                ' discount is off the product's score factor is not read either.
                If .AllowDiscount > 0 Then
                    oProductParamRecord = Me.ProductParamTbl.Find(Me.ProductRecord, Me.MemberRecord)
                    If Not oProductParamRecord Is Nothing Then
                        .DiscountFactor = oProductParamRecord.DiscountFactor
                        If oProductParamRecord.ScoreFactorType = Products.lbeScoreFactorType.ByValue Then
                            ' A by-value score is turned into a percentage of the unit price. For
                            ' example, a score of 5 on a unit price of 50 gives SafeDiv(5, 50) *
                            ' 100 = 10.
                            .ScoreFactor = SafeDiv(oProductParamRecord.ScoreFactor, Me.OrderDetailRecord.UnitPrice) * 100
                        Else
                            .ScoreFactor = oProductParamRecord.ScoreFactor
                        End If
                    End If
                End If
                ' The note is cleared here, so only the special-price markers below can set it.
                .Note = ""
                ' Product sets and special products are marked; their own AllowDiscount and
                ' AllowScore flags can then switch off this group's discount and score.
                If Me.ProductRecord.ProductType = VIPCardLibrary.Products.lbeProductType.ProductSet OrElse Me.ProductRecord.SP_IsSpecialProduct > 0 Then
                    .Note = "特价"
                    If Me.ProductRecord.AllowDiscount < lbeYesNo.是 Then
                        .AllowDiscount = lbeYesNo.否
                        .DiscountFactor = 0
                        .Note &= ",不打折"
                    End If
                    If Me.ProductRecord.AllowScore < 1 Then
                        .AllowScore = lbeYesNo.否
                        .ScoreFactor = 0
                        .Note &= ",不积分"
                    End If
                End If
            End With
            ' Birthday factors come from the shop parameters only on the member's birthday;
            ' otherwise InitValues resets them. The allow flags are set either way, so only the
            ' factor values decide the effect.
            With Me.ProductCalcFactors.BirthdayFt
                If Me.MemberRecord.TodayIsBirthday() Then
                    .DiscountFactor = Me.ShopParameterRecord.BirthdayDiscountFactor
                    .ScoreFactor = Me.ShopParameterRecord.BirthdayScoreFactor
                    .SysScoreFactor = 0
                Else
                    .InitValues()
                End If
                .AllowDiscount = lbeYesNo.是
                .AllowScore = lbeYesNo.是
            End With
            With Me.ProductCalcFactors.ShopFt
                .DiscountFactor = Me.ShopParameterRecord.ShopDiscountFactor
                .ScoreFactor = Me.ShopParameterRecord.ShopScoreFactor
                .SysScoreFactor = 0
                .AllowDiscount = lbeYesNo.是
                .AllowScore = lbeYesNo.是
            End With
            ' Now is read once, so the time-frame lookup works from a single instant.
            Dim oTimeOfNow As Date = Now
            With Me.ProductCalcFactors.TimeSectionFt
                ' Discount and score share the AllowTimeSectionRule flag. Factors default to 100
                ' and are replaced only when a time-frame record matches the current time and
                ' product.
                .AllowDiscount = Me.ShopParameterRecord.AllowTimeSectionRule
                .AllowScore = .AllowDiscount
                .DiscountFactor = 100
                .ScoreFactor = 100
                .SysScoreFactor = 0
                .Note = ""
                If (.AllowDiscount > 0 OrElse .AllowScore > 0) Then
                    Dim oTimeFameDRecord As CTimeFrameDTbl.CTimeFrameDRecord = Me.ShopParameterRecord.FindTimeFrameDRecord(oTimeOfNow, Me.ProductRecord.ProductID)
                    If Not oTimeFameDRecord Is Nothing Then
                        .DiscountFactor = oTimeFameDRecord.DiscountFactor
                        .ScoreFactor = oTimeFameDRecord.ScoreFactor
                        .Note = oTimeFameDRecord.GetTFName()
                    End If
                End If
            End With
            ' Runs after every group is filled, so the walk-in clearing applies on top of all the
            ' values set above.
            If Me.MemberRecord.IsFIT Then
                ProductCalcFactors.ClearFactorsByFIT()
            End If
            Dim oResultFactor As CProductCalcFactor = Me.ProductCalcFactors.GetCalcResult(Me.ShopParameterRecord)
            With Me.OrderDetailRecord
                ' A manual discount overrides the computed factor only when both a discount user
                ' and a positive pointed factor are set.
                If .DiscountUserID > 0 AndAlso .DiscountFactorPointed > 0 Then
                    .DiscountFactor = .DiscountFactorPointed
                Else
                    .DiscountFactor = Math.Round(oResultFactor.DiscountFactor, 3)
                End If
                .ScoreFactor = Math.Round(oResultFactor.ScoreFactor, 3)
                .SysScoreFactor = Math.Round(oResultFactor.SysScoreFactor, 3)
                ' UnitPriceDiscount is UnitPrice times the factor. For example, 20 * 0.9 = 18.
                .UnitPriceDiscount = .UnitPrice * .DiscountFactor
                ' Presented units are only split out when a present user is set. With 5 ordered
                ' and 2 presented, LineAmount and LineAmountDiscount use 3 units and PresentAmount
                ' uses 2. If more are presented than ordered, the charged quantity is clamped to
                ' 0.
                If .QtyPresent > 0 AndAlso .PresentUserID > 0 Then
                    Dim oQtyOrdered As Single = .QtyOrdered - .QtyPresent
                    If oQtyOrdered < 0 Then oQtyOrdered = 0
                    .LineAmount = .UnitPrice * oQtyOrdered
                    .LineAmountDiscount = .UnitPriceDiscount * oQtyOrdered
                    .PresentAmount = .UnitPriceDiscount * .QtyPresent
                Else
                    .LineAmount = .UnitPrice * .QtyOrdered
                    .LineAmountDiscount = .UnitPriceDiscount * .QtyOrdered
                    .PresentAmount = 0
                End If
                Dim oScorePortion As Byte = Me.CoreParameter.ConsumeParams.消费积分小数位设置
                oScorePortion = 2
                ' Stored scores are based on the discounted line amount, not the list amount, and
                ' are rounded to oScorePortion decimal places.
                .StoredScoreQty = Math.Round(.LineAmountDiscount * .ScoreFactor, oScorePortion)
                .StoredSysScoreQty = Math.Round(.LineAmountDiscount * .SysScoreFactor, oScorePortion)
                Dim oAllowScore As Boolean = False
                ' Product sets and special products earn score only when the product's AllowScore
                ' is positive; every other product may earn score.
                If Me.ProductRecord.ProductType = VIPCardLibrary.Products.lbeProductType.ProductSet OrElse Me.ProductRecord.SP_IsSpecialProduct > 0 Then
                    If Me.ProductRecord.AllowScore > 0 Then
                        oAllowScore = True
                    End If
                Else
                    oAllowScore = True
                End If
                ' The product parameter's OnlyProductScore can replace the score computed from the
                ' combined factors. This needs a parameter record, a non-walk-in member and a
                ' product allowed to score.
                If Not oProductParamRecord Is Nothing AndAlso Not Me.MemberRecord.IsFIT AndAlso oAllowScore Then
                    If oProductParamRecord.OnlyProductScore > 0 Then
                        ' For a percent rule, both ScoreFactor and StoredScoreQty take the
                        ' product's own rate.
                        If oProductParamRecord.ScoreFactorType = Products.lbeScoreFactorType.ByPercent Then
                            .ScoreFactor = PercentToVal(oProductParamRecord.ScoreFactor)
                            .StoredScoreQty = Math.Round(.LineAmountDiscount * PercentToVal(oProductParamRecord.ScoreFactor), oScorePortion)
                        Else
                            ' For a by-value rule, the stored score is the per-unit score times
                            ' QtyOrdered, and ScoreFactor keeps the combined value.
                            .StoredScoreQty = Math.Round(oProductParamRecord.ScoreFactor * .QtyOrdered, oScorePortion)
                        End If
                    End If
                End If
                ' Runs last, so a product barred from scoring ends with zero score whatever the
                ' steps above set.
                If Not oAllowScore Then
                    .ScoreFactor = 0
                    .StoredScoreQty = 0
                End If
            End With
        End Sub
        ''' <summary>
        ''' Runs the factor pass and then, when the introducer function is enabled, the introducer
        ''' mention.
        ''' </summary>
        Public Overrides Sub CalculateFts()
            OnCalculateFts()
            If Me.AllowIntroducerFunc Then
                CalcIntroducerMention()
            End If
        End Sub

        ''' <summary>
        ''' Clears MentionMoney and both mention factor groups first, so a line that matches no rule
        ''' ends with no commission.
        ''' </summary>
        Protected Overrides Sub OnCalcEmpolyeeMention()
            With OrderDetailRecord
                .MentionMoney = 0
            End With
            Me.ProductCalcFactors.MemtionTypeFt.DiscountFactor = 0
            Me.ProductCalcFactors.MemtionValueFt.DiscountFactor = 0
            ' Single-worker path: the sales worker is fetched again through the header formula so
            ' SalesWorker matches the current SalesWorkerID.
            If Me.AllowEmployeeMention AndAlso Me.OrderDetailRecord.SalesWorkerID > 0 Then
                Me.m_SalesWorker = Me.OrderHeaderFormula.GetSalesWorker(Me.OrderDetailRecord.SalesWorkerID)
                ' An employee-specific rule is tried first; only if none matches is the
                ' product-category list consulted.
                Dim oEmployeeConsumeMentionRecord As HumanResources.CEmployeeConsumeMentionTbl.CEmployeeConsumeMentionRecord = Me.EmployeeConsumeMentionTbl.Find(Me.ProductRecord, Me.MemberRecord, Me.SalesWorker)
                If oEmployeeConsumeMentionRecord Is Nothing Then
                    oEmployeeConsumeMentionRecord = Me.ProductCategMemtionList.Find(Me.ProductRecord, Me.MemberRecord, Me.SalesWorker)
                End If
                ' Stores the rule that was found, or Nothing when neither lookup matched.
                m_EmployeeConsumeMentionFactor = oEmployeeConsumeMentionRecord
                If Not oEmployeeConsumeMentionRecord Is Nothing Then
                    Dim oMemtionTypeFt As CProductCalcFactor = Me.ProductCalcFactors.MemtionTypeFt
                    Dim oMemtionValueFt As CProductCalcFactor = Me.ProductCalcFactors.MemtionValueFt
                    Dim oMentionValue As Single = 0
                    With Me.OrderDetailRecord
                        oMemtionTypeFt.DiscountFactor = oEmployeeConsumeMentionRecord.CashMentionType
                        ' A worker the customer chose (SalesWorkerPointed) is paid from
                        ' CashMentionValue2; otherwise CashMentionValue is used.
                        If Not .SalesWorkerPointed Then
                            oMentionValue = oEmployeeConsumeMentionRecord.CashMentionValue
                        Else
                            oMentionValue = oEmployeeConsumeMentionRecord.CashMentionValue2
                        End If
                        oMemtionValueFt.DiscountFactor = oMentionValue

                        ' A percent rule applies to the discounted line amount; a by-value rule
                        ' pays the value per unit of QtyOrdered.
                        If oEmployeeConsumeMentionRecord.CashMentionType = HumanResources.lbeMentionValueType.ByPercent Then
                            .MentionMoney = .LineAmountDiscount * PercentToVal(oMentionValue)
                        Else
                            .MentionMoney = .QtyOrdered * oMentionValue
                        End If
                        ' Each commission is also logged in a worker history record created
                        ' through the header formula. The amount is split into pointed and
                        ' non-pointed parts, so exactly one of them equals MentionMoney.
                        Dim oWorkerStoredValHistoryRecord As HumanResources.CWorkerStoredValHistoryTbl.CWorkerStoredValHistoryRecord = Me.OrderHeaderFormula.CrtWorkerStoredValHistoryRecord(.SalesWorkerID)
                        oWorkerStoredValHistoryRecord.ProductID = .ProductID
                        oWorkerStoredValHistoryRecord.MentionMoney = .MentionMoney
                        oWorkerStoredValHistoryRecord.LineAmountDiscount = .LineAmountDiscount
                        oWorkerStoredValHistoryRecord.CashMentionType = oEmployeeConsumeMentionRecord.CashMentionType
                        oWorkerStoredValHistoryRecord.CashMentionValue = oMentionValue
                        oWorkerStoredValHistoryRecord.SalesWorkerPointed = IIf(.SalesWorkerPointed, lbeYesNo.是, lbeYesNo.否)
                        If Not .SalesWorkerPointed Then
                            oWorkerStoredValHistoryRecord.NonPointedMentionMoney = .MentionMoney
                            oWorkerStoredValHistoryRecord.PointedMentionMoney = 0
                        Else
                            oWorkerStoredValHistoryRecord.NonPointedMentionMoney = 0
                            oWorkerStoredValHistoryRecord.PointedMentionMoney = .MentionMoney
                        End If
                    End With
                End If
            Else
                ' Multi-worker path: reached only when no single sales worker applies, and only
                ' used when the registry demands multiple mentions.
                If Me.AllowEmployeeMention AndAlso App.RegistryInfo.MustMultiMention Then
                    If Not ProductMentionTblWorker Is Nothing Then
                        Dim oProductMentionTbl As Products.CProductMentionTblEx = ProductMentionTblWorker
                        If Not oProductMentionTbl Is Nothing Then
                            Dim oSumMentionMoney As Single = 0
                            Dim oPointedMentionMoney As Single = 0
                            With Me.OrderDetailRecord
                                Dim oDiscountAmount As Double = .LineAmountDiscount
                                Dim I As Integer
                                ' Every row of the product mention table is visited, and rows
                                ' without a positive SalesWorkerID are skipped. The line's
                                ' MentionMoney becomes the sum paid to all listed workers.
                                For I = 0 To oProductMentionTbl.Rows.UBound
                                    Dim oProductMentionRecordEx As Products.CProductMentionTblEx.CProductMentionRecordEx = oProductMentionTbl.Rows(I)
                                    If oProductMentionRecordEx.SalesWorkerID > 0 Then
                                        Dim oWorkerStoredValHistoryRecord As HumanResources.CWorkerStoredValHistoryTbl.CWorkerStoredValHistoryRecord = Me.OrderHeaderFormula.CrtWorkerStoredValHistoryRecord(oProductMentionRecordEx.SalesWorkerID)
                                        oWorkerStoredValHistoryRecord.ProductID = .ProductID
                                        ' oPointedMentionMoney holds the rate chosen for this row:
                                        ' MentionValue when the worker was not pointed,
                                        ' MentionValue2 when pointed.
                                        If Not oProductMentionRecordEx.SalesWorkerPointed Then
                                            oPointedMentionMoney = oProductMentionRecordEx.MentionValue
                                        Else
                                            oPointedMentionMoney = oProductMentionRecordEx.MentionValue2
                                        End If
                                        If oProductMentionRecordEx.MentionType = lbeValueCalcType.ByPercent Then
                                            oWorkerStoredValHistoryRecord.MentionMoney = oDiscountAmount * PercentToVal(oPointedMentionMoney)
                                        Else
                                            oWorkerStoredValHistoryRecord.MentionMoney = .QtyOrdered * oPointedMentionMoney
                                        End If
                                        oWorkerStoredValHistoryRecord.LineAmountDiscount = oDiscountAmount
                                        oWorkerStoredValHistoryRecord.CashMentionType = oProductMentionRecordEx.MentionType
                                        oWorkerStoredValHistoryRecord.CashMentionValue = oPointedMentionMoney
                                        oWorkerStoredValHistoryRecord.SalesWorkerPointed = IIf(oProductMentionRecordEx.SalesWorkerPointed, lbeYesNo.是, lbeYesNo.否)
                                        If Not oProductMentionRecordEx.SalesWorkerPointed Then
                                            oWorkerStoredValHistoryRecord.NonPointedMentionMoney = oWorkerStoredValHistoryRecord.MentionMoney
                                            oWorkerStoredValHistoryRecord.PointedMentionMoney = 0
                                        Else
                                            oWorkerStoredValHistoryRecord.NonPointedMentionMoney = 0
                                            oWorkerStoredValHistoryRecord.PointedMentionMoney = oWorkerStoredValHistoryRecord.MentionMoney
                                        End If
                                        ' A row with DeductFromTotal lowers the base used by later
                                        ' percent rows, clamped at zero. For example, with a base
                                        ' of 200 and a by-value row paying 5 on 2 units, the
                                        ' worker gets 10 and later rows use 190, so row order
                                        ' changes the result.
                                        If oProductMentionRecordEx.DeductFromTotal > 0 Then
                                            oDiscountAmount -= oWorkerStoredValHistoryRecord.MentionMoney
                                            If oDiscountAmount < 0 Then oDiscountAmount = 0
                                        End If
                                        oSumMentionMoney += oWorkerStoredValHistoryRecord.MentionMoney
                                    End If
                                Next
                                .MentionMoney = oSumMentionMoney
                            End With
                        End If
                    End If
                End If
            End If
        End Sub
        Protected Overrides Sub OnCalcIntroducerMention()

        End Sub


    End Class
End Namespace
