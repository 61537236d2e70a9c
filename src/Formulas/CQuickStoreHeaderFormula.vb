' Prepares a stored-value order header for quick operations on a member card. These operations are
' a top-up under a member-grade quick-store rule, or a direct add or deduct of score or stored
' value. The constructor builds the order through the base class and loads the grade's quick-store
' rules. Callers then invoke one of the public methods, and each writes its figures straight into
' the shared sales order header record.
Imports lbDataAccessHelper.lbnUtilities
Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sales
Imports VIPCardLibrary.Sales.Order
Imports VIPCardLibrary.Formulas.CTriggerRuleTbl
Imports VIPCardLibrary.Formulas
Imports VIPCardLibrary.Sales.CShopParamOrderRuleTbl

Namespace Formulas
Public Class CQuickStoreHeaderFormula : Inherits CStoreValueHeaderFormula
    ''' <summary>
    ''' Rule passed to the last SetStoredRule call; Nothing means no bonus percent is applied.
    ''' </summary>
    Private m_QuickStoreValueRecord As CMemberGradeQuickStoreValueTbl.CMemberGradeQuickStoreValueRecord

    Public ReadOnly Property QuickStoreValueRecord() As CMemberGradeQuickStoreValueTbl.CMemberGradeQuickStoreValueRecord
        Get
            Return Me.m_QuickStoreValueRecord
        End Get
    End Property

    Public Sub New(ByVal oApp As TVIPCardApplicationLib, ByVal oMemberRecord As CMemberTbl.CMemberRecord, ByVal oSalesOrderHeaderRecord As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord)
        MyBase.New(oApp, oMemberRecord, oSalesOrderHeaderRecord)
        Me.CreateOrder(oMemberRecord, oSalesOrderHeaderRecord)
        ' Loads the member grade's quick-store rule table before any rule record is chosen for
        ' SetStoredRule.
        Me.MemberGradeTbl.MemberGradeQuickStoreValueTbl.LoadCanUsedFromTbl()
    End Sub

    Public Sub SetStoredRule(ByVal fStoringValue As Single, ByVal oQuickStoreValueRecord As CMemberGradeQuickStoreValueTbl.CMemberGradeQuickStoreValueRecord)
        Me.m_QuickStoreValueRecord = oQuickStoreValueRecord
        Me.m_StoringValue = fStoringValue

        Dim fGivePercent As Single = 0.0F
        If Me.QuickStoreValueRecord Is Nothing Then
            fGivePercent = 0.0F
        Else
            fGivePercent = Me.QuickStoreValueRecord.GivePercent
        End If

        '实收款项
        Me.SalesOrderHeaderRecord.TotalAmountDiscount = fStoringValue

        ' Stored amount is the paid amount plus the rule's bonus. With 100 paid and a GivePercent
        ' of 10 that PercentToVal maps to 0.1, 110 is stored and TotalAmount follows it, while
        ' TotalAmountDiscount stays at 100.
        Me.SalesOrderHeaderRecord.StoredValueAmount = fStoringValue + fStoringValue * PercentToVal(fGivePercent) '充值金额
        Me.SalesOrderHeaderRecord.TotalAmount = Me.SalesOrderHeaderRecord.StoredValueAmount
    End Sub

    '直接加（正值）积分
    Public Sub QuickAddScoreQty(fScoreQty As Single)
        Me.ClearCalcResults()
        With Me.SalesOrderHeaderRecord
            .StoredScoreQty = Math.Abs(fScoreQty)
        End With
    End Sub

    Public Sub QuickDeductScoreQty(fScoreQty As Single)
        Me.ClearCalcResults()
        With Me.SalesOrderHeaderRecord
            ' Math.Abs makes this a deduction whatever sign is passed, so 5 and -5 both deduct 5.
            .StoredScoreQty = -Math.Abs(fScoreQty)
        End With
    End Sub

    Public Sub QuickDeductStoredValue(fDeductValue As Single)
        Me.ClearCalcResults()
        With Me.SalesOrderHeaderRecord
            ' The deduction goes into the paid and total amounts as a negative number;
            ' StoredValueAmount is not set here.
            .TotalAmountDiscount = -Math.Abs(fDeductValue)
            .TotalAmount = .TotalAmountDiscount
        End With
    End Sub

End Class
End Namespace
