'公司信息. Productname

''' <summary>
''' 公司信息
''' </summary>
Public Class CCompanyInfo
    ''' <summary>
    ''' Has no initializer; it gets its value only in the constructor.
    ''' </summary>
    Protected m_Name As String
    ''' <summary>
    ''' XX掌柜
    ''' </summary>
    Property Name() As String
        Get
            Return Me.m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
    Protected m_ShopName As String = ""
    Property ShopName() As String
        Get
            Return Me.m_ShopName
        End Get
        Set(ByVal value As String)
            m_ShopName = value
        End Set
    End Property
    Protected m_VersionText As String = "体验版"
    Property VersionText() As String
        Get
            Return Me.m_VersionText
        End Get
        Set(ByVal value As String)
            m_VersionText = value
        End Set
    End Property
    ''' <summary>
    ''' With the defaults this yields "会员管理系统 - XX旗舰店( 体验版 )"; a Nothing Name concatenates as empty.
    ''' </summary>
    Public Function GetMainFormCaption() As String
        Return Name & " - " & ShopName & "( " & VersionText & " )"
    End Function
    ''' <summary>
    ''' ShopName's "" initializer is replaced here, so a new instance never shows an empty shop
    ''' name.
    ''' </summary>
    Public Sub New()
        Me.m_Name = "会员管理系统"
        Me.m_ShopName = "XX旗舰店"
    End Sub
End Class
