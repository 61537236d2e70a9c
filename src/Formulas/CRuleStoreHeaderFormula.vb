' Builds a stored-value top-up order from a member-grade stored-value rule. The constructor
' creates the order, loads the usable rules and prepares a new rule-history record. SetStoredRule
' then takes the chosen rule and writes its amounts into the order header, that history record and
' m_StoringValue. OnCalcMemberData copies m_StoringValue to the member's increase data, the member
' history record and the header. SetStoredRule is the only method in this class that sets the
' rule, m_StoringValue and these header amounts, so it must run before the order is calculated or
' submitted.
Namespace Formulas
Public Class CRuleStoreHeaderFormula
    Inherits CStoreValueHeaderFormula
#Region "属性"

    ''' <summary>
    ''' Rule-history row created in the constructor, filled from the chosen rule in SetStoredRule
    ''' and added to the batch in OnAddSpRecordsToBatchSubmit.
    ''' </summary>
    Private m_RuleStoreValueRecord As VIPCardLibrary.Sales.Order.CRuleStoredValHistoryTbl.CRuleStoredValHistoryRecord
    ''' <summary>
    ''' The rule passed to SetStoredRule; it stays Nothing until that method has run.
    ''' </summary>
    Private m_MemberGradeStoreValueRuleRecord As VIPCardLibrary.Sales.CMemberGradeStoreValueRuleTbl.CMemberGradeStoreValueRuleRecord

#End Region

#Region "Properties"

    Public Sub New(ByVal oApp As TVIPCardApplicationLib, _
                   ByVal oMemberRecord As VIPCardLibrary.Sales.CMemberTbl.CMemberRecord, _
                   ByVal oSalesOrderHeaderRecord As VIPCardLibrary.Sales.Order.CSalesOrderHeaderTbl.CSalesOrderHeaderRecord)
        MyBase.New(oApp, oMemberRecord, oSalesOrderHeaderRecord)
        Me.CreateOrder(oMemberRecord, oSalesOrderHeaderRecord)

        MemberGradeTbl.MemberGradeStoreValueRuleTbl.LoadCanUsedFromTbl()

        Dim oRuleStoredValHistoryTbl As New VIPCardLibrary.Sales.Order.CRuleStoredValHistoryTbl(Me.App, Me.MemberRecord, oSalesOrderHeaderRecord)
        ' The record is created in the NewAdd state, so the batch treats it as a newly added row.
        Me.m_RuleStoreValueRecord = oRuleStoredValHistoryTbl.NewRecord(lbDataAccessHelper.lbnDataAccess.lbeRecordState.NewAdd)


    End Sub

    Public Sub SetStoredRule(ByVal oMemberGradeStoreValueRuleRecord As VIPCardLibrary.Sales.CMemberGradeStoreValueRuleTbl.CMemberGradeStoreValueRuleRecord)
        ' A missing rule is rejected before any field is changed, so a failed call leaves the
        ' formula as it was.
        If oMemberGradeStoreValueRuleRecord Is Nothing Then
            Throw New Exception("oMemberGradeStoreValueRuleRecord is nothing.")
        End If

        m_MemberGradeStoreValueRuleRecord = oMemberGradeStoreValueRuleRecord

        ' The rule amount plus the rule's FirstGiveAmount becomes the amount stored on the member.
        ' TotalAmount is the rule amount plus FirstGiveAmount, and TotalAmountDiscount is the rule
        ' amount alone. For example, with 1000 and 200, TotalAmount is 1200, TotalAmountDiscount
        ' is 1000 and StoredValueAmount is 1200.
        Me.m_StoringValue = Me.MemberGradeStoreValueRuleRecord.StoredValueAmount + Me.MemberGradeStoreValueRuleRecord.FirstGiveAmount

        With Me.m_RuleStoreValueRecord
            .CopyRuleFrom(Me.MemberGradeStoreValueRuleRecord)
            ' CheckIfCompleted runs after CopyRuleFrom, so it sees the rule values just copied.
            .CheckIfCompleted()
        End With

        With Me.SalesOrderHeaderRecord
            .TotalAmount = Me.m_MemberGradeStoreValueRuleRecord.StoredValueAmount + Me.m_MemberGradeStoreValueRuleRecord.FirstGiveAmount
            .TotalAmountDiscount = Me.m_MemberGradeStoreValueRuleRecord.StoredValueAmount
            .StoredValueAmount = Me.m_StoringValue


            ' The rule's first-give scores become the order's stored scores, which
            ' OnCalcMemberData later passes on to the member and its history record.
            .StoredScoreQty = Me.m_MemberGradeStoreValueRuleRecord.FirstGiveScoreQty
            .StoredSysScoreQty = Me.m_MemberGradeStoreValueRuleRecord.FirstGiveSysScoreQty

        End With

    End Sub

#Region "重载函数"

    ''' <summary>
    ''' The stored amount comes from m_StoringValue set by SetStoredRule, not from the argument. For
    ''' example, a rule of 1000 with 200 given puts 1200 on the member, the history record and the
    ''' header. The scores come from the header.
    ''' </summary>
    Protected Overrides Sub OnCalcMemberData(ByVal fLastStoredValueAmount As Single)
        '' 设置会员对象属性值，及加入到批处理中
        fLastStoredValueAmount = Me.SalesOrderHeaderRecord.TotalAmount

        With Me.MemberRecord.MemberDataRecord.IncreaseData
            ' Clear runs before the new values are set, so nothing left from an earlier
            ' calculation is added again.
            .Clear()

            .StoredValueAmount = Me.m_StoringValue
            ' The first-give bonus is already inside m_StoringValue, so no separate give amount is
            ' recorded.
            .GiveValueAmount = 0

            .StoredScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
            .StoredSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty

            .AccTotalScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
            .AccTotalSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty

            .LastConsumedDate = Me.SalesOrderHeaderRecord.OrderDate
        End With
        With Me.MemberStoredValHistoryRecord
            ' A StoredID of zero or less is replaced with 1, so the history record always carries
            ' a positive ID.
            If Me.MemberStoredValHistoryRecord.StoredID <= 0 Then
                Me.MemberStoredValHistoryRecord.StoredID = 1
            End If
            ' The order type is cast straight to the stored-value reason, so both enums must use
            ' the same numeric values.
            .ReasonID = CType(Me.SalesOrderHeaderRecord.OrderType, Enums.lbeStoredValReasonID)

            .StoredValueAmount = Me.m_StoringValue
            .StoredScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
            .StoredSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty

            .AccTotalScoreQty = Me.SalesOrderHeaderRecord.StoredScoreQty
            .AccTotalSysScoreQty = Me.SalesOrderHeaderRecord.StoredSysScoreQty

        End With

        With Me.SalesOrderHeaderRecord
            .StoredValueAmount = Me.m_StoringValue
        End With

    End Sub

    Public ReadOnly Property MemberGradeStoreValueRuleRecord() As VIPCardLibrary.Sales.CMemberGradeStoreValueRuleTbl.CMemberGradeStoreValueRuleRecord
        Get
            Return Me.m_MemberGradeStoreValueRuleRecord
        End Get
    End Property

    Protected Overrides Sub OnAddSpRecordsToBatchSubmit()

        ' The rule-history record is added here alongside the base records, and only after that
        ' does SetUsingIfNeed run on the member.
        Me.BatchSubmit.Add(Me.RuleStoreValueRecord)

        Me.MemberRecord.SetUsingIfNeed()
    End Sub


    Public ReadOnly Property RuleStoreValueRecord() As VIPCardLibrary.Sales.Order.CRuleStoredValHistoryTbl.CRuleStoredValHistoryRecord
        Get
            Return Me.m_RuleStoreValueRecord
        End Get
    End Property

#End Region

#End Region

End Class
End Namespace
