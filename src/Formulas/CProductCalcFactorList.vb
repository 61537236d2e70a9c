Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Enums

Namespace Formulas

    ''' <summary>
    ''' The factor groups of one order line. Discount and score factors are percentages (100 leaves
    ''' the price or the points unchanged); the two commission groups only carry the commission type
    ''' and value for display and take no part in GetCalcResult.
    ''' </summary>
    Public Class CProductCalcFactorList
        Inherits MyListBase(Of CProductCalcFactor)

        Protected m_MemberGradeFt As CProductCalcFactor
        Protected m_ProductFt As CProductCalcFactor
        Protected m_BirthdayFt As CProductCalcFactor
        Protected m_ShopFt As CProductCalcFactor
        Protected m_TimeSectionFt As CProductCalcFactor
        Protected m_MemtionTypeFt As CProductCalcFactor
        Protected m_MemtionValueFt As CProductCalcFactor

        Public Sub New()
            m_MemberGradeFt = pAdd("会员等级系数", lbeCalcFactorType.ftMemberGrade)
            m_ProductFt = pAdd("产品系数", lbeCalcFactorType.ftProduct)
            m_BirthdayFt = pAdd("生日系数", lbeCalcFactorType.ftBirthday)
            m_ShopFt = pAdd("店面系数", lbeCalcFactorType.ftShop)
            m_TimeSectionFt = pAdd("时段系数", lbeCalcFactorType.ftTimeSection)
            m_MemtionTypeFt = pAdd("提成类别", lbeCalcFactorType.ftMemtionType)
            m_MemtionValueFt = pAdd("提成值", lbeCalcFactorType.ftMemtionValue)
        End Sub

        Private Function pAdd(ByVal sName As String, ByVal eType As lbeCalcFactorType) As CProductCalcFactor
            Dim oFt As New CProductCalcFactor(sName, eType)
            AddObject(oFt, -1)
            Return oFt
        End Function

        Public ReadOnly Property MemberGradeFt() As CProductCalcFactor
            Get
                Return m_MemberGradeFt
            End Get
        End Property
        Public ReadOnly Property ProductFt() As CProductCalcFactor
            Get
                Return m_ProductFt
            End Get
        End Property
        Public ReadOnly Property BirthdayFt() As CProductCalcFactor
            Get
                Return m_BirthdayFt
            End Get
        End Property
        Public ReadOnly Property ShopFt() As CProductCalcFactor
            Get
                Return m_ShopFt
            End Get
        End Property
        Public ReadOnly Property TimeSectionFt() As CProductCalcFactor
            Get
                Return m_TimeSectionFt
            End Get
        End Property
        Public ReadOnly Property MemtionTypeFt() As CProductCalcFactor
            Get
                Return m_MemtionTypeFt
            End Get
        End Property
        Public ReadOnly Property MemtionValueFt() As CProductCalcFactor
            Get
                Return m_MemtionValueFt
            End Get
        End Property

        ''' <summary>
        ''' The groups that take part in the price and points: member grade, product, birthday, shop
        ''' and time section.
        ''' </summary>
        Protected Function CalcFactors() As CProductCalcFactor()
            Return New CProductCalcFactor() {m_MemberGradeFt, m_ProductFt, m_BirthdayFt, m_ShopFt, m_TimeSectionFt}
        End Function

        ''' <summary>
        ''' 散客：不打折，不积分。Every group loses its discount, and every group counts with a zero
        ''' score, so the combined result is no discount and no points whatever was set before.
        ''' </summary>
        Public Sub ClearFactorsByFIT()
            For Each oFt As CProductCalcFactor In CalcFactors()
                oFt.AllowDiscount = lbeYesNo.否
                oFt.AllowScore = lbeYesNo.是
                oFt.ScoreFactor = 0
                oFt.SysScoreFactor = 0
            Next
        End Sub

        ''' <summary>
        ''' Combines the groups into one set of multipliers. Each group that allows a discount
        ''' multiplies the price by its percentage (grade 95 and shop 90 give 0.855); each group that
        ''' allows points multiplies the points per yuan the same way (100 = one point per yuan).
        ''' System points are 0 = none, so the allowed groups' system percentages are added up.
        ''' Groups that do not allow a part leave it unchanged.
        ''' </summary>
        Public Function GetCalcResult(ByVal oShopParameterRecord As Sales.CShopParameterTbl.CShopParameterRecord) As CProductCalcFactor
            Dim oResult As New CProductCalcFactor("CalcResult", lbeCalcFactorType.ftCalcResult)
            oResult.DiscountFactor = 1
            oResult.ScoreFactor = 1
            oResult.SysScoreFactor = 0
            For Each oFt As CProductCalcFactor In CalcFactors()
                If oFt.AllowDiscount > 0 Then oResult.DiscountFactor *= PercentToVal(oFt.DiscountFactor)
                If oFt.AllowScore > 0 Then
                    oResult.ScoreFactor *= PercentToVal(oFt.ScoreFactor)
                    oResult.SysScoreFactor += PercentToVal(oFt.SysScoreFactor)
                End If
            Next
            oResult.AllowDiscount = lbeYesNo.是
            oResult.AllowScore = lbeYesNo.是
            Return oResult
        End Function
    End Class
End Namespace
