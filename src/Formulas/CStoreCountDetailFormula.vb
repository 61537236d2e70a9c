' Computes the employee commission for one line of a stored-count order, using the commission
' table loaded by the owning CStoreCountHeaderFormula. The worker comes from the line's
' SalesWorkerID, and the rule is found by the line's discounted amount. The rule's type and value
' are kept in ProductCalcFactors next to the MentionMoney written to the detail record.
Namespace Formulas
Public Class CStoreCountDetailFormula
    Inherits CSalesOrderDetailFormula
#Region "属性"
    ''' <summary>
    ''' Rule used in the last calculation; it is Nothing when commission is off, the line has no
    ''' worker or no rule matched.
    ''' </summary>
    Protected m_EmployeeStoreValMentionRecord As VIPCardLibrary.HumanResources.CEmployeeStoreValMentionTbl.CEmployeeStoreValMentionRecord = Nothing

#End Region

#Region "Properties"


    Public Overloads ReadOnly Property OrderHeaderFormula() As CStoreCountHeaderFormula
        Get
            ' The constructor accepts only a CStoreCountHeaderFormula, so this cast holds for
            ' every instance.
            Return CType(MyBase.m_OrderHeaderFormula, CStoreCountHeaderFormula)
        End Get
    End Property

    Public ReadOnly Property EmployeeStoreValMentionTbl() As VIPCardLibrary.HumanResources.CEmployeeStoreValMentionTbl
        Get
            Return OrderHeaderFormula.EmployeeStoreValMentionTbl
        End Get
    End Property

    Public ReadOnly Property EmployeeStoreValMentionRecord() As VIPCardLibrary.HumanResources.CEmployeeStoreValMentionTbl.CEmployeeStoreValMentionRecord
        Get
            Return Me.m_EmployeeStoreValMentionRecord
        End Get
    End Property
#End Region

    Sub New(ByVal oOrderHeaderFormula As CStoreCountHeaderFormula, _
                ByVal oOrderDetailRecord As Sales.Order.CSalesOrderDetailTbl.CSalesOrderDetailRecord, _
                ByVal oProductRecord As VIPCardLibrary.Products.CProductTbl.CProductRecord)
        MyBase.New(oOrderHeaderFormula, oOrderDetailRecord, oProductRecord)

    End Sub


    Protected Overrides Sub OnCalcEmpolyeeMention()

        ' Reset first, so a line with commission off, no worker or no rule ends with zero
        ' commission and zero factors.
        Me.OrderDetailRecord.MentionMoney = 0
        Me.ProductCalcFactors.MemtionTypeFt.DiscountFactor = 0
        Me.ProductCalcFactors.MemtionValueFt.DiscountFactor = 0

        If Me.AllowEmployeeMention = True AndAlso Me.OrderDetailRecord.SalesWorkerID > 0 Then
            Me.m_SalesWorker = Me.OrderHeaderFormula.GetSalesWorker(Me.OrderDetailRecord.SalesWorkerID)

            ' The rule is looked up by the line's discounted amount rather than by grade or
            ' position.
            Dim oFactor = Me.EmployeeStoreValMentionTbl.Find(Me.OrderDetailRecord.LineAmountDiscount)

            Me.m_EmployeeStoreValMentionRecord = oFactor
            If Not oFactor Is Nothing Then
                With Me.OrderDetailRecord
                    If oFactor.MentionType = VIPCardLibrary.HumanResources.lbeMentionValueType.ByPercent Then
                        ' A percent rule uses the line amount, so 300 at 5 gives 15. Any other
                        ' type pays per unit, so 3 units at 4 give 12.
                        .MentionMoney = .LineAmountDiscount * (oFactor.MentionValue / 100)
                    Else
                        .MentionMoney = .QtyOrdered * oFactor.MentionValue
                    End If

                    Me.ProductCalcFactors.MemtionTypeFt.DiscountFactor = oFactor.MentionType
                    Me.ProductCalcFactors.MemtionValueFt.DiscountFactor = oFactor.MentionValue
                End With
            End If

        End If

        '员工储值提成。
    End Sub

End Class
End Namespace
