' Builds stored-value orders for member investments: CInvestStoreHeaderFormula opens an investment
' and CInvestClosingHeaderFormula closes one. Both build the order through the base class and then
' tie an investment history record to the sales order header. The opening class creates that
' record new, and the closing class takes an existing one from its caller. When opening,
' SetStoredRule must run before OnCalcMemberData, because OnCalcMemberData copies from the rule
' record that SetStoredRule keeps. Each class adds its history record in
' OnAddSpRecordsToBatchSubmit, so it is submitted in the same batch as the order.
Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sales
Imports VIPCardLibrary.Sales.CMemberInvestRuleTbl
Imports VIPCardLibrary.Sales.CMemberInvestHistoryTbl
Imports VIPCardLibrary.Sales.Order
Imports VIPCardLibrary.Formulas

Namespace Formulas
Public Class CInvestStoreHeaderFormula : Inherits CStoreValueHeaderFormula
    Private m_MemberInvestRuleRecord As CMemberInvestRuleRecord

    Public ReadOnly Property MemberInvestRuleRecord As CMemberInvestRuleRecord
        Get
            Return Me.m_MemberInvestRuleRecord
        End Get
    End Property

    Private m_MemberInvestHistoryRecord As CMemberInvestHistoryRecord

    Public ReadOnly Property MemberInvestHistoryRecord As CMemberInvestHistoryRecord
        Get
            Return Me.m_MemberInvestHistoryRecord
        End Get
    End Property

    Public Sub New(ByVal oApp As TVIPCardApplicationLib, ByVal oMemberRecord As CMemberTbl.CMemberRecord, ByVal oSalesOrderHeaderRecord As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord)
        MyBase.New(oApp, oMemberRecord, oSalesOrderHeaderRecord)
        Me.CreateOrder(oMemberRecord, oSalesOrderHeaderRecord)

        Dim oMemberInvestHistoryTbl As New CMemberInvestHistoryTbl(Me.App)
        m_MemberInvestHistoryRecord = oMemberInvestHistoryTbl.NewRecord
        m_MemberInvestHistoryRecord.AttachOrderHeaderRecord(oSalesOrderHeaderRecord)
        '上面一个语句，会自动产生：m_MemberInvestHistoryRecord.InvestID，数据项的默认设置。
        m_MemberInvestHistoryRecord.MemberID = oMemberRecord.MemberID
    End Sub

    Public Sub SetStoredRule(ByVal fInvestMoney As Single, ByVal oMemberInvestRuleRecord As CMemberInvestRuleRecord)
        ' A rule is mandatory here, unlike in the quick-store variant, because both CopyFrom below
        ' and OnCalcMemberData read from it.
        If oMemberInvestRuleRecord Is Nothing Then Throw New Exception("oMemberInvestRuleRecord is nothing.")

        m_MemberInvestRuleRecord = oMemberInvestRuleRecord
        m_MemberInvestHistoryRecord.CopyFrom(oMemberInvestRuleRecord)
        ' Investment money is not credited as stored value. Investing 500 gives TotalAmount 500
        ' and TotalAmountDiscount 500, but StoredValueAmount 0 and no score.
        Me.m_StoringValue = 0.0F
        '实收款项
        With Me.SalesOrderHeaderRecord
            .TotalAmount = fInvestMoney
            .TotalAmountDiscount = fInvestMoney
            .StoredValueAmount = Me.m_StoringValue '充值金额
            .StoredScoreQty = 0.0F
            .StoredSysScoreQty = 0.0F
        End With
    End Sub


    ''' <summary>
    ''' Fills the member's increase data and stored-value history from the header, copying score
    ''' quantities into both the period and accumulated fields. It then records the paid amount on
    ''' the investment history.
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
            .LastConsumedDate = Me.SalesOrderHeaderRecord.OrderDate
        End With

        With MemberStoredValHistoryRecord
            ' A history row needs a positive StoredID, so 1 is used when none was assigned.
            If Not .StoredID > 0 Then .StoredID = 1

            .ReasonID = Me.SalesOrderHeaderRecord.OrderType
            .StoredValueAmount = fLastStoredValueAmount

            .StoredScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
            .StoredSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty

            .AccTotalScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
            .AccTotalSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty
        End With

        With MemberInvestHistoryRecord
            ' The rule is copied again at calculation time. The paid TotalAmountDiscount then
            ' becomes the investment's StoredValueAmount, so the investment carries the money
            ' while the header carries none.
            .CopyFrom(Me.MemberInvestRuleRecord)

            .StoredValueAmount = SalesOrderHeaderRecord.TotalAmountDiscount
        End With

        With Me.SalesOrderHeaderRecord
            ' Puts the header's stored value back to m_StoringValue, which SetStoredRule set to 0.
            .StoredValueAmount = Me.m_StoringValue
        End With
    End Sub

    ''' <summary>
    ''' Left empty so no employee mention is calculated for an investment.
    ''' </summary>
    Protected Overrides Sub OnCalcEmpolyeeMention()
    End Sub


    Protected Overrides Sub OnAddSpRecordsToBatchSubmit()
        Me.BatchSubmit.Add(Me.MemberInvestHistoryRecord)
    End Sub

End Class

''' <summary>
''' Closes an existing investment by attaching the supplied history record to the closing order and
''' marking it complete when member data is calculated.
''' </summary>
Public Class CInvestClosingHeaderFormula : Inherits CStoreValueHeaderFormula
    Private m_MemberInvestHistoryRecord As CMemberInvestHistoryRecord

    Public Sub New(ByVal oApp As TVIPCardApplicationLib, ByVal oMemberRecord As CMemberTbl.CMemberRecord, ByVal oSalesOrderHeaderRecord As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord, ByVal oMemberInvestHistoryRecord As CMemberInvestHistoryTbl.CMemberInvestHistoryRecord)
        MyBase.New(oApp, oMemberRecord, oSalesOrderHeaderRecord)
        Me.CreateOrder(oMemberRecord, oSalesOrderHeaderRecord)
        Me.m_MemberInvestHistoryRecord = oMemberInvestHistoryRecord
        ' The caller's history record is reused and linked to the closing order header; no new
        ' record is created.
        Me.m_MemberInvestHistoryRecord.AttachClosedOrderHeaderRecord(oSalesOrderHeaderRecord)
    End Sub

    Protected Overrides Sub OnCalcMemberData(ByVal fLastStoredValueAmount As Single)
        With Me.MemberRecord.MemberDataRecord.IncreaseData
            .Clear()
            .StoredValueAmount = fLastStoredValueAmount
            .GiveValueAmount = 0.0F
            .StoredScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
            .StoredSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty

            .AccTotalScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
            .AccTotalSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty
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
        End With

        With MemberInvestHistoryRecord
            ' Completion flag, date, amount, worker and note all come from the closing order
            ' header. CalcInterest runs only after these closing fields are filled.
            .Completed = 1
            .ClosedDate = Me.SalesOrderHeaderRecord.OrderDate
            .ClosedAmount = Me.SalesOrderHeaderRecord.TotalAmountDiscount
            .ClosedWorkerID = Me.SalesOrderHeaderRecord.SalesWorkerID
            .ClosedReasonNote = Me.SalesOrderHeaderRecord.OrderNote
            .CalcInterest()
        End With

        With Me.SalesOrderHeaderRecord
            .StoredValueAmount = Me.m_StoringValue
        End With
    End Sub

    Protected Overrides Sub OnCalculateFts()
        MyBase.OnCalculateFts()
    End Sub

    ''' <summary>
    ''' Left empty so closing an investment produces no employee mention.
    ''' </summary>
    Protected Overrides Sub OnCalcEmpolyeeMention()
    End Sub
    Protected Overrides Sub OnAddSpRecordsToBatchSubmit()
        Me.BatchSubmit.Add(Me.MemberInvestHistoryRecord)
    End Sub

    Public ReadOnly Property MemberInvestHistoryRecord As CMemberInvestHistoryRecord
        Get
            Return Me.m_MemberInvestHistoryRecord
        End Get
    End Property

End Class
End Namespace
