' Defines the abstract per-product formula for one order line, tying together the line's detail
' record, its product and the owning header formula. The member, shop, user, core parameter and
' worker history properties all forward to the header, so every line of an order works on the same
' shared objects. The constructor validates its inputs, prepares empty mention factor lists and
' then calls LoadCalcParameters. The calculation entry points check the Allow… switches and then
' call the On… hooks that derived classes implement.
Imports VIPCardLibrary.UserLogon.USystemData
Imports VIPCardLibrary.Sales.Order
Imports VIPCardLibrary.Sales
Imports VIPCardLibrary.Sales.COrderDetailCalcDataTbl
Imports VIPCardLibrary.Products
Imports VIPCardLibrary.Products.CPackagingLineTbl
Imports VIPCardLibrary.Sales.CMemberProductInventoryTbl
Imports VIPCardLibrary.Sys
Imports VIPCardLibrary.HumanResources
Imports lbDataAccessHelper.lbnDataAccess

Namespace Formulas
    Public MustInherit Class COrderDetailFormulaBase
        Inherits CSalesFormulaBase
        Protected m_ProductRecord As Products.CProductTbl.CProductRecord = Nothing
        Private m_ProductTbl As Products.CProductTbl = Nothing
        Protected m_OrderHeaderFormula As COrderHeaderFormulaBase
        Protected m_OrderDetailCalcFactors As CProductCalcFactorList
        Protected m_OrderDetailRecord As Sales.Order.CSalesOrderDetailTbl.CSalesOrderDetailRecord = Nothing
        ''' <summary>
        ''' Holds the mention rule for this line. It is reset to Nothing whenever employee mention
        ''' is disabled.
        ''' </summary>
        Protected m_EmployeeConsumeMentionFactor As HumanResources.CEmployeeConsumeMentionTbl.CEmployeeConsumeMentionRecord
        Protected MustOverride Overrides Sub OnCalculateFts()
        Protected MustOverride Overrides Sub OnCalcEmpolyeeMention()
        Protected MustOverride Overrides Sub OnCalcIntroducerMention()

        Public MustOverride ReadOnly Property SalesWorker() As HumanResources.CWorkerTbl.CWorkerRecord


        Public MustOverride Sub LoadCalcParameters()

        Public ReadOnly Property ProductCalcFactors() As CProductCalcFactorList
            Get
                Return m_OrderDetailCalcFactors
            End Get
        End Property

        Public ReadOnly Property WorkerStoredValHistoryTbl() As HumanResources.CWorkerStoredValHistoryTbl
            Get
                ' Every line returns the header's single history table, so rows written through
                ' one line are visible to all the others.
                Return Me.OrderHeaderFormula.WorkerStoredValHistoryTbl
            End Get
        End Property

        Public Sub New(ByVal oOrderHeaderFormula As COrderHeaderFormulaBase, _
                       ByVal oOrderDetailRecord As Sales.Order.CSalesOrderDetailTbl.CSalesOrderDetailRecord, _
                        ByVal oProductRecord As Products.CProductTbl.CProductRecord)
            ' The detail record is used here before any check, so a null one fails with a null
            ' reference rather than a descriptive exception.
            MyBase.New(oOrderDetailRecord.App)
            If oOrderHeaderFormula Is Nothing Then Throw New Exception("oOrderHeaderFormula is nothing.")
            m_OrderHeaderFormula = oOrderHeaderFormula
            m_OrderDetailRecord = oOrderDetailRecord

            If oProductRecord Is Nothing Then Throw New Exception("oProductRecord is Nothing.")
            m_OrderDetailCalcFactors = New CProductCalcFactorList
            m_OrderDetailCalcFactors.MemtionTypeFt.Clear()
            m_OrderDetailCalcFactors.MemtionValueFt.Clear()
            Me.m_ProductTbl = oProductRecord.Table
            m_ProductRecord = oProductRecord
            ' This overridable call is made from the constructor. In Visual Basic the derived
            ' class's field initializers and constructor body have not run yet, so an override may
            ' rely only on the fields set above.
            Me.LoadCalcParameters()
        End Sub

        Public Function Key() As Integer
            ' The product ID is the line's identity, and the count-consume header uses the same ID
            ' to keep one formula per product.
            Return Me.ProductRecord.ProductID
        End Function

        Public ReadOnly Property ProductRecord() As VIPCardLibrary.Products.CProductTbl.CProductRecord
            Get
                Return m_ProductRecord
            End Get
        End Property

        Public ReadOnly Property OrderDetailRecord() As VIPCardLibrary.Sales.Order.CSalesOrderDetailTbl.CSalesOrderDetailRecord
            Get
                Return m_OrderDetailRecord
            End Get
        End Property

        Public ReadOnly Property OrderHeaderFormula() As VIPCardLibrary.Formulas.COrderHeaderFormulaBase
            Get
                Return m_OrderHeaderFormula
            End Get
        End Property

        Public ReadOnly Property MemberRecord() As Sales.CMemberTbl.CMemberRecord
            Get
                Return m_OrderHeaderFormula.MemberRecord
            End Get
        End Property

        Public ReadOnly Property MemberTbl() As Sales.CMemberTbl
            Get
                Return m_OrderHeaderFormula.MemberTbl
            End Get
        End Property

        Public ReadOnly Property CoreParameter() As Sys.CCoreParameterTbl.CCoreParameterRecord
            Get
                Return m_OrderHeaderFormula.CoreParameter
            End Get
        End Property

        Public ReadOnly Property UserRecord() As VIPCardLibrary.HumanResources.CUserTbl.CUserRecord
            Get
                Return Me.m_OrderHeaderFormula.UserRecord
            End Get
        End Property

        Public ReadOnly Property ShopRecord() As VIPCardLibrary.Sales.CShopTbl.CShopRecord
            Get
                Return Me.m_OrderHeaderFormula.ShopRecord
            End Get
        End Property

        Public ReadOnly Property ShopParameterRecord() As VIPCardLibrary.Sales.CShopParameterTbl.CShopParameterRecord
            Get
                Return Me.m_OrderHeaderFormula.ShopParameterRecord
            End Get
        End Property

        Public Overrides Sub CalculateFts()
            ' Introducer mention runs after the derived factor calculation, and only when
            ' AllowIntroducerFunc is set.
            Me.OnCalculateFts()
            If Me.AllowIntroducerFunc Then Me.CalcIntroducerMention()
        End Sub

        Public Overrides Sub CalcEmpolyeeMention()
            ' When employee mention is off, the cached factor is dropped.
            ' EmployeeConsumeMentionFactor then returns Nothing instead of a value left over from
            ' an earlier calculation.
            If Me.AllowEmployeeMention Then Me.OnCalcEmpolyeeMention() Else m_EmployeeConsumeMentionFactor = Nothing
        End Sub

        Public ReadOnly Property EmployeeConsumeMentionFactor() As VIPCardLibrary.HumanResources.CEmployeeConsumeMentionTbl.CEmployeeConsumeMentionRecord
            Get
                Return m_EmployeeConsumeMentionFactor
            End Get
        End Property

        ''' <summary>
        ''' This hook is empty by default, so detail lines make no member data changes unless a
        ''' derived class overrides it.
        ''' </summary>
        Protected Overrides Sub OnCalcMemberData(ByVal fLastStoredValueAmount As Single)
        End Sub
    End Class

End Namespace
