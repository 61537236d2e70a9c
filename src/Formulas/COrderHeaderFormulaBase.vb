Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sales
Imports VIPCardLibrary.Sales.Order
Imports VIPCardLibrary.HumanResources

Namespace Formulas
    ''' <summary>
    ''' Base of the order header formulas. It holds the member, the order header and its line
    ''' formulas (one per ProductID), the shop and its parameters, the member's stored-value history
    ''' record for this order, the staff commission rows and the batch in which everything is saved.
    ''' Call order: New, Add(detail, product) for each line, CalculateFts, AddRecordsToBatchSubmit,
    ''' CheckOutOrder.
    ''' </summary>
    Public MustInherit Class COrderHeaderFormulaBase
        Inherits CSalesFormulaBase

        Protected m_MemberRecord As CMemberTbl.CMemberRecord
        Protected m_SalesOrderHeaderRecord As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord
        Protected m_MemberStoredValHistoryRecord As CMemberStoredValHistoryTbl.CMemberStoredValHistoryRecord
        Protected m_ShopRecord As CShopTbl.CShopRecord
        Protected m_ShopParameterRecord As CShopParameterTbl.CShopParameterRecord
        Protected m_WorkerStoredValHistoryTbl As CWorkerStoredValHistoryTbl
        Protected m_WorkerTbl As CWorkerTbl = Nothing
        ''' <summary>
        ''' The introducers of the member, level 0 first (the member's own introducer, then that
        ''' member's introducer ...). Loaded by SafeLoadIntroducers.
        ''' </summary>
        Protected m_IntroducerTbl As CMemberTbl = Nothing
        Protected m_OrderDetailFormulaList As New SortedList(Of Integer, COrderDetailFormulaBase)
        Protected m_OrderHeaderCalcFactors As New COrderHeaderCalcFactors
        Protected m_SalesWorkers As New Dictionary(Of Integer, CWorkerTbl.CWorkerRecord)
        Protected m_UpdateCoreDataFuncList As New MyListBase(Of NoParamDeleDelegate)
        Protected m_BatchSubmit As TBatchSubmit

        Protected Sub New(ByVal oApp As TVIPCardApplicationLib, ByVal oMemberRecord As CMemberTbl.CMemberRecord, ByVal oSalesOrderHeaderRecord As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord)
            MyBase.New(oApp)
            If oMemberRecord Is Nothing Then Throw New Exception("oMemberRecord is nothing.")
            If oSalesOrderHeaderRecord Is Nothing Then Throw New Exception("oSalesOrderHeaderRecord is nothing.")
            m_MemberRecord = oMemberRecord
            m_SalesOrderHeaderRecord = oSalesOrderHeaderRecord
            m_BatchSubmit = New TBatchSubmit(oApp)
        End Sub

        ''' <summary>
        ''' 建立账单：把会员与订单联系起来，建立本单的会员储值历史记录和员工提成表，读出店面及店面参数，
        ''' 然后装出计算参数。Each constructor level calls it again after its own set-up, so it starts
        ''' afresh every time and the last call wins.
        ''' </summary>
        Protected Sub CreateOrder(ByVal oMemberRecord As CMemberTbl.CMemberRecord, ByVal oSalesOrderHeaderRecord As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord)
            m_MemberRecord = oMemberRecord
            m_SalesOrderHeaderRecord = oSalesOrderHeaderRecord
            m_IntroducerTbl = Nothing
            m_OrderDetailFormulaList.Clear()
            m_SalesWorkers.Clear()
            m_UpdateCoreDataFuncList.Clear()
            m_BatchSubmit.Clear()

            oSalesOrderHeaderRecord.MemberID = oMemberRecord.MemberID

            ' The history record is tied to this order; OnCalcMemberData fills in its amounts.
            Dim oMemberStoredValHistoryTbl As New CMemberStoredValHistoryTbl(App, oMemberRecord, oSalesOrderHeaderRecord)
            m_MemberStoredValHistoryRecord = oMemberStoredValHistoryTbl.NewRecord(lbeRecordState.Added)
            oMemberRecord.MemberStoredValHistoryRecord = m_MemberStoredValHistoryRecord

            m_WorkerStoredValHistoryTbl = New CWorkerStoredValHistoryTbl(App, oSalesOrderHeaderRecord)

            m_ShopRecord = App.CurrentUser.OpShopRecord
            m_ShopParameterRecord = pGetShopParameterRecord(m_ShopRecord.ShopID)

            Me.OnLoadCalcParameters()
        End Sub

        ''' <summary>
        ''' 店内设定参数：先找营业店面的参数，没有设定时用上级店面（总店）的参数。
        ''' </summary>
        Private Function pGetShopParameterRecord(ByVal nShopID As Integer) As CShopParameterTbl.CShopParameterRecord
            Dim oTbl As New CShopParameterTbl(App, False, nShopID)
            Dim oRecord As CShopParameterTbl.CShopParameterRecord = oTbl.NewRecord(lbeRecordState.EmptyRecord)
            oRecord.ShopID = nShopID
            If Not oRecord.GetDetail() Then
                oRecord.ShopID = App.OpParentShopID
                If App.OpParentShopID <= 0 OrElse Not oRecord.GetDetail() Then oRecord.ShopID = nShopID
            End If
            Return oRecord
        End Function

        ''' <summary>
        ''' 装出在制造账单过程中要使用的计算参数（提成表、产品参数、销售员等）。
        ''' </summary>
        Protected MustOverride Sub OnLoadCalcParameters()

#Region "Properties"
        Public ReadOnly Property MemberRecord() As CMemberTbl.CMemberRecord
            Get
                Return m_MemberRecord
            End Get
        End Property

        Public ReadOnly Property MemberTbl() As CMemberTbl
            Get
                Return CType(m_MemberRecord.Table, CMemberTbl)
            End Get
        End Property

        Public ReadOnly Property MemberGradeRecord() As CMemberGradeTbl.CMemberGradeRecord
            Get
                Return m_MemberRecord.GetGradeRecord()
            End Get
        End Property

        Public ReadOnly Property SalesOrderHeaderRecord() As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord
            Get
                Return m_SalesOrderHeaderRecord
            End Get
        End Property

        Public ReadOnly Property MemberStoredValHistoryRecord() As CMemberStoredValHistoryTbl.CMemberStoredValHistoryRecord
            Get
                Return m_MemberStoredValHistoryRecord
            End Get
        End Property

        Public ReadOnly Property ShopRecord() As CShopTbl.CShopRecord
            Get
                Return m_ShopRecord
            End Get
        End Property

        Public ReadOnly Property ShopParameterRecord() As CShopParameterTbl.CShopParameterRecord
            Get
                Return m_ShopParameterRecord
            End Get
        End Property

        Public ReadOnly Property UserRecord() As CUserTbl.CUserRecord
            Get
                Return App.CurrentUser
            End Get
        End Property

        Public ReadOnly Property CoreParameter() As Sys.CCoreParameterTbl.CCoreParameterRecord
            Get
                Return CType(App, TVIPCardApplicationLib).CoreParameter
            End Get
        End Property

        Public ReadOnly Property OrderHeaderCalcFactors() As COrderHeaderCalcFactors
            Get
                Return m_OrderHeaderCalcFactors
            End Get
        End Property

        ''' <summary>
        ''' 员工提成记录：本单所有提成行都放在这里，由 CrtWorkerStoredValHistoryRecord 加入。
        ''' </summary>
        Public ReadOnly Property WorkerStoredValHistoryTbl() As CWorkerStoredValHistoryTbl
            Get
                Return m_WorkerStoredValHistoryTbl
            End Get
        End Property

        Public ReadOnly Property BatchSubmit() As TBatchSubmit
            Get
                Return m_BatchSubmit
            End Get
        End Property

        ''' <summary>
        ''' Updates of balances and stock that run after the batch has been saved.
        ''' </summary>
        Public ReadOnly Property UpdateCoreDataFuncList() As MyListBase(Of NoParamDeleDelegate)
            Get
                Return m_UpdateCoreDataFuncList
            End Get
        End Property

        ''' <summary>
        ''' Workers already read for this order, by WorkerID.
        ''' </summary>
        Public ReadOnly Property SalesWorkers() As Dictionary(Of Integer, CWorkerTbl.CWorkerRecord)
            Get
                Return m_SalesWorkers
            End Get
        End Property
#End Region

#Region "Line formulas"
        Public Function ContainsKey(ByVal nProductID As Integer) As Boolean
            Return m_OrderDetailFormulaList.ContainsKey(nProductID)
        End Function

        Default Public ReadOnly Property Item(ByVal nProductID As Integer) As COrderDetailFormulaBase
            Get
                Return m_OrderDetailFormulaList(nProductID)
            End Get
        End Property
#End Region

#Region "Workers"
        ''' <summary>
        ''' 取销售员：先在 SalesWorkers 中找，否则从员工档案读出并记下。Returns Nothing for an ID
        ''' of 0 or less, or when no such worker exists.
        ''' </summary>
        Public Function GetSalesWorker(ByVal nWorkerID As Integer) As CWorkerTbl.CWorkerRecord
            If nWorkerID <= 0 Then Return Nothing
            If m_SalesWorkers.ContainsKey(nWorkerID) Then Return m_SalesWorkers(nWorkerID)
            If m_WorkerTbl Is Nothing Then m_WorkerTbl = New CWorkerTbl(App, False, App.CurrentUser, True)
            Dim oWorkerRecord As CWorkerTbl.CWorkerRecord = m_WorkerTbl.NewRecord(lbeRecordState.EmptyRecord)
            oWorkerRecord.WorkerID = nWorkerID
            If Not oWorkerRecord.GetDetail() Then Return Nothing
            m_SalesWorkers.Add(nWorkerID, oWorkerRecord)
            Return oWorkerRecord
        End Function

        ''' <summary>
        ''' 新建一行员工提成记录（本单、该员工），加入 WorkerStoredValHistoryTbl.Rows；金额由调用者填写。
        ''' </summary>
        Public Function CrtWorkerStoredValHistoryRecord(ByVal nWorkerID As Integer) As CWorkerStoredValHistoryTbl.CWorkerStoredValHistoryRecord
            Dim oRecord As CWorkerStoredValHistoryTbl.CWorkerStoredValHistoryRecord = m_WorkerStoredValHistoryTbl.NewRecord(lbeRecordState.Added)
            oRecord.WorkerID = nWorkerID
            oRecord.ReasonID = m_SalesOrderHeaderRecord.OrderType
            m_WorkerStoredValHistoryTbl.Rows.AddObject(oRecord)
            Return oRecord
        End Function
#End Region

#Region "Introducers"
        ''' <summary>
        ''' Loads the member's introducer chain once per order: as many levels as the introducer
        ''' rules cover, stopping at a member without introducer, a missing or deleted member, or a
        ''' member already in the chain.
        ''' </summary>
        Protected Sub SafeLoadIntroducers()
            If Not m_IntroducerTbl Is Nothing Then Exit Sub
            m_IntroducerTbl = New CMemberTbl(App, False, False)

            Dim oRules As SortedList(Of Integer, CIntroducerRuleTbl.CIntroducerRuleRecord) = App.ObjectManager.IntroducerRuleTbl.GetSortedList
            If oRules Is Nothing OrElse oRules.Count = 0 Then Exit Sub
            Dim nLevels As Integer = oRules.Keys(oRules.Count - 1) + 1

            Dim oChain As New List(Of Integer)
            oChain.Add(m_MemberRecord.MemberID)
            Dim nIntroducerID As Integer = m_MemberRecord.IntroducerID
            Do While nIntroducerID > 0 AndAlso oChain.Count <= nLevels AndAlso Not oChain.Contains(nIntroducerID)
                Dim oIntroducer As CMemberTbl.CMemberRecord = m_IntroducerTbl.NewRecord(lbeRecordState.EmptyRecord)
                oIntroducer.MemberID = nIntroducerID
                If Not oIntroducer.GetDetail() OrElse oIntroducer.DeleteFlag <> 0 Then Exit Do
                m_IntroducerTbl.Rows.AddObject(oIntroducer)
                oChain.Add(nIntroducerID)
                nIntroducerID = oIntroducer.IntroducerID
            Loop
        End Sub
#End Region

#Region "Checkout"
        Public Overridable Function GenMemberIncreaseData() As CIncreaseData
            Return m_SalesOrderHeaderRecord.GenIncreaseData()
        End Function

        ''' <summary>
        ''' 结账：出货、关闭单据，计算会员数据，保存批处理中的全部记录，保存成功后更新余额和库存。
        ''' </summary>
        Public Overridable Sub CheckOutOrder(ByVal fDeductStoredValue As Double)
            If m_SalesOrderHeaderRecord.OrderStatus = lbeSalesOrderStatus.OrderStarted Then
                Me.Shipping()
                Me.CloseOrder()
            End If
            m_SalesOrderHeaderRecord.OrderStatus = lbeSalesOrderStatus.Completed
            Me.OnCalcMemberData(CSng(fDeductStoredValue))
            If m_BatchSubmit.SubmitExtend(False) Then
                For i As Integer = 0 To m_UpdateCoreDataFuncList.UBound
                    m_UpdateCoreDataFuncList(i).Invoke()
                Next
            End If
        End Sub

        Public Overridable Sub CloseOrder()
            m_SalesOrderHeaderRecord.OrderStatus = lbeSalesOrderStatus.Completed
        End Sub

        Public Overridable Sub Shipping()
            m_SalesOrderHeaderRecord.OrderStatus = lbeSalesOrderStatus.Shipping
        End Sub

        ''' <summary>
        ''' 把本单的全部记录加入批处理：单头、明细、各单据特有的记录、员工提成记录，以及会员（和推荐人）
        ''' 的储值历史记录；会员数据的更新排入 UpdateCoreDataFuncList，在保存之后执行。
        ''' Both queues are emptied first, so calling it again does not queue anything twice. The
        ''' calculation parameters are read again first, so commission uses the order's final
        ''' salesperson.
        ''' </summary>
        Public Overridable Sub AddRecordsToBatchSubmit()
            m_UpdateCoreDataFuncList.Clear()
            m_BatchSubmit.Clear()
            Me.OnLoadCalcParameters()
            Me.OnBeforeAddRecordsToBatchSubmit()

            m_BatchSubmit.Add(m_SalesOrderHeaderRecord)
            Dim oDetailTbl As CSalesOrderDetailTbl = m_SalesOrderHeaderRecord.OrderDetailTbl
            If oDetailTbl.ParentRecord IsNot m_SalesOrderHeaderRecord Then Throw New Exception("oDetailTbl.ParentRecord isnot Me.SalesOrderHeaderRecord.")
            m_BatchSubmit.AddFrom(oDetailTbl)

            Me.OnAddSpRecordsToBatchSubmit()

            If Me.AllowEmployeeMention Then
                m_WorkerStoredValHistoryTbl.SetLineNumbers()
                m_BatchSubmit.AddFrom(m_WorkerStoredValHistoryTbl)
            End If

            pAddMemberData(m_MemberRecord, m_MemberStoredValHistoryRecord)
            If Not m_IntroducerTbl Is Nothing Then
                For i As Integer = 0 To m_IntroducerTbl.Rows.UBound
                    Dim oIntroducer As CMemberTbl.CMemberRecord = m_IntroducerTbl.Rows(i)
                    pAddMemberData(oIntroducer, oIntroducer.MemberStoredValHistoryRecord)
                Next
            End If
        End Sub

        ''' <summary>
        ''' A member's history row goes into the batch and the member's totals are raised by its
        ''' IncreaseData after the save. Walk-in orders without a member (MemberID 0) write neither.
        ''' </summary>
        Private Sub pAddMemberData(ByVal oMemberRecord As CMemberTbl.CMemberRecord, ByVal oHistoryRecord As CMemberStoredValHistoryTbl.CMemberStoredValHistoryRecord)
            If oMemberRecord.MemberID <= 0 OrElse oHistoryRecord Is Nothing Then Exit Sub
            m_BatchSubmit.Add(oHistoryRecord)
            Dim oMemberDataRecord = oMemberRecord.MemberDataRecord
            m_UpdateCoreDataFuncList.AddObject(Sub() oMemberDataRecord.OnUpdateCoreData(oMemberDataRecord.IncreaseData), -1)
        End Sub

        ''' <summary>
        ''' 加入各单据特有的记录（库存、规则记录等）；默认只标记会员卡已使用。
        ''' </summary>
        Protected Overridable Sub OnAddSpRecordsToBatchSubmit()
            m_MemberRecord.SetUsingIfNeed()
        End Sub

        ''' <summary>
        ''' Commission is worked out just before the records are batched, from the final totals.
        ''' </summary>
        Protected Overridable Sub OnBeforeAddRecordsToBatchSubmit()
            If Me.AllowEmployeeMention Then Me.CalcEmpolyeeMention()
        End Sub
#End Region
    End Class
End Namespace
