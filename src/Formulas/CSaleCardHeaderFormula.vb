' Builds a card-sale order. The grade's card sale price is the order total, and the member
' receives the grade's initial scores and initial stored value. An optional commission is computed
' for the member's sales person. The constructor creates the order and copies the sales-person ID
' and sex onto the header. When commission is allowed, OnLoadCalcParameters loads the shop's
' commission table and that worker. CalculateFts sets the header amounts before the commission,
' which reads TotalAmountDiscount. CheckOutOrder completes the order, sets member data, submits
' the batch and then runs each function in UpdateCoreDataFuncList.
Namespace Formulas
Public Class CSaleCardHeaderFormula
       Inherits COrderHeaderFormulaBase


#Region "属性"

    ''' <summary>
    ''' Rule found by member grade and worker position in the last commission calculation; it is
    ''' Nothing when no rule matched.
    ''' </summary>
    Protected m_EmployeeStoreValMentionFactor As VIPCardLibrary.HumanResources.CEmployeeSaleCardMentionTbl.CEmployeeSaleCardMentionRecord
    Protected m_EmployeeStoreValMentionTbl As VIPCardLibrary.HumanResources.CEmployeeSaleCardMentionTbl
    ''' <summary>
    ''' Stays Nothing when commission is off or no worker is found, and in that case
    ''' OnCalcEmpolyeeMention leaves the commission untouched.
    ''' </summary>
    Protected m_SalesWorker As VIPCardLibrary.HumanResources.CWorkerTbl.CWorkerRecord = Nothing

#End Region


#Region "Properties"
    Public ReadOnly Property SalesWorker() As VIPCardLibrary.HumanResources.CWorkerTbl.CWorkerRecord
        Get
            Return m_SalesWorker
        End Get
    End Property

    Public ReadOnly Property EmployeeStoreValMentionTbl() As VIPCardLibrary.HumanResources.CEmployeeSaleCardMentionTbl
        Get
            Return m_EmployeeStoreValMentionTbl
        End Get
    End Property

    Public ReadOnly Property EmployeeStoreValMentionFactor() As VIPCardLibrary.HumanResources.CEmployeeSaleCardMentionTbl.CEmployeeSaleCardMentionRecord
        Get
            Return m_EmployeeStoreValMentionFactor
        End Get
    End Property
#End Region


    Public Sub New(ByVal oApp As TVIPCardApplicationLib, _
                       ByVal oMemberRecord As VIPCardLibrary.Sales.CMemberTbl.CMemberRecord, _
                       ByVal oSalesOrderHeaderRecord As VIPCardLibrary.Sales.Order.CSalesOrderHeaderTbl.CSalesOrderHeaderRecord)
        MyBase.New(oApp, oMemberRecord, oSalesOrderHeaderRecord)


        Me.CreateOrder(oMemberRecord, oSalesOrderHeaderRecord)

        ' The header's sales worker is the member's sales person, and OnLoadCalcParameters looks
        ' up that worker by this ID.
        oSalesOrderHeaderRecord.SalesWorkerID = oMemberRecord.SalesPersonWorkerID
        oSalesOrderHeaderRecord.MemberSex = oMemberRecord.Sex


    End Sub

    ''' <summary>
    ''' 装出在制造账单过程中要使用的计算参数。
    ''' </summary>
    Protected Overrides Sub OnLoadCalcParameters()
        '' 员工储值提成。

        Me.m_EmployeeStoreValMentionTbl = New VIPCardLibrary.HumanResources.CEmployeeSaleCardMentionTbl(Me.App)
        ' The table is created every time but loaded only when commission is allowed, so
        ' EmployeeStoreValMentionTbl is never Nothing once this method has run.
        If Me.AllowEmployeeMention = True Then
            Call Me.m_EmployeeStoreValMentionTbl.LoadShopMemtions(Me.ShopRecord.ShopID)


            '' 员工储值提成。
            Me.m_SalesWorker = Me.GetSalesWorker(Me.SalesOrderHeaderRecord.SalesWorkerID)
        End If

    End Sub

    Protected Overrides Sub OnCalcIntroducerMention()
        
        If Me.AllowIntroducerFunc = True Then
        End If


    End Sub


    Public Overrides Sub CheckOutOrder(ByVal fDeductStoredValue As Double)

        ' Shipping and CloseOrder run only for a started order, and the status is set to Completed
        ' afterwards in every case.
        If Me.SalesOrderHeaderRecord.OrderStatus = Enums.lbeSalesOrderStatus.OrderStarted Then
            Me.Shipping()
            Me.CloseOrder()
        End If
        Me.SalesOrderHeaderRecord.OrderStatus = Enums.lbeSalesOrderStatus.Completed

        ' Member data is set before the batch submit, so the submitted records carry the new
        ' values. The argument becomes the stored value added on top of the grade's initial
        ' amount.
        Call Me.OnCalcMemberData(fDeductStoredValue)
        Me.BatchSubmit.SubmitExtend(False)
        Dim i As Integer
        ' UBound is the last index, so with three functions the calls go to indices 0, 1 and 2,
        ' all after the submit.
        For i = 0 To Me.UpdateCoreDataFuncList.UBound()
            Call Me.UpdateCoreDataFuncList(i)()
        Next


    End Sub


    Public Overrides Sub CloseOrder()
        '' 变更关闭单据状态值为“已完成”。
        Me.SalesOrderHeaderRecord.OrderStatus = Enums.lbeSalesOrderStatus.Completed
    End Sub
    ''' <summary>
    ''' Does nothing, so the call to it in CheckOutOrder has no effect for this order type.
    ''' </summary>
    Public Overrides Sub Shipping()

    End Sub
    Public Overrides Sub AddRecordsToBatchSubmit()
        MyBase.AddRecordsToBatchSubmit()

    End Sub


    Protected Overrides Sub OnAddSpRecordsToBatchSubmit()

        ' No order-specific records are added to the batch here; only SetUsingIfNeed runs on the
        ' member.
        Me.MemberRecord.SetUsingIfNeed()


    End Sub


    ''' <summary>
    ''' 计算账单相关的金额栏位。
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Protected Overrides Sub OnCalculateFts()

        '' 账单中相关金额项目。
        With Me.SalesOrderHeaderRecord
            ' The total and the discounted total are both the card price, so a price of 100 gives
            ' 100 and 100. The order records no stored value at this step.
            .TotalAmount = Me.MemberGradeRecord.CardSalePrice
            .TotalAmountDiscount = Me.MemberGradeRecord.CardSalePrice
            .StoredValueAmount = 0


            .StoredScoreQty = Me.MemberGradeRecord.InitStoredScoreQty
            .StoredSysScoreQty = Me.MemberGradeRecord.InitStoredSysScoreQty


            ' Reset here, so an earlier commission does not remain when no worker or rule is found
            ' later.
            .MentionMoney = 0

        End With

    End Sub


    ''' <summary>
    ''' 根据账单已经确定的金额值设置会员对象的相关属性值，
    ''' 同时要在会员储值历史记录对象（会员、员工）中设置相同的值，只留下一个ID值未设置。
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Protected Overrides Sub OnCalcMemberData(ByVal fLastStoredValueAmount As Single)

        With Me.MemberRecord.MemberDataRecord.IncreaseData
            .GiveValueAmount = 0
            ' The grade's initial stored value plus the argument, so an initial 50 and an argument
            ' of 20 give 70.
            .StoredValueAmount = Me.MemberGradeRecord.InitStoredValueAmount + fLastStoredValueAmount


            .StoredScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
            .StoredSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty
            .AccTotalScoreQty = .StoredScoreQty



            .ConsumedCount = 0
            ' The card price counts as the consumed amount, while the consumed count stays 0.
            .ConsumedAmount = Me.SalesOrderHeaderRecord.TotalAmountDiscount

        End With


        With Me.MemberStoredValHistoryRecord
            If Me.MemberStoredValHistoryRecord.StoredID <= 0 Then
                Me.MemberStoredValHistoryRecord.StoredID = 1
            End If
            .ReasonID = CType(Me.SalesOrderHeaderRecord.OrderType, Enums.lbeStoredValReasonID)


            .StoredValueAmount = Me.MemberGradeRecord.InitStoredValueAmount + fLastStoredValueAmount

            .StoredScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
            .StoredSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty
            .AccTotalScoreQty = .StoredScoreQty


            .ConsumedCount = 0
            .ConsumedAmount = Me.SalesOrderHeaderRecord.TotalAmountDiscount

        End With


        With Me.SalesOrderHeaderRecord
            ' Copied from the history record, so the member, the history record and the header all
            ' hold the same sum.
            .StoredValueAmount = Me.MemberStoredValHistoryRecord.StoredValueAmount
        End With


    End Sub

    ''' <summary>
    ''' The commission base is TotalAmountDiscount. A percent rule of 10 on a price of 200 gives 20,
    ''' and any other rule type gives the rule value as a fixed sum.
    ''' </summary>
    Protected Overrides Sub OnCalcEmpolyeeMention()
        If Me.AllowEmployeeMention = True AndAlso (Not Me.SalesWorker Is Nothing) Then

            Dim fConsumeAmount As Single = Me.SalesOrderHeaderRecord.TotalAmountDiscount

            ' The rule is matched by the member's grade and the worker's position, not by amount.
            Dim oFactor = Me.EmployeeStoreValMentionTbl.Find(Me.MemberRecord.MemberGradeID, Me.SalesWorker.PosiID)

            Me.m_EmployeeStoreValMentionFactor = oFactor
            With Me.SalesWorker
                .IncreaseData.Clear()
                If Not oFactor Is Nothing Then
                    With Me.SalesOrderHeaderRecord
                        If oFactor.MentionType = VIPCardLibrary.HumanResources.lbeMentionValueType.ByPercent Then
                            .MentionMoney = fConsumeAmount * (oFactor.MentionValue / 100)
                        Else
                            .MentionMoney = oFactor.MentionValue
                        End If

                    End With

                End If

                ' Worker history rows are cleared first, so a repeated calculation keeps no rows
                ' from earlier runs.
                Me.WorkerStoredValHistoryTbl.Rows.Clear()
                Dim workerHistoryRecord = Me.CrtWorkerStoredValHistoryRecord(Me.m_SalesWorker.WorkerID)
                With workerHistoryRecord
                    .ProductID = -1
                    .MentionMoney = Me.SalesOrderHeaderRecord.MentionMoney
                    .LineAmountDiscount = fConsumeAmount

                    If Not oFactor Is Nothing Then
                        .CashMentionType = oFactor.MentionType
                        .CashMentionValue = oFactor.MentionValue
                    Else
                        ' With no rule, the record shows a zero-percent rule, which matches the
                        ' zero commission.
                        .CashMentionType = VIPCardLibrary.HumanResources.lbeMentionValueType.ByPercent
                        .CashMentionValue = 0
                    End If
                    .SalesWorkerPointed = Enums.lbeYesNo.否
                    ' The worker is marked as not pointed, so the whole commission goes to the
                    ' non-pointed part.
                    .NonPointedMentionMoney = .MentionMoney
                    .PointedMentionMoney = 0
                End With
            End With
        End If

    End Sub


    Protected Overrides Sub OnBeforeAddRecordsToBatchSubmit()
        If Me.AllowEmployeeMention = True Then
            ' The commission is recalculated just before records go into the batch, so it uses the
            ' final header amounts.
            Me.CalcEmpolyeeMention()
        End If


    End Sub


    ''' <summary>
    ''' The header amounts must be set first, because the introducer and employee calculations that
    ''' follow read them.
    ''' </summary>
    Public Overrides Sub CalculateFts()

        '' 账单中相关金额项目。
        Me.OnCalculateFts()


        If Me.AllowIntroducerFunc = True Then
            Me.CalcIntroducerMention()
        End If

        '员工储值提成。
        If Me.AllowEmployeeMention = True Then
            Me.CalcEmpolyeeMention()
        End If

    End Sub


End Class
End Namespace
