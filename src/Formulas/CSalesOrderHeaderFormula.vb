' Calculates and checks out an ordinary sales order for a member. Detail formulas are kept one per
' product ID in m_OrderDetailFormulaList. OnLoadCalcParameters loads product parameters and
' employee mention rules. CalculateFts totals the header, applies the whole-order rule or a manual
' discount, rounds amounts and scales scores, and then, when allowed, computes score rewards for
' the member's introducers. CheckOutOrder marks the order Completed, fills member data and submits
' the batch. Only after that does it run the queued UpdateCoreData delegates, including the
' inventory ones that OnAddSpRecordsToBatchSubmit queues for each detail line.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sales
Imports VIPCardLibrary.Sales.Order
Imports VIPCardLibrary.Sales.CShopParamOrderRuleTbl
Imports VIPCardLibrary.Products
Imports VIPCardLibrary.HumanResources
Imports VIPCardLibrary.Formulas
Imports VIPCardLibrary.Formulas.CTriggerRuleTbl

Namespace Formulas
Public Class CSalesOrderHeaderFormula : Inherits COrderHeaderFormulaBase
    Protected m_EmployeeConsumeMentionTbl As CEmployeeConsumeMentionTbl = Nothing
    ''' <summary>
    ''' Category mention list filled from the employee mention table only when employee mention is
    ''' allowed; otherwise it stays empty.
    ''' </summary>
    Protected m_ProductCategMemtionList As CProductCategMemtionList = Nothing
    ''' <summary>
    ''' Product parameter table, which OnLoadCalcParameters replaces and loads when product discount
    ''' is allowed.
    ''' </summary>
    Protected m_ProductParamTbl As CProductParamTbl = Nothing

    ''' <summary>
    ''' Keeps one detail formula per product ID. A later formula for a product already in the list
    ''' is ignored, so the first one stays.
    ''' </summary>
    Public Overloads Sub Add(ByVal oOrderDetailFormula As COrderDetailFormulaBase)
        If Not Me.m_OrderDetailFormulaList.ContainsKey(oOrderDetailFormula.ProductRecord.ProductID) Then
            Me.m_OrderDetailFormulaList.Add(oOrderDetailFormula.ProductRecord.ProductID, oOrderDetailFormula)
        End If
    End Sub

    ''' <summary>
    ''' Returns the existing formula when the product is already present, and in that case the
    ''' passed detail record is not used.
    ''' </summary>
    Public Overridable Overloads Function Add(ByVal oSalesOrderDetailRecord As CSalesOrderDetailTbl.CSalesOrderDetailRecord, ByVal oProductRecord As CProductTbl.CProductRecord) As COrderDetailFormulaBase
        If ContainsKey(oProductRecord.ProductID) Then
            Return Me.Item(oProductRecord.ProductID)
        Else
            Dim result As New CSalesOrderDetailFormula(Me, oSalesOrderDetailRecord, oProductRecord)
            Me.Add(result)
            Return result
        End If
    End Function

    Private m_ProductMentionDict As CProductMentionDict = Nothing
    Public Property ProductMentionDict As CProductMentionDict
        Get
            Return Me.m_ProductMentionDict
        End Get
        Set(value As CProductMentionDict)
            Me.m_ProductMentionDict = value
        End Set
    End Property

    Public Sub New(ByVal oApp As TVIPCardApplicationLib, ByVal oMemberRecord As CMemberTbl.CMemberRecord, ByVal oSalesOrderHeaderRecord As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord)
        MyBase.New(oApp, oMemberRecord, oSalesOrderHeaderRecord)
        Me.CreateOrder(oMemberRecord, oSalesOrderHeaderRecord)
    End Sub

    ''' <summary>
    ''' A table for the operating shop is built first but left unloaded. Only when product discount
    ''' is allowed is it replaced by a loaded table for the parameter record's shop.
    ''' </summary>
    Protected Overrides Sub OnLoadCalcParameters()
        Me.m_EmployeeConsumeMentionTbl = New CEmployeeConsumeMentionTbl(Me.App)
        m_ProductCategMemtionList = New CProductCategMemtionList
        Me.m_ProductParamTbl = New CProductParamTbl(Me.App, Me.App.OpShopID)
        If Me.ShopParameterRecord.AllowProductDiscount > 0 Then
            Me.m_ProductParamTbl = New CProductParamTbl(Me.App, Me.ShopParameterRecord.ShopID) '总店产品参数
            Me.m_ProductParamTbl.LoadFromTable()
        End If
        ' Employee mention rules for the current shop are loaded and grouped by category only when
        ' mention is allowed.
        If Me.AllowEmployeeMention Then
            Me.m_EmployeeConsumeMentionTbl.LoadShopMemtions(Me.ShopRecord.ShopID)
            Me.m_ProductCategMemtionList.AddFrom(Me.m_EmployeeConsumeMentionTbl)
        End If
    End Sub

    Public ReadOnly Property AllowProductDiscount As Boolean
        Get
            ' Any non-zero setting counts as allowed.
            Return (Me.ShopParameterRecord.AllowProductDiscount <> 0)
        End Get
    End Property
    Public ReadOnly Property EmployeeConsumeMentionTbl As CEmployeeConsumeMentionTbl
        Get
            Return Me.m_EmployeeConsumeMentionTbl
        End Get
    End Property
    Public ReadOnly Property ProductCategMemtionList As CProductCategMemtionList
        Get
            Return Me.m_ProductCategMemtionList
        End Get
    End Property
    Public ReadOnly Property ProductParamTbl As CProductParamTbl
        Get
            Return Me.m_ProductParamTbl
        End Get
    End Property

    ''' <summary>
    ''' Order matters here. CalcTotal sets the base amount, OnCalculateFts discounts it and scales
    ''' the score, and introducer mention then reads the final TotalAmountDiscount and
    ''' StoredScoreQty.
    ''' </summary>
    Public Overrides Sub CalculateFts()
        Me.SalesOrderHeaderRecord.CalcTotal()     '实收金额，默认等于原价
        Me.OnCalculateFts()
        If Me.AllowIntroducerFunc Then Me.CalcIntroducerMention()   '默认计算推荐人推荐奖励，（生日消费、开卡消费等不计算）
    End Sub

    Public Overrides Function GenMemberIncreaseData() As CIncreaseData
        Return Me.SalesOrderHeaderRecord.GenIncreaseData
    End Function

    Protected Overrides Sub OnCalculateFts()
        Dim fTotalAmount As Double

        Dim row As CShopParamOrderRuleRecord
        With Me.OrderHeaderCalcFactors.WholeOrderFt
            .AllowDiscount = 0
            .AllowScore = 0
            .DiscountFactor = 0.0F
            .ScoreFactor = 0.0F
            ' When whole-order rules are on, the rule row matching the current TotalAmountDiscount
            ' (as set by CalcTotal) supplies the discount and extra-score percents. With no
            ' matching row, both stay 0 and nothing is allowed.
            If Me.ShopParameterRecord.AllowWholeOrderRule > 0 Then
                Dim tbl As CShopParamOrderRuleTbl
                tbl = Me.ShopParameterRecord.WholeOrderRuleTbl
                fTotalAmount = Me.SalesOrderHeaderRecord.TotalAmountDiscount
                row = tbl.FindByAmount(fTotalAmount)
                If Not row Is Nothing Then
                    .AllowDiscount = 1
                    .AllowScore = 1
                    .DiscountFactor = row.DiscountSpecialFavour
                    .ScoreFactor = row.ScoreSpecialFavour  '计算特别赠送的积分比例
                    .SysScoreFactor = 0F
                End If
            End If

            ' IsFIT members get no extra score percent, though the discount still applies.
            If Me.MemberRecord.IsFIT() Then .ScoreFactor = 0.0F

            ' A manually pointed factor is used only when both it and the discounting user ID are
            ' positive. Otherwise the factor comes from the rule, so a 10 percent rule gives 1 -
            ' 0.1 = 0.9 when PercentToVal maps 10 to 0.1.
            If (Me.SalesOrderHeaderRecord.DiscountFactorPointed > 0 And Me.SalesOrderHeaderRecord.DiscountUserID > 0) Then
                Me.SalesOrderHeaderRecord.OrderDiscountFactor = Me.SalesOrderHeaderRecord.DiscountFactorPointed
            Else
                Me.SalesOrderHeaderRecord.OrderDiscountFactor = 1 - PercentToVal(.DiscountFactor)
            End If
            ' The score factor is a multiplier, so a 20 percent extra score mapped to 0.2 gives
            ' 1.2.
            Me.SalesOrderHeaderRecord.OrderScoreFactor = 1 + PercentToVal(.ScoreFactor)
            Me.SalesOrderHeaderRecord.OrderSysScoreFactor = .SysScoreFactor
        End With

        With Me.SalesOrderHeaderRecord
            ' The score decimal places come from the core consume parameters and are used by both
            ' score roundings below.
            Dim CONSUMESCORE_DECIMAL_PLACES As Byte = Me.CoreParameter.ConsumeParams.消费积分小数位设置

            .TotalAmountPayable = System.Math.Round(.TotalAmountPayable, 2)

            .TotalAmountDiscount = .TotalAmountPayable
            If (.DiscountFactorPointed > 0 And .DiscountUserID > 0) Then .OrderDiscountFactor = .DiscountFactorPointed
            ' Example: a payable amount of 200 and a factor of 0.9 give a discounted amount of 180
            ' and a whole-order discount of 20. A RemoveZeroAmount of 0.5 then lowers the
            ' discounted amount to 179.5, while WholeOrdDiscountAmount stays at 20.
            .TotalAmountDiscount = .TotalAmountPayable * .OrderDiscountFactor  '计算整单折扣
            .WholeOrdDiscountAmount = .TotalAmountPayable * (1 - .OrderDiscountFactor)
            If .RemoveZeroAmount > 0 Then .TotalAmountDiscount = .TotalAmountDiscount - .RemoveZeroAmount
            .TotalAmountDiscount = System.Math.Round(.TotalAmountDiscount, 2)
            .WholeOrdDiscountAmount = System.Math.Round(.WholeOrdDiscountAmount, 2)
            ' Scores already on the header are scaled by the order factors, so a score of 50 with
            ' a factor of 1.2 becomes 60, rounded to the configured places.
            .StoredScoreQty = System.Math.Round(.StoredScoreQty * .OrderScoreFactor, CONSUMESCORE_DECIMAL_PLACES)
            .StoredSysScoreQty = System.Math.Round(.StoredSysScoreQty * .OrderSysScoreFactor, CONSUMESCORE_DECIMAL_PLACES)
        End With
    End Sub

    ''' <summary>
    ''' Builds display text from the factors set by the last OnCalculateFts; a part whose flag is 0
    ''' is left blank.
    ''' </summary>
    Public Function GetWholeOrderRuleDesc() As String
        Dim result As String
        With Me.OrderHeaderCalcFactors.WholeOrderFt
            result = "整单规则：" & IIf(.AllowDiscount > 0, "整单优惠" & .DiscountFactor & "%", "") & " " &
                            IIf(.AllowScore > 0, "额外赠送" & .ScoreFactor & "%积分", "")
        End With
        Return result
    End Function

    Protected Overrides Sub OnCalcEmpolyeeMention()
        If Not Me.AllowEmployeeMention Then Exit Sub

        ' Worker history rows are cleared before recomputing, so repeated calls start from an
        ' empty table.
        Me.WorkerStoredValHistoryTbl.Rows.Clear()

        For i As Integer = 0 To Me.m_OrderDetailFormulaList.Count - 1
            Dim oOrderDetailFormula As COrderDetailFormulaBase = Me.m_OrderDetailFormulaList.Values.Item(i)
            ' Each detail formula, in list order, calculates its own employee mention.
            oOrderDetailFormula.CalcEmpolyeeMention()
        Next
    End Sub

    Protected Overrides Sub OnCalcIntroducerMention()
        ' Runs only for a real member with MemberID above 0, with introducer support on and at
        ' least one loaded introducer.
        If Not (Me.AllowIntroducerFunc And Me.MemberRecord.MemberID > 0) Then Exit Sub    '非会员不计算奖励
        Me.SafeLoadIntroducers()
        If Me.m_IntroducerTbl.Rows.Count <= 0 Then Exit Sub

        Dim oMemberStoredValHistoryTbl As CMemberStoredValHistoryTbl = Nothing
        Dim oNewMemberStoredValHistoryRecord As CMemberStoredValHistoryTbl.CMemberStoredValHistoryRecord = Nothing

        ' Rules are keyed by level, and introducer row i is matched to rule level i. The first
        ' introducer therefore uses level 0, and a level with no rule produces no record.
        Dim oIntroducerRuleTblRows As SortedList(Of Integer,
                        CIntroducerRuleTbl.CIntroducerRuleRecord) = Me.App.ObjectManager.IntroducerRuleTbl.GetSortedList

        Dim oIntroducerMemberRecord As CMemberTbl.CMemberRecord = Nothing
        Dim oIntroducerRuleRecord As CIntroducerRuleTbl.CIntroducerRuleRecord = Nothing

        Dim fScoreQty As Single = SalesOrderHeaderRecord.StoredScoreQty
        Dim fAmount As Single = SalesOrderHeaderRecord.TotalAmountDiscount
        Dim lLen As Integer
        Dim lLevel As Integer

        lLen = 1
        For i As Integer = 0 To Me.m_IntroducerTbl.Rows.UBound
            oIntroducerMemberRecord = Me.m_IntroducerTbl.Rows(i)

            lLevel = i
            If oIntroducerRuleTblRows.ContainsKey(lLevel) Then
                oIntroducerRuleRecord = oIntroducerRuleTblRows(lLevel)
                oMemberStoredValHistoryTbl = New CMemberStoredValHistoryTbl(Me.App, oIntroducerMemberRecord, SalesOrderHeaderRecord)
                oNewMemberStoredValHistoryRecord = oMemberStoredValHistoryTbl.NewRecord
                ' StoredID is lLen + i + 1, so introducer records get 2, 3 and so on, leaving 1
                ' for the buyer's own history record set in OnCalcMemberData.
                oNewMemberStoredValHistoryRecord.StoredID = lLen + (i + 1)
                oNewMemberStoredValHistoryRecord.ReasonID = lbeStoredValReasonID.推荐人赠送
                oNewMemberStoredValHistoryRecord.StoredScoreQty = 0.0F
                oNewMemberStoredValHistoryRecord.StoredValueAmount = 0.0F
                ' A reward is given only when the discounted amount exceeds the rule's minimum. By
                ' percent, it is a share of the order's score, so 10 percent of a 60 score gives
                ' 6; otherwise it is the fixed MemtionValue. Stored value stays 0 in every case.
                If fAmount > oIntroducerRuleRecord.MinSalesAmountLtd Then
                    If oIntroducerRuleRecord.MemtionType = lbeMentionValueType.ByPercent Then
                        oNewMemberStoredValHistoryRecord.StoredScoreQty = fScoreQty * PercentToVal(oIntroducerRuleRecord.MemtionValue)
                    Else
                        oNewMemberStoredValHistoryRecord.StoredScoreQty = oIntroducerRuleRecord.MemtionValue
                    End If
                End If
                oNewMemberStoredValHistoryRecord.Note = i + 1 & "级推荐，赠送"

                ' The reward is only placed on the introducer's member record here, as its history
                ' record and increase data.
                oIntroducerMemberRecord.MemberStoredValHistoryRecord = oNewMemberStoredValHistoryRecord
                oIntroducerMemberRecord.MemberDataRecord.IncreaseData.StoredScoreQty = oNewMemberStoredValHistoryRecord.StoredScoreQty
                oIntroducerMemberRecord.MemberDataRecord.IncreaseData.StoredValueAmount = oNewMemberStoredValHistoryRecord.StoredValueAmount
                oIntroducerMemberRecord.MemberDataRecord.IncreaseData.AccTotalScoreQty = oNewMemberStoredValHistoryRecord.StoredScoreQty
                oIntroducerMemberRecord.MemberDataRecord.IncreaseData.AccTotalAmount = oNewMemberStoredValHistoryRecord.StoredValueAmount
            End If
        Next

    End Sub

    ''' <summary>
    ''' Unlike the stored-value variants, a sale counts as one consumption of TotalAmountDiscount,
    ''' in both the increase data and the history record.
    ''' </summary>
    Protected Overrides Sub OnCalcMemberData(ByVal fLastStoredValueAmount As Single)
        With Me.MemberRecord.MemberDataRecord.IncreaseData
            .Clear()
            .StoredValueAmount = fLastStoredValueAmount
            .GiveValueAmount = 0.0F
            .StoredScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
            .StoredSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty

            .AccTotalScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
            .AccTotalSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty
            .ConsumedCount = 1
            .ConsumedAmount = Me.SalesOrderHeaderRecord.TotalAmountDiscount
            .LastConsumedDate = Me.SalesOrderHeaderRecord.OrderDate
        End With

        With MemberStoredValHistoryRecord
            If Not .StoredID > 0 Then .StoredID = 1

            .ReasonID = Me.SalesOrderHeaderRecord.OrderType
            .StoredValueAmount = fLastStoredValueAmount

            .StoredScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
            .StoredSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty

            .AccTotalScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
            .AccTotalSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty
            .ConsumedCount = 1
            .ConsumedAmount = Me.SalesOrderHeaderRecord.TotalAmountDiscount
        End With

        With Me.SalesOrderHeaderRecord
            ' The header's stored value mirrors the history record, which is the
            ' fLastStoredValueAmount passed in.
            .StoredValueAmount = MemberStoredValHistoryRecord.StoredValueAmount
        End With
    End Sub

    Public Overrides Sub CheckOutOrder(ByVal fDeductStoredValue As Double)
        ' An order still in OrderStarted is shipped and closed first. The status is then set to
        ' Completed whatever it was before.
        If Me.SalesOrderHeaderRecord.OrderStatus = lbeSalesOrderStatus.OrderStarted Then
            Me.Shipping()
            Me.CloseOrder()
        End If
        Me.SalesOrderHeaderRecord.OrderStatus = lbeSalesOrderStatus.Completed


        ' fDeductStoredValue becomes the stored-value change in member data before the batch is
        ' submitted.
        Me.OnCalcMemberData(fDeductStoredValue)
        Me.BatchSubmit.SubmitExtend(False)

        '更新数据
        For i As Integer = 0 To Me.UpdateCoreDataFuncList.UBound
            Me.UpdateCoreDataFuncList(i).Invoke()
        Next
    End Sub

    Public Overrides Sub CloseOrder()
        Me.SalesOrderHeaderRecord.OrderStatus = lbeSalesOrderStatus.Completed
    End Sub

    ''' <summary>
    ''' Resets every line's rejected quantity to 0 and sets the status to Shipping; CheckOutOrder
    ''' then moves it on through CloseOrder.
    ''' </summary>
    Public Overrides Sub Shipping()     '将整个订单发货
        With Me.SalesOrderHeaderRecord.OrderDetailTbl
            For i As Integer = 0 To .Rows.UBound
                With CType(.Rows(i), CSalesOrderDetailTbl.CSalesOrderDetailRecord)
                    .QtyRejected = 0.0F           '实际退货数量
                End With
            Next
        End With

        Me.SalesOrderHeaderRecord.OrderStatus = lbeSalesOrderStatus.Shipping     '发货
    End Sub

    Protected Overrides Sub OnAddSpRecordsToBatchSubmit()
        Dim oProductInventoryTbl As New CProductInventoryTbl(Me.App, False)

        Dim oDetailTbl As CSalesOrderDetailTbl = Me.SalesOrderHeaderRecord.OrderDetailTbl
        ' The detail lines must belong to this order's header before inventory records are made
        ' from them.
        If Not oDetailTbl.ParentRecord Is Me.SalesOrderHeaderRecord Then Throw New Exception("oDetailTbl.ParentRecord isnot Me.SalesOrderHeaderRecord.")
        Dim lOpShopID As Integer = Me.App.CurrentUser.OpShopID
        If Not oDetailTbl Is Nothing Then
            Dim oDetailRecord As CSalesOrderDetailTbl.CSalesOrderDetailRecord
            For i As Integer = 0 To oDetailTbl.Rows.UBound
                oDetailRecord = oDetailTbl.Rows(i)
                Dim oProductInventoryRecord As CProductInventoryTbl.CProductInventoryRecord
                ' One Sales inventory change is made per detail line for the current user's
                ' operating shop. The ordered quantity is stored as a negative amount whatever its
                ' sign, so ordering 3 records -3.
                oProductInventoryRecord = oProductInventoryTbl.NewRecord(lbeRecordState.lbrsNewRecord_SysCreated)
                oProductInventoryRecord.ProductID = oDetailRecord.ProductID
                oProductInventoryRecord.ProductInvChangeType = lbeProductInvChangeType.Sales
                oProductInventoryRecord.ShopID = lOpShopID
                oProductInventoryRecord.IncreaseData.StoredValueAmount = -System.Math.Abs(oDetailRecord.QtyOrdered)
                ' The inventory record is kept in the line's Tag, and its UpdateCoreData is queued
                ' so that CheckOutOrder applies the stock change after the batch submit.
                oDetailRecord.Tag = oProductInventoryRecord

                Dim oFunc As NoParamDeleDelegate
                oFunc = AddressOf oProductInventoryRecord.UpdateCoreData
                Me.UpdateCoreDataFuncList.AddObject(oFunc, -1)

            Next
        End If


        Me.MemberRecord.SetUsingIfNeed()
    End Sub

    Protected Overrides Sub OnBeforeAddRecordsToBatchSubmit()
        ' Employee mention is computed here only when allowed, as the step before batch records
        ' are added.
        If Me.AllowEmployeeMention Then Me.CalcEmpolyeeMention()
    End Sub

End Class

End Namespace
