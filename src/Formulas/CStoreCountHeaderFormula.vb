' Builds a stored-count order and records the bought product quantities in the member's product
' inventory. Add keeps one CStoreCountDetailFormula per ProductID. The header commission uses
' TotalAmountDiscount against a shop table matched by amount. OnAddSpRecordsToBatchSubmit adds or
' updates one inventory record for each detail row. CheckOutOrder completes the order, sets member
' data, recalculates the commission, submits the batch and then runs UpdateCoreDataFuncList in
' index order.
Namespace Formulas
Public Class CStoreCountHeaderFormula
    Inherits CSalesOrderHeaderFormula
#Region "属性"
    Protected m_EmployeeStoreValMentionFactor As VIPCardLibrary.HumanResources.CEmployeeStoreValMentionTbl.CEmployeeStoreValMentionRecord

    Protected m_EmployeeStoreValMentionTbl As VIPCardLibrary.HumanResources.CEmployeeStoreValMentionTbl

    Protected m_SalesWorker As VIPCardLibrary.HumanResources.CWorkerTbl.CWorkerRecord = Nothing

    ''' <summary>
    ''' Created in OnLoadCalcParameters, and created again in OnAddSpRecordsToBatchSubmit if it is
    ''' still Nothing there.
    ''' </summary>
    Protected m_MemberProductInventoryTbl As VIPCardLibrary.Sales.CMemberProductInventoryTbl

#End Region

#Region "Properties"
    Public ReadOnly Property SalesWorker() As VIPCardLibrary.HumanResources.CWorkerTbl.CWorkerRecord
        Get
            Return m_SalesWorker
        End Get
    End Property

    ''' <summary>
    ''' Reuses a worker already held in SalesWorkers and calls GetSalesWorker only for an ID that is
    ''' not there.
    ''' </summary>
    Public Sub SetSalesWorkerID(ByVal nSalesWorkerID As Integer)
        If Me.SalesWorkers.ContainsKey(nSalesWorkerID) Then
            m_SalesWorker = Me.SalesWorkers.Item(nSalesWorkerID)
        Else
            m_SalesWorker = Me.GetSalesWorker(nSalesWorkerID)
        End If
    End Sub

    Public ReadOnly Property EmployeeStoreValMentionTbl() As VIPCardLibrary.HumanResources.CEmployeeStoreValMentionTbl
        Get
            Return m_EmployeeStoreValMentionTbl
        End Get
    End Property

    Public ReadOnly Property EmployeeStoreValMentionFactor() As VIPCardLibrary.HumanResources.CEmployeeStoreValMentionTbl.CEmployeeStoreValMentionRecord
        Get
            Return m_EmployeeStoreValMentionFactor
        End Get
    End Property

    Public ReadOnly Property MemberProductInventoryTbl() As VIPCardLibrary.Sales.CMemberProductInventoryTbl
        Get
            Return m_MemberProductInventoryTbl
        End Get
    End Property
#End Region


    Public Sub New(ByVal oApp As TVIPCardApplicationLib, _
                       ByVal oMemberRecord As VIPCardLibrary.Sales.CMemberTbl.CMemberRecord, _
                       ByVal oSalesOrderHeaderRecord As VIPCardLibrary.Sales.Order.CSalesOrderHeaderTbl.CSalesOrderHeaderRecord)
        MyBase.New(oApp, oMemberRecord, oSalesOrderHeaderRecord)

        Me.CreateOrder(oMemberRecord, oSalesOrderHeaderRecord)
        oSalesOrderHeaderRecord.MemberSex = oMemberRecord.Sex


    End Sub

    ''' <summary>
    ''' 装出在制造账单过程中要使用的计算参数。
    ''' </summary>
    Protected Overrides Sub OnLoadCalcParameters()
        Call MyBase.OnLoadCalcParameters()

        ' Created whether or not commission is allowed, because the inventory update does not
        ' depend on commission.
        m_MemberProductInventoryTbl = New VIPCardLibrary.Sales.CMemberProductInventoryTbl(Me.App, Me.MemberRecord)


        '' 员工储值提成。

        If Me.AllowEmployeeMention = True Then
            ' The commission table exists only when commission is allowed, and both this class and
            ' the detail formulas read it only under that flag.
            Me.m_EmployeeStoreValMentionTbl = New VIPCardLibrary.HumanResources.CEmployeeStoreValMentionTbl(Me.App)

            Call Me.m_EmployeeStoreValMentionTbl.LoadShopMemtions(Me.ShopRecord.ShopID)

            Me.m_SalesWorker = Me.GetSalesWorker(Me.SalesOrderHeaderRecord.SalesWorkerID)
        End If
    End Sub

    Public Overrides Function Add(ByVal oSalesOrderDetailRecord As Sales.Order.CSalesOrderDetailTbl.CSalesOrderDetailRecord, ByVal oProductRecord As VIPCardLibrary.Products.CProductTbl.CProductRecord) As COrderDetailFormulaBase
        ' Formulas are keyed by ProductID, so a second detail record for a product already added
        ' returns the first formula and does not wrap the new record.
        If Me.ContainsKey(oProductRecord.ProductID) Then
            Return Me.Item(oProductRecord.ProductID)
        Else
            Dim productFormula = New CStoreCountDetailFormula(Me, oSalesOrderDetailRecord, oProductRecord)
            MyBase.Add(productFormula)
            Return productFormula
        End If
    End Function

    Protected Overrides Sub OnCalcEmpolyeeMention()
        Dim nSalesWorkerID As Integer = Me.SalesOrderHeaderRecord.SalesWorkerID
        ' The worker is fetched again from the header's SalesWorkerID, so a changed ID is picked
        ' up on each calculation.
        Me.m_SalesWorker = Me.GetSalesWorker(nSalesWorkerID)

        '员工储值提成。
        If Me.AllowEmployeeMention = True AndAlso Not Me.m_SalesWorker Is Nothing Then
            Dim fConsumeAmount As Single = Me.SalesOrderHeaderRecord.TotalAmountDiscount


            ' The rule is chosen by the order's discounted amount; a percent rule of 5 on 400
            ' gives 20, and any other type gives the rule value as a fixed sum.
            Dim oFactor = Me.EmployeeStoreValMentionTbl.Find(fConsumeAmount)


            Me.m_EmployeeStoreValMentionFactor = oFactor
            With Me.SalesOrderHeaderRecord
                .MentionMoney = 0

                If Not oFactor Is Nothing Then
                    If oFactor.MentionType = VIPCardLibrary.HumanResources.lbeMentionValueType.ByPercent Then
                        .MentionMoney = fConsumeAmount * (oFactor.MentionValue / 100)
                    Else
                        .MentionMoney = oFactor.MentionValue
                    End If

                End If
            End With

            ' Earlier worker history rows are cleared, so a repeated calculation does not keep
            ' rows from previous runs.
            Me.WorkerStoredValHistoryTbl.Rows.Clear()
            Dim workerHistoryRecord = Me.CrtWorkerStoredValHistoryRecord(Me.m_SalesWorker.WorkerID)
            With workerHistoryRecord
                .ProductID = 0
                .MentionMoney = Me.SalesOrderHeaderRecord.MentionMoney
                .LineAmountDiscount = fConsumeAmount

                If Not oFactor Is Nothing Then
                    .CashMentionType = oFactor.MentionType
                    .CashMentionValue = oFactor.MentionValue
                Else
                    .CashMentionType = VIPCardLibrary.HumanResources.lbeMentionValueType.ByPercent
                    .CashMentionValue = 0
                End If
                .SalesWorkerPointed = VIPCardLibrary.Enums.lbeYesNo.否
                .NonPointedMentionMoney = .MentionMoney
                .PointedMentionMoney = 0
            End With
        End If
        '员工储值提成。
    End Sub

    Protected Overrides Sub OnCalcIntroducerMention()

    End Sub

    ''' <summary>
    ''' The argument is stored directly as the added value, with no grade amount added, and the
    ''' scores come from the header.
    ''' </summary>
    Protected Overrides Sub OnCalcMemberData(ByVal fLastStoredValueAmount As Single)
        With Me.MemberRecord.MemberDataRecord.IncreaseData
            .Clear()
            .StoredValueAmount = fLastStoredValueAmount
            .GiveValueAmount = 0

            .StoredScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
            .StoredSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty

            .AccTotalScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
            .AccTotalSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty
            .LastConsumedDate = Me.SalesOrderHeaderRecord.OrderDate

        End With


        With Me.MemberStoredValHistoryRecord
            ' A StoredID of zero or less is replaced with 1, so the history record carries a
            ' positive ID.
            If Me.MemberStoredValHistoryRecord.StoredID <= 0 Then
                Me.MemberStoredValHistoryRecord.StoredID = 1
            End If
            .ReasonID = CType(Me.SalesOrderHeaderRecord.OrderType, Enums.lbeStoredValReasonID)


            .StoredValueAmount = fLastStoredValueAmount
            .StoredScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
            .StoredSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty

            .AccTotalScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
            .AccTotalSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty

        End With


        With Me.SalesOrderHeaderRecord
            .StoredValueAmount = Me.MemberStoredValHistoryRecord.StoredValueAmount
        End With


    End Sub

    Public Overrides Sub CheckOutOrder(ByVal fDeductStoredValue As Double)

        If Me.SalesOrderHeaderRecord.OrderStatus = Enums.lbeSalesOrderStatus.OrderStarted Then
            Me.Shipping()
            Me.CloseOrder()
        End If
        Me.SalesOrderHeaderRecord.OrderStatus = Enums.lbeSalesOrderStatus.Completed

        ' Member data is set first, then the commission, and the batch is submitted only after
        ' both, so the submitted records hold the final values.
        Call Me.OnCalcMemberData(fDeductStoredValue)

        Call Me.CalcEmpolyeeMention()


        Me.BatchSubmit.SubmitExtend(False)
        Dim i As Integer
        For i = 0 To Me.UpdateCoreDataFuncList.UBound()
            Call Me.UpdateCoreDataFuncList(i)()
        Next


    End Sub

    Public Overrides Sub CloseOrder()
        MyBase.CloseOrder()
    End Sub

    Public Overrides Sub Shipping()
        MyBase.Shipping()
    End Sub

    Protected Overrides Sub OnAddSpRecordsToBatchSubmit()
        Dim oBatchSubmit = Me.BatchSubmit

        Dim Items = Me.SalesOrderHeaderRecord.OrderDetailTbl
        ' The header's detail table must belong to this header, or an exception is thrown before
        ' any inventory record is built.
        If Not Items.ParentRecord Is Me.SalesOrderHeaderRecord Then
            Throw New Exception("oDetailTbl.ParentRecord isnot Me.SalesOrderHeaderRecord.")
        End If

        If Not Items Is Nothing Then
            If Me.m_MemberProductInventoryTbl Is Nothing Then
                Me.m_MemberProductInventoryTbl = New VIPCardLibrary.Sales.CMemberProductInventoryTbl(Me.App, Me.MemberRecord)
            End If
            For i = 0 To Items.Rows.UBound
                Dim dtlRecord As VIPCardLibrary.Sales.Order.CSalesOrderDetailTbl.CSalesOrderDetailRecord = Items.Rows(i)
                ' GetDetail looks up the member's existing record for the product. If one exists,
                ' the quantities grow: held 5, total 12 and an order of 3 become 8 and 15, and the
                ' record is marked modified. Otherwise a new record with 3 and 3 is marked added.
                Dim inventoryRecord As VIPCardLibrary.Sales.CMemberProductInventoryTbl.CMemberProductInventoryRecord = Me.MemberProductInventoryTbl.NewRecord(lbDataAccessHelper.lbnDataAccess.lbeRecordState.EmptyRecord)
                With inventoryRecord
                    .ProductID = dtlRecord.ProductID
                    If .GetDetail() Then
                        .Quantity += dtlRecord.QtyOrdered
                        .TotalQty += dtlRecord.QtyOrdered
                        .SetModified()
                    Else
                        .ProductID = dtlRecord.ProductID
                        .Quantity = dtlRecord.QtyOrdered
                        .TotalQty = dtlRecord.QtyOrdered
                        .SetAdded()
                    End If
                    oBatchSubmit.Add(inventoryRecord)
                End With
            Next


        End If


        ' SetUsingIfNeed runs on the member after all inventory records are in the batch.
        Me.MemberRecord.SetUsingIfNeed()
    End Sub

    Protected Overrides Sub OnBeforeAddRecordsToBatchSubmit()
        ' The commission is recalculated before records are added, so the header and worker
        ' history hold the final amounts.
        If Me.AllowEmployeeMention = True Then
            Me.CalcEmpolyeeMention()
        End If
    End Sub


End Class
End Namespace
