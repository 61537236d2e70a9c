' Adapts the sales-order detail formula to count-consume orders. It gives typed access to the
' count-consume header formula and to the employee mention table that header loads.
Imports VIPCardLibrary.Sales.Order
Imports VIPCardLibrary.Products
Imports VIPCardLibrary.HumanResources

Namespace Formulas
    Public Class CCountConsumeDetailFormula
        Inherits CSalesOrderDetailFormula

        Public Sub New(ByVal oOrderHeaderFormula As CCountConsumeHeaderFormula, _
                       ByVal oOrderDetailRecord As CSalesOrderDetailTbl.CSalesOrderDetailRecord, _
                       ByVal oProductRecord As CProductTbl.CProductRecord)
            MyBase.New(oOrderHeaderFormula, oOrderDetailRecord, oProductRecord)
        End Sub

        ''' <summary>
        ''' Hides the base property with the derived header type. The cast holds while the field
        ''' keeps the header passed in, and the constructor only accepts a
        ''' CCountConsumeHeaderFormula.
        ''' </summary>
        Public Shadows ReadOnly Property OrderHeaderFormula() As CCountConsumeHeaderFormula
            Get
                Return CType(m_OrderHeaderFormula, CCountConsumeHeaderFormula)
            End Get
        End Property

        Public ReadOnly Property EmployeeCountConsumeMentionTbl() As CEmployeeCountConsumeMentionTbl
            Get
                Return CType(m_OrderHeaderFormula, CCountConsumeHeaderFormula).EmployeeCountConsumeMentionTbl
            End Get
        End Property

        Protected Overrides Sub OnCalcEmpolyeeMention()
            MyBase.OnCalcEmpolyeeMention()
        End Sub
    End Class
End Namespace
