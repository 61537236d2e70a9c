' Holds one named set of discount and score factors, with a factor type fixed at construction.
' InitValues restores the 100/100/0 defaults and resets both allow flags to 0. Clear zeroes only
' the three factors, and GetPrintLine formats the name with two of them.
Imports lbDataAccessHelper.lbnUtilities

Namespace Formulas

    Public Class CProductCalcFactor
        ''' <summary>
        ''' The only constructor overwrites this default, so every instance takes the type passed
        ''' in.
        ''' </summary>
        Private m_CalcFactorType As lbeCalcFactorType = lbeCalcFactorType.ftMemberGrade

        Public Name As String = ""
        Public DiscountFactor As Single = 100
        Public ScoreFactor As Single = 100
        Public SysScoreFactor As Single = 0 '100是表示原來的積分,0表示無積分..
        Public AllowDiscount As Byte = 0
        Public AllowScore As Byte = 0
        Public Note As String = ""

        Public Spare3 As Single = 0
        Public Spare4 As Single = 0
        Public Sub New(ByVal sName As String, ByVal eCalcFactorType As lbeCalcFactorType)
            Name = sName
            m_CalcFactorType = eCalcFactorType
        End Sub

        Public ReadOnly Property CalcFactorType() As lbeCalcFactorType
            Get
                Return Me.m_CalcFactorType
            End Get
        End Property
        Public Sub InitValues()
            AllowDiscount = 0
            AllowScore = 0
            DiscountFactor = 100
            ScoreFactor = 100
            SysScoreFactor = 0
        End Sub
        ''' <summary>
        ''' Unlike InitValues, this leaves AllowDiscount and AllowScore unchanged.
        ''' </summary>
        Public Sub Clear()
            DiscountFactor = 0
            ScoreFactor = 0
            SysScoreFactor = 0
        End Sub
        ''' <summary>
        ''' For example, Name "A" with factors 100 and 95 gives "A :|100|95"; SysScoreFactor is not
        ''' printed.
        ''' </summary>
        Public Function GetPrintLine() As String
            Return Name & " :|" & DiscountFactor & "|" & ScoreFactor
        End Function
    End Class
End Namespace
