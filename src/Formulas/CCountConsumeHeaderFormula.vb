' Drives a count-consume order, where each line reduces the member's product inventory by its
' ordered quantity. The constructor creates the order and, when employee mention is allowed, loads
' the shop's mention rules; detail formulas are kept one per product. AddRecordsToBatchSubmit must
' run before CheckOutOrder. It queues the header, line and worker history records and builds the
' list of inventory updates, and CheckOutOrder invokes that list only after submitting the batch.
' Discount and score totals are zeroed, and the introducer and member-data hooks do nothing for
' this order type.
Imports VIPCardLibrary.Sales
Imports VIPCardLibrary.Sales.Order
Imports VIPCardLibrary.Products
Imports VIPCardLibrary.HumanResources
Imports VIPCardLibrary.Enums
Imports lbDataAccessHelper.lbnDataAccess

Namespace Formulas
    Public Class CCountConsumeHeaderFormula
        Inherits CSalesOrderHeaderFormula

        Private m_EmployeeCountConsumeMentionTbl As CEmployeeCountConsumeMentionTbl

        Public Sub New(ByVal oApp As TVIPCardApplicationLib, _
                       ByVal oMemberRecord As CMemberTbl.CMemberRecord, _
                       ByVal oSalesOrderHeaderRecord As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord)
            MyBase.New(oApp, oMemberRecord, oSalesOrderHeaderRecord)
            CreateOrder(oMemberRecord, oSalesOrderHeaderRecord)
            m_EmployeeCountConsumeMentionTbl = New CEmployeeCountConsumeMentionTbl(oApp)
            If AllowEmployeeMention Then m_EmployeeCountConsumeMentionTbl.LoadShopMemtions(ShopRecord.ShopID)
        End Sub

        Public ReadOnly Property EmployeeCountConsumeMentionTbl() As CEmployeeCountConsumeMentionTbl
            Get
                Return m_EmployeeCountConsumeMentionTbl
            End Get
        End Property

        Public Overrides Function Add(ByVal oSalesOrderDetailRecord As CSalesOrderDetailTbl.CSalesOrderDetailRecord, _
                                      ByVal oProductRecord As CProductTbl.CProductRecord) As COrderDetailFormulaBase
            ' A product already on the order returns its existing formula and the new detail
            ' record is ignored. This method therefore never adds a second formula for the same
            ' product ID.
            If ContainsKey(oProductRecord.ProductID) Then
                Return Me(oProductRecord.ProductID)
            Else
                Dim oDetailFormula As New CCountConsumeDetailFormula(Me, oSalesOrderDetailRecord, oProductRecord)
                Add(CType(oDetailFormula, COrderDetailFormulaBase))
                Return oDetailFormula
            End If
        End Function

        Public Overrides Function GenMemberIncreaseData() As CIncreaseData
            Return SalesOrderHeaderRecord.GenIncreaseData()
        End Function

        Protected Overrides Sub OnCalculateFts()
            With SalesOrderHeaderRecord
                ' These three totals are reset to zero each time the factors are calculated for
                ' this order type.
                .TotalAmountDiscount = 0
                .StoredScoreQty = 0
                .StoredSysScoreQty = 0
            End With
        End Sub

        Protected Overrides Sub OnCalcEmpolyeeMention()
            If AllowEmployeeMention Then
                ' The shared history table is cleared before every line recalculates, so a
                ' repeated calculation starts from no rows.
                WorkerStoredValHistoryTbl.Rows.Clear()
                Dim oDetailFormula As COrderDetailFormulaBase
                Dim i As Integer
                For i = 0 To m_OrderDetailFormulaList.Count - 1
                    oDetailFormula = m_OrderDetailFormulaList.Values(i)
                    oDetailFormula.CalcEmpolyeeMention()
                Next
            End If
        End Sub

        Protected Overrides Sub OnCalcIntroducerMention()
        End Sub

        Protected Overrides Sub OnCalcMemberData(ByVal fLastStoredValueAmount As Single)
        End Sub

        Public Overrides Sub CheckOutOrder(ByVal fDeductStoredValue As Double)
            ' Only an order still in OrderStarted passes through Shipping and CloseOrder; an order
            ' in any other status goes straight to Completed.
            If SalesOrderHeaderRecord.OrderStatus = lbeSalesOrderStatus.OrderStarted Then
                Shipping()
                CloseOrder()
            End If
            SalesOrderHeaderRecord.OrderStatus = lbeSalesOrderStatus.Completed
            OnCalcMemberData(CSng(fDeductStoredValue))
            ' Inventory updates run only after the batch submit finishes without throwing. The
            ' list is empty unless AddRecordsToBatchSubmit was called beforehand.
            BatchSubmit.SubmitExtend(False)
            Dim i As Integer
            For i = 0 To UpdateCoreDataFuncList.UBound
                UpdateCoreDataFuncList(i).Invoke()
            Next
        End Sub

        Public Overrides Sub CloseOrder()
            SalesOrderHeaderRecord.OrderStatus = lbeSalesOrderStatus.Completed
        End Sub

        Public Overrides Sub Shipping()
            Dim oDetailRecord As CSalesOrderDetailTbl.CSalesOrderDetailRecord
            Dim i As Integer
            With SalesOrderHeaderRecord.OrderDetailTbl
                For i = 0 To .Rows.UBound
                    oDetailRecord = CType(.Rows(i), CSalesOrderDetailTbl.CSalesOrderDetailRecord)
                    ' Every line's QtyRejected is zeroed before the status moves to Shipping.
                    oDetailRecord.QtyRejected = 0
                Next
            End With
            SalesOrderHeaderRecord.OrderStatus = lbeSalesOrderStatus.Shipping
        End Sub

        Public Overrides Sub AddRecordsToBatchSubmit()
            ' Both lists are cleared first, so calling this again rebuilds the batch instead of
            ' queuing the same records twice.
            UpdateCoreDataFuncList.Clear()
            BatchSubmit.Clear()
            OnBeforeAddRecordsToBatchSubmit()
            Dim oDetailTbl As CSalesOrderDetailTbl
            Dim oDetailRecord As CSalesOrderDetailTbl.CSalesOrderDetailRecord
            Dim i As Integer
            Dim oHistoryRecord As CWorkerStoredValHistoryTbl.CWorkerStoredValHistoryRecord
            Dim j As Integer
            With BatchSubmit
                .Add(SalesOrderHeaderRecord)
                oDetailTbl = SalesOrderHeaderRecord.OrderDetailTbl
                ' Throws when the detail table belongs to a different header record, so lines of
                ' another order never enter this batch.
                If oDetailTbl.ParentRecord IsNot SalesOrderHeaderRecord Then Throw New Exception("oDetailTbl.ParentRecord isnot Me.SalesOrderHeaderRecord.")
                If oDetailTbl IsNot Nothing Then
                    For i = 0 To oDetailTbl.Rows.UBound
                        oDetailRecord = CType(oDetailTbl.Rows(i), CSalesOrderDetailTbl.CSalesOrderDetailRecord)
                        .Add(oDetailRecord)
                    Next
                End If
                OnAddSpRecordsToBatchSubmit()
                If AllowEmployeeMention Then
                    ' Line numbers are assigned just before the history rows are queued, after any
                    ' mention calculation has run on the table.
                    WorkerStoredValHistoryTbl.SetLineNumbers()
                    For j = 0 To WorkerStoredValHistoryTbl.Rows.UBound
                        oHistoryRecord = CType(WorkerStoredValHistoryTbl.Rows(j), CWorkerStoredValHistoryTbl.CWorkerStoredValHistoryRecord)
                        .Add(oHistoryRecord)
                    Next
                End If
            End With
        End Sub

        Protected Overrides Sub OnAddSpRecordsToBatchSubmit()
            Dim oDetailTbl As CSalesOrderDetailTbl = SalesOrderHeaderRecord.OrderDetailTbl
            Dim oInventoryRecord As CMemberProductInventoryTbl.CMemberProductInventoryRecord
            Dim oInventoryTbl As New CMemberProductInventoryTbl(App, MemberRecord)
            Dim oDetailRecord As CSalesOrderDetailTbl.CSalesOrderDetailRecord
            Dim oUpdateFunc As NoParamDeleDelegate
            Dim i As Integer
            If oDetailTbl.ParentRecord IsNot SalesOrderHeaderRecord Then Throw New Exception("oDetailTbl.ParentRecord isnot Me.SalesOrderHeaderRecord.")
            If oDetailTbl IsNot Nothing Then
                For i = 0 To oDetailTbl.Rows.UBound
                    oDetailRecord = CType(oDetailTbl.Rows(i), CSalesOrderDetailTbl.CSalesOrderDetailRecord)
                    oInventoryRecord = CType(oInventoryTbl.NewRecord(lbeRecordState.ReadOnly), CMemberProductInventoryTbl.CMemberProductInventoryRecord)
                    oInventoryRecord.ProductID = oDetailRecord.ProductID
                    ' Taking the negated absolute value makes every entry a deduction: an ordered
                    ' quantity of 3 or -3 both give -3.
                    oInventoryRecord.IncreaseData.StoredValueAmount = -Math.Abs(oDetailRecord.QtyOrdered)
                    ' The record is not saved here. Binding its UpdateCoreData into a delegate
                    ' defers the write until CheckOutOrder has submitted the batch.
                    oUpdateFunc = New NoParamDeleDelegate(AddressOf oInventoryRecord.UpdateCoreData)
                    UpdateCoreDataFuncList.AddObject(oUpdateFunc, -1)
                Next
            End If
            MemberRecord.SetUsingIfNeed()
        End Sub
    End Class
End Namespace
