' Moves stored value and score from one member to another as a pair of orders. The constructor
' sets up the giver's order through the base class. It also builds a second header of type 会员转入单
' for the receiver, along with a stored-value history record bound to that receiver and header. At
' checkout, OnCalcMemberData writes the header's amounts unchanged to the giver's data and
' history, and their absolute values to the receiver's header, data and history.
' OnAddSpRecordsToBatchSubmit adds the receiver's records to the batch and queues the receiver's
' core-data update, which CheckOutOrder runs after submitting. Commission, score rules and
' introducer commission hooks are empty.
Imports VIPCardLibrary.HumanResources
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sales
Imports lbDataAccessHelper.lbnDataAccess


Namespace Formulas
    Public Class CTranAccountHeaderFormula
        Inherits COrderHeaderFormulaBase

        Dim m_MemberGradeTbl As VIPCardLibrary.Sales.CMemberGradeTbl = Nothing

        Protected m_EmployeeStoreValMentionFactor As CEmployeeStoreValMentionTbl.CEmployeeStoreValMentionRecord
        Protected m_EmployeeStoreValMentionTbl As CEmployeeStoreValMentionTbl
        Protected m_SalesWorker As CWorkerTbl.CWorkerRecord = Nothing
        Protected m_StoringValue As Single = 0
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

        ''' <summary>
        ''' Receiver of the transfer; its MemberDataRecord receives the absolute amounts.
        ''' </summary>
        Protected m_TranMemberRecord As CMemberTbl.CMemberRecord
        ''' <summary>
        ''' Receiver's incoming order header, created in the constructor and added to the batch
        ''' alongside the giver's records.
        ''' </summary>
        Protected m_TranSalesOrderHeaderRecord As VIPCardLibrary.Sales.Order.CSalesOrderHeaderTbl.CSalesOrderHeaderRecord
        ''' <summary>
        ''' Receiver's stored-value history row, bound to the receiver and the incoming header.
        ''' </summary>
        Protected m_TranMemberStoredValHistoryRecord As CMemberStoredValHistoryTbl.CMemberStoredValHistoryRecord

        Public Sub New(ByVal oApp As TVIPCardApplicationLib, ByVal oMemberRecord As CMemberTbl.CMemberRecord, ByVal oSalesOrderHeaderRecord As VIPCardLibrary.Sales.Order.CSalesOrderHeaderTbl.CSalesOrderHeaderRecord, ByVal oTranMemberRecord As CMemberTbl.CMemberRecord)
            MyBase.New(oApp, oMemberRecord, oSalesOrderHeaderRecord)

            ' The header's MemberID is set to the giver before CreateOrder runs.
            oSalesOrderHeaderRecord.MemberID = oMemberRecord.MemberID
            CreateOrder(oMemberRecord, oSalesOrderHeaderRecord)

            Dim SalesOrderHeaderTbl As VIPCardLibrary.Sales.Order.CSalesOrderHeaderTbl

            ' Separate header table limited to the incoming order type; its new record starts in
            ' lbrsNeedUpdate state and becomes the table's current header.
            SalesOrderHeaderTbl = New VIPCardLibrary.Sales.Order.CSalesOrderHeaderTbl(oApp, False, New lbeSalesOrderType() {lbeSalesOrderType.会员转入单})
            m_TranSalesOrderHeaderRecord = SalesOrderHeaderTbl.NewRecord(lbeRecordState.lbrsNeedUpdate)
            SalesOrderHeaderTbl.CurOrderHeaderRecord = m_TranSalesOrderHeaderRecord

            m_TranSalesOrderHeaderRecord.MemberID = oTranMemberRecord.MemberID
            m_TranMemberRecord = oTranMemberRecord

            m_MemberGradeTbl = New VIPCardLibrary.Sales.CMemberGradeTbl(Me.App)
            ' The grade comes from the giver's member record, not the receiver's.
            m_MemberGradeTbl.CurRecord = Me.m_MemberRecord.GetGradeRecord

            ' Built against the receiver and the incoming header, so the history row belongs to
            ' the receiving side.
            Dim StoredValHistoryTbl As New CMemberStoredValHistoryTbl(Me.App, Me.m_TranMemberRecord, Me.m_TranSalesOrderHeaderRecord)
            m_TranMemberStoredValHistoryRecord = StoredValHistoryTbl.NewRecord(lbeRecordState.lbrsNeedUpdate)

        End Sub

        Public ReadOnly Property TranSalesOrderHeaderRecord() As VIPCardLibrary.Sales.Order.CSalesOrderHeaderTbl.CSalesOrderHeaderRecord
            Get
                Return m_TranSalesOrderHeaderRecord
            End Get
        End Property


        Protected Overrides Sub OnLoadCalcParameters()

        End Sub

        Public ReadOnly Property MemberGradeTbl() As VIPCardLibrary.Sales.CMemberGradeTbl
            Get
                Return Me.m_MemberGradeTbl
            End Get
        End Property

        ''' <summary>
        ''' Unlike the top-up formula, this does not resolve the salesperson from the header and
        ''' clears only the tier, leaving MentionMoney as it is; OnCalcEmpolyeeMention does nothing
        ''' here.
        ''' </summary>
        Public Overrides Sub CalcEmpolyeeMention()

            Dim SalesWorkerPK As Integer = Me.SalesOrderHeaderRecord.SalesWorkerID

            If SalesWorkerPK > 0 AndAlso Me.m_SalesWorker Is Nothing = False Then

                If Me.SalesWorker.AllowStoreMention > 0 Then
                    Me.OnCalcEmpolyeeMention()
                Else
                    '不提成
                    m_EmployeeStoreValMentionFactor = Nothing
                End If

            Else
                '没有设置销售员
                m_EmployeeStoreValMentionFactor = Nothing
            End If

        End Sub

        Protected Overrides Sub OnCalcEmpolyeeMention()
            '转帐不牵涉到销售员提成
        End Sub

        Protected Overrides Sub OnCalculateFts()
            '转帐不牵涉到积分规则
        End Sub

        Protected Overrides Sub OnCalcIntroducerMention()
            '转帐不牵涉到介绍人提成
        End Sub

        ''' <summary>
        ''' Example: a header StoredValueAmount of -200 and StoredScoreQty of -30 are written as
        ''' -200 and -30 for the giver and as 200 and 30 for the receiver; system and accumulated
        ''' scores are 0 on both sides.
        ''' </summary>
        Protected Overrides Sub OnCalcMemberData(ByVal fLastStoredValueAmount As Single)
            Dim StoredValueAmount As Single = Me.SalesOrderHeaderRecord.StoredValueAmount
            Dim StoredScoreQtyAmount As Single = Me.SalesOrderHeaderRecord.StoredScoreQty

            ' The incoming header carries the absolute amounts, so they are non-negative whatever
            ' the sign on the giver's header.
            With Me.m_TranSalesOrderHeaderRecord
                .StoredValueAmount = System.Math.Abs(StoredValueAmount)
                .StoredScoreQty = System.Math.Abs(StoredScoreQtyAmount)
            End With

            With Me.MemberRecord.MemberDataRecord.IncreaseData
                .Clear()

                .StoredValueAmount = StoredValueAmount
                .GiveValueAmount = 0

                .StoredScoreQty = StoredScoreQtyAmount
                .StoredSysScoreQty = 0
                .AccTotalScoreQty = 0
                .AccTotalSysScoreQty = 0
                .LastConsumedDate = Me.SalesOrderHeaderRecord.OrderDate
            End With


            With Me.MemberStoredValHistoryRecord
                ' A StoredID of 0 or below becomes 1 on the giver's history row.
                If .StoredID <= 0 Then .StoredID = 1
                .ReasonID = Me.SalesOrderHeaderRecord.OrderType
                .StoredValueAmount = StoredValueAmount
                .StoredScoreQty = StoredScoreQtyAmount
                .StoredSysScoreQty = 0
                .AccTotalScoreQty = 0
                .AccTotalSysScoreQty = 0
            End With

            ' Receiver's increase data mirrors the giver's with Abs applied; the last-consumed
            ' date is taken from the giver's order date.
            With Me.m_TranMemberRecord.MemberDataRecord.IncreaseData
                .Clear()

                .StoredValueAmount = System.Math.Abs(StoredValueAmount)
                .GiveValueAmount = 0

                .StoredScoreQty = System.Math.Abs(StoredScoreQtyAmount)
                .StoredSysScoreQty = 0
                .AccTotalScoreQty = 0
                .AccTotalSysScoreQty = 0
                .LastConsumedDate = Me.SalesOrderHeaderRecord.OrderDate

            End With

            With Me.m_TranMemberStoredValHistoryRecord
                ' The receiver's reason is the incoming header's order type, not the giver's.
                .ReasonID = Me.m_TranSalesOrderHeaderRecord.OrderType
                .StoredValueAmount = System.Math.Abs(StoredValueAmount)
                .StoredScoreQty = System.Math.Abs(StoredScoreQtyAmount)
                .StoredSysScoreQty = 0
                .AccTotalScoreQty = 0
                .AccTotalSysScoreQty = 0
            End With

        End Sub

        ''' <summary>
        ''' Same sequence as the top-up formula: Completed status, member data, batch submit, then
        ''' the queued updates, including the receiver's update added in
        ''' OnAddSpRecordsToBatchSubmit.
        ''' </summary>
        Public Overrides Sub CheckOutOrder(ByVal fDeductStoredValue As Double)
            Dim I As Integer
            If Me.SalesOrderHeaderRecord.OrderStatus = lbeSalesOrderStatus.OrderStarted Then
                Me.Shipping()
                Me.CloseOrder()
            End If

            Me.SalesOrderHeaderRecord.OrderStatus = VIPCardLibrary.Enums.lbeSalesOrderStatus.Completed
            Me.OnCalcMemberData(fDeductStoredValue)
            Me.BatchSubmit.SubmitExtend(False)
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
        ''' Zeroes the giver's header totals; the incoming header is left untouched.
        ''' </summary>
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
        ''' The incoming order and the receiver's history go into the same batch; the receiver's
        ''' balance is raised after the save, like the giver's.
        ''' </summary>
        Protected Overrides Sub OnAddSpRecordsToBatchSubmit()
            ' The base records are added first, then the incoming header and the receiver's
            ' history row.
            MyBase.OnAddSpRecordsToBatchSubmit()
            Me.BatchSubmit.Add(m_TranSalesOrderHeaderRecord)
            Me.BatchSubmit.Add(m_TranMemberStoredValHistoryRecord)
            ' Held in a local so the lambda applies the IncreaseData of this receiver data record
            ' when it is invoked.
            Dim oTranData As CMemberDataTbl.CMemberDataRecord = m_TranMemberRecord.MemberDataRecord
            Me.UpdateCoreDataFuncList.AddObject(Sub() oTranData.OnUpdateCoreData(oTranData.IncreaseData), -1)
        End Sub

        ''' <summary>
        ''' Left empty, so no commission is calculated when the batch is built.
        ''' </summary>
        Protected Overrides Sub OnBeforeAddRecordsToBatchSubmit()
            '转帐不牵涉到销售员提成
        End Sub

    End Class
End Namespace
