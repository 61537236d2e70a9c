' Builds a member top-up order and its salesperson commission on top of COrderHeaderFormulaBase.
' The constructor creates the order and loads the member's grade. When employee mentions are
' allowed, it also loads the shop's commission tiers and the salesperson. Before the batch is
' built, CalcEmpolyeeMention resolves the salesperson again, and OnCalcEmpolyeeMention picks a
' tier from the header's TotalAmountDiscount to write MentionMoney and one worker history row.
' CheckOutOrder then marks the order completed, fills the member's increase data and stored-value
' history through OnCalcMemberData, submits the batch and runs the queued core-data updates in
' list order.
Imports VIPCardLibrary.HumanResources
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sales


Namespace Formulas
    Public Class CStoreValueHeaderFormula
        Inherits COrderHeaderFormulaBase

        ''' <summary>
        ''' Grade table whose CurRecord the constructor sets to the member's own grade record;
        ''' exposed through MemberGradeTbl.
        ''' </summary>
        Dim m_MemberGradeTbl As VIPCardLibrary.Sales.CMemberGradeTbl = Nothing

        ''' <summary>
        ''' Tier chosen by the last commission calculation; Nothing when there is no salesperson, no
        ''' commission right or no matching tier.
        ''' </summary>
        Protected m_EmployeeStoreValMentionFactor As CEmployeeStoreValMentionTbl.CEmployeeStoreValMentionRecord
        Protected m_EmployeeStoreValMentionTbl As CEmployeeStoreValMentionTbl
        ''' <summary>
        ''' Salesperson for the header's SalesWorkerID, refreshed by pGetSalesWorker; Nothing until
        ''' resolved or when no worker is found.
        ''' </summary>
        Protected m_SalesWorker As CWorkerTbl.CWorkerRecord = Nothing
        Protected m_StoringValue As Single = 0
        ''' <summary>
        ''' Returns m_StoringValue, which starts at 0 here; Overridable so a derived formula can
        ''' report another amount.
        ''' </summary>
        Public Overridable ReadOnly Property StoringValue() As Single
            Get
                Return m_StoringValue
            End Get
        End Property
        Public ReadOnly Property SalesWorker() As CWorkerTbl.CWorkerRecord
            Get
                Return m_SalesWorker
            End Get
        End Property

        Public Sub New(ByVal oApp As TVIPCardApplicationLib, ByVal oMemberRecord As CMemberTbl.CMemberRecord, ByVal oSalesOrderHeaderRecord As VIPCardLibrary.Sales.Order.CSalesOrderHeaderTbl.CSalesOrderHeaderRecord)
            MyBase.New(oApp, oMemberRecord, oSalesOrderHeaderRecord)


            CreateOrder(oMemberRecord, oSalesOrderHeaderRecord)

            m_MemberGradeTbl = New VIPCardLibrary.Sales.CMemberGradeTbl(Me.App)
            m_MemberGradeTbl.CurRecord = Me.m_MemberRecord.GetGradeRecord


            m_EmployeeStoreValMentionTbl = New CEmployeeStoreValMentionTbl(Me.App)
            ' Copies the member's sex onto the order header so the order carries it.
            oSalesOrderHeaderRecord.MemberSex = oMemberRecord.Sex

            '销售员服务
            If AllowEmployeeMention Then
                ' Tiers are loaded for the current shop's ShopID; OnCalcEmpolyeeMention later
                ' searches them with Find.
                m_EmployeeStoreValMentionTbl.LoadShopMemtions(Me.ShopRecord.ShopID)

                ' Resolves the salesperson at construction so SalesWorker can be read before any
                ' commission is calculated.
                Call Me.pGetSalesWorker()

            End If

        End Sub

        Protected Overrides Sub OnLoadCalcParameters()

        End Sub

        Public ReadOnly Property MemberGradeTbl() As VIPCardLibrary.Sales.CMemberGradeTbl
            Get
                Return Me.m_MemberGradeTbl
            End Get
        End Property

        Public ReadOnly Property EmployeeStoreValMentionTbl() As CEmployeeStoreValMentionTbl
            Get
                Return m_EmployeeStoreValMentionTbl
            End Get
        End Property


        Public ReadOnly Property EmployeeStoreValMentionFactor() As CEmployeeStoreValMentionTbl.CEmployeeStoreValMentionRecord
            Get
                Return m_EmployeeStoreValMentionFactor
            End Get
        End Property




        ''' <summary>
        ''' Looks up the header's SalesWorkerID in the SalesWorkers cache; on a miss the cache is
        ''' cleared and GetSalesWorker fetches the record, whose result, possibly Nothing, becomes
        ''' m_SalesWorker.
        ''' </summary>
        Private Sub pGetSalesWorker()
            Dim PK As Integer = Me.SalesOrderHeaderRecord.SalesWorkerID
            If Me.SalesWorkers.ContainsKey(PK) Then
                m_SalesWorker = Me.SalesWorkers.Item(PK)
            Else
                Me.SalesWorkers.Clear()
                m_SalesWorker = Me.GetSalesWorker(PK)
            End If
        End Sub


        ''' <summary>
        ''' Re-reads the salesperson from the header on every call, so a SalesWorkerID changed after
        ''' construction is the one used.
        ''' </summary>
        Public Overrides Sub CalcEmpolyeeMention()
            If Me.AllowEmployeeMention Then

                ' Read before pGetSalesWorker; an ID of 0 or below means no salesperson was
                ' chosen.
                Dim SalesWorkerPK As Integer = Me.SalesOrderHeaderRecord.SalesWorkerID

                Call pGetSalesWorker()

                ' No commission without a salesperson ID above zero, a found worker record and
                ' AllowStoreMention above zero; in those cases the factor, the header's commission
                ' and the worker history are cleared.
                If SalesWorkerPK > 0 AndAlso Me.m_SalesWorker Is Nothing = False Then

                    If Me.SalesWorker.AllowStoreMention > 0 Then
                        Me.OnCalcEmpolyeeMention()
                    Else
                        '不提成
                        Me.pClearMention()
                    End If

                Else
                    '没有设置销售员
                    Me.pClearMention()
                End If

            End If

        End Sub

        ''' <summary>
        ''' Clears the factor, the header's commission and the worker history.
        ''' </summary>
        Private Sub pClearMention()
            m_EmployeeStoreValMentionFactor = Nothing
            Me.SalesOrderHeaderRecord.MentionMoney = 0
            Me.WorkerStoredValHistoryTbl.Rows.Clear()
        End Sub

        ''' <summary>
        ''' Commission is driven by the header's TotalAmountDiscount: Find picks a tier, and that
        ''' tier is either a percentage of the amount or a fixed sum.
        ''' </summary>
        Protected Overrides Sub OnCalcEmpolyeeMention()

            If Me.AllowEmployeeMention AndAlso Not Me.m_SalesWorker Is Nothing Then
                Dim LineAmountDiscount As Single = Me.SalesOrderHeaderRecord.TotalAmountDiscount
                Dim MentionFactor As CEmployeeStoreValMentionTbl.CEmployeeStoreValMentionRecord = Me.EmployeeStoreValMentionTbl.Find(LineAmountDiscount)

                ' With no matching tier, the factor, the header's MentionMoney and the worker
                ' history are cleared.
                If MentionFactor Is Nothing Then
                    Me.pClearMention()
                    Exit Sub
                End If

                ' Kept so EmployeeStoreValMentionFactor shows which tier produced MentionMoney.
                m_EmployeeStoreValMentionFactor = MentionFactor
                With Me.SalesOrderHeaderRecord
                    .MentionMoney = 0
                    If Not MentionFactor Is Nothing Then
                        ' Example: TotalAmountDiscount 500 with a ByPercent tier of 5 gives 500 ×
                        ' 5 / 100 = 25; any other type pays MentionValue as it stands, e.g. 20
                        ' whatever the amount.
                        If MentionFactor.MentionType = lbeMentionValueType.ByPercent Then
                            .MentionMoney = LineAmountDiscount * (MentionFactor.MentionValue / 100.0#)
                        Else
                            .MentionMoney = MentionFactor.MentionValue
                        End If
                    End If

                End With

                ' Earlier rows are dropped so the table holds just the row created below for this
                ' calculation.
                Me.WorkerStoredValHistoryTbl.Rows.Clear()
                With Me.CrtWorkerStoredValHistoryRecord(m_SalesWorker.WorkerID)
                    .ProductID = 0
                    .MentionMoney = Me.SalesOrderHeaderRecord.MentionMoney
                    .LineAmountDiscount = LineAmountDiscount

                    If Not MentionFactor Is Nothing Then
                        .CashMentionType = MentionFactor.MentionType
                        .CashMentionValue = MentionFactor.MentionValue
                    Else
                        .CashMentionType = lbeMentionValueType.ByPercent
                        .CashMentionValue = 0
                    End If

                    ' The whole commission is booked as non-pointed: NonPointedMentionMoney takes
                    ' MentionMoney and PointedMentionMoney is 0.
                    .SalesWorkerPointed = lbeYesNo.否
                    .NonPointedMentionMoney = .MentionMoney
                    .PointedMentionMoney = 0
                End With

            End If

        End Sub


        ''' <summary>
        ''' Runs the score step, which is empty here, and then the introducer commission when
        ''' AllowIntroducerFunc is set.
        ''' </summary>
        Public Overrides Sub CalculateFts()
            Me.OnCalculateFts()
            If Me.AllowIntroducerFunc Then
                Me.CalcIntroducerMention()
            End If
        End Sub

        Protected Overrides Sub OnCalculateFts()

        End Sub



        Protected Overrides Sub OnCalcIntroducerMention()

        End Sub

        ''' <summary>
        ''' Adds the order total to the amount passed in and writes that same sum to the member's
        ''' increase data, the member's stored-value history and the header.
        ''' </summary>
        Protected Overrides Sub OnCalcMemberData(ByVal fLastStoredValueAmount As Single)

            ' This local shadows the StoringValue property; it holds the argument, not
            ' m_StoringValue.
            Dim StoringValue As Single = fLastStoredValueAmount  '开单时刷卡时输入的充值金额
            Dim StoredValueAmount As Single = Me.SalesOrderHeaderRecord.TotalAmount

            With Me.MemberRecord.MemberDataRecord.IncreaseData
                .Clear()

                ' Example: TotalAmount 100 with 50 entered when the card was swiped gives a
                ' StoredValueAmount of 150; GiveValueAmount stays 0.
                .StoredValueAmount = StoredValueAmount + StoringValue
                .GiveValueAmount = 0

                .StoredScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
                .StoredSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty
                .AccTotalScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
                .AccTotalSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty

                .LastConsumedDate = Me.SalesOrderHeaderRecord.OrderDate

            End With


            With Me.MemberStoredValHistoryRecord
                ' A StoredID of 0 or below is replaced with 1, so the history row always carries a
                ' positive id.
                If .StoredID <= 0 Then .StoredID = 1

                .ReasonID = Me.SalesOrderHeaderRecord.OrderType

                .StoredValueAmount = StoredValueAmount + StoringValue
                .StoredScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
                .StoredSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty
                .AccTotalScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
                .AccTotalSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty
            End With

            With Me.SalesOrderHeaderRecord
                .StoredValueAmount = StoredValueAmount + StoringValue
            End With


        End Sub

        ''' <summary>
        ''' Steps run in this order: status set to Completed, member data computed, batch submitted,
        ''' then each queued core-data update invoked in list order.
        ''' </summary>
        Public Overrides Sub CheckOutOrder(ByVal fDeductStoredValue As Double)
            Dim I As Integer
            ' An order still at OrderStarted passes through Shipping and CloseOrder; the next line
            ' sets Completed for every other status too.
            If Me.SalesOrderHeaderRecord.OrderStatus = lbeSalesOrderStatus.OrderStarted Then
                Me.Shipping()
                Me.CloseOrder()
            End If

            Me.SalesOrderHeaderRecord.OrderStatus = VIPCardLibrary.Enums.lbeSalesOrderStatus.Completed
            ' fDeductStoredValue reaches OnCalcMemberData as the amount added to TotalAmount.
            Me.OnCalcMemberData(fDeductStoredValue)
            Me.BatchSubmit.SubmitExtend(False)
            ' These delegates run only after SubmitExtend returns, so updates queued during
            ' batching are applied after the submit.
            For I = 0 To Me.UpdateCoreDataFuncList.UBound
                Me.UpdateCoreDataFuncList(I).Invoke()
            Next
        End Sub

        Public Overrides Sub CloseOrder()
            Me.SalesOrderHeaderRecord.OrderStatus = lbeSalesOrderStatus.Completed
        End Sub

        Public Overrides Sub Shipping()
            Me.SalesOrderHeaderRecord.OrderStatus = VIPCardLibrary.Enums.lbeSalesOrderStatus.Shipping
        End Sub

        ''' <summary>
        ''' Marks the member record through SetUsingIfNeed; unlike the transfer formula, this
        ''' override does not call the base.
        ''' </summary>
        Protected Overrides Sub OnAddSpRecordsToBatchSubmit()
            Me.MemberRecord.SetUsingIfNeed()
        End Sub

        Protected Overridable Sub ClearCalcResults()
            With Me.SalesOrderHeaderRecord
                .TotalAmount = 0
                .TotalAmountDiscount = 0
                .StoredValueAmount = 0
                .StoredScoreQty = 0
                .StoredSysScoreQty = 0
                .MentionMoney = 0
            End With

        End Sub

        ''' <summary>
        ''' Commission is recalculated when records are about to be batched, so MentionMoney and the
        ''' worker history use the header's totals at that point.
        ''' </summary>
        Protected Overrides Sub OnBeforeAddRecordsToBatchSubmit()
            '设置销售员提成
            If Me.AllowEmployeeMention Then
                CalcEmpolyeeMention()
            End If

        End Sub

    End Class
End Namespace
