' Holds an order's list of calculation factors, seeded at construction with one whole-order factor
' that WholeOrderFt exposes. GetCalcResult builds a separate result factor and does not read that
' list.
Imports lbDataAccessHelper.lbnUtilities

Namespace Formulas

    Public Class COrderHeaderCalcFactors
        Inherits MyListBase(Of CProductCalcFactor)

        ''' <summary>
        ''' Set once in the constructor and never reassigned in this class.
        ''' </summary>
        Protected m_WholeOrderFt As CProductCalcFactor

        Public Sub New()
            m_WholeOrderFt = New CProductCalcFactor("整单规则系数", lbeCalcFactorType.ftWholeOrder)
            AddObject(m_WholeOrderFt, -1)
        End Sub
        Public ReadOnly Property WholeOrderFt() As CProductCalcFactor
            Get
                Return Me.m_WholeOrderFt
            End Get
        End Property
        ''' <summary>
        ''' Overridable so a subclass can compute real values.
        ''' </summary>
        Public Overridable Function GetCalcResult(ByVal oShopParameterRecord As Sales.CShopParameterTbl.CShopParameterRecord) As CProductCalcFactor
            With oShopParameterRecord
                Dim DiscountFactor As Single
                Dim ScoreFactor As Single

                ' Each call returns a new factor with discount and score factors of 1 and system
                ' score factor 0, whatever the shop record holds.
                DiscountFactor = 1
                ScoreFactor = 1
                Dim oFt As New CProductCalcFactor("CalcResult", lbeCalcFactorType.ftCalcResult)
                oFt.DiscountFactor = DiscountFactor
                oFt.ScoreFactor = ScoreFactor
                oFt.SysScoreFactor = 0
                Return oFt
            End With
        End Function
    End Class
End Namespace
