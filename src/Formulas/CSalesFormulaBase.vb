Namespace Formulas
    ''' <summary>
    ''' Root of the order formulas (header and line). It holds the application and the two licensed
    ''' switches, and fixes the calculation steps: fees first, then the introducer reward; staff
    ''' commission only when the licence allows it.
    ''' </summary>
    Public MustInherit Class CSalesFormulaBase
        Private m_App As TCommonApplicationLib

        Public Sub New(ByVal oApp As TCommonApplicationLib)
            If oApp Is Nothing Then Throw New Exception("oApp is nothing.")
            m_App = oApp
        End Sub

        Public ReadOnly Property App() As TCommonApplicationLib
            Get
                Return m_App
            End Get
        End Property

        ''' <summary>
        ''' 是否允许员工提成：由注册信息中的功能开关决定，没有注册信息时不允许。
        ''' </summary>
        Public ReadOnly Property AllowEmployeeMention() As Boolean
            Get
                Return Not m_App.RegistryInfo Is Nothing AndAlso m_App.RegistryInfo.AllowEmployeeMention > 0
            End Get
        End Property

        ''' <summary>
        ''' 是否开通会员推荐功能：由注册信息中的功能开关决定，没有注册信息时不允许。
        ''' </summary>
        Public ReadOnly Property AllowIntroducerFunc() As Boolean
            Get
                Return Not m_App.RegistryInfo Is Nothing AndAlso m_App.RegistryInfo.AllowIntroducerFunc > 0
            End Get
        End Property

        ''' <summary>
        ''' 计算金额、积分，然后（允许时）计算推荐人奖励。
        ''' </summary>
        Public Overridable Sub CalculateFts()
            Me.OnCalculateFts()
            If Me.AllowIntroducerFunc Then Me.CalcIntroducerMention()
        End Sub

        Public Overridable Sub CalcEmpolyeeMention()
            If Me.AllowEmployeeMention Then Me.OnCalcEmpolyeeMention()
        End Sub

        Public Sub CalcIntroducerMention()
            If Me.AllowIntroducerFunc Then Me.OnCalcIntroducerMention()
        End Sub

        Protected MustOverride Sub OnCalculateFts()
        Protected MustOverride Sub OnCalcEmpolyeeMention()
        Protected MustOverride Sub OnCalcIntroducerMention()
        ''' <summary>
        ''' 根据账单结果设置会员的增加数据及储值历史记录；fLastStoredValueAmount 为结账时输入的储值金额。
        ''' </summary>
        Protected MustOverride Sub OnCalcMemberData(ByVal fLastStoredValueAmount As Single)
    End Class
End Namespace
