' Supplies the branding a display needs: icons, login background images, name, phone number, URL,
' subtitle, registration account and text colours. Each public overridable accessor calls a
' matching protected hook that a subclass must implement. String accessors replace an empty hook
' result with a fixed default, and colour accessors treat Color.Transparent as "not set" and
' substitute a default colour. The application object passed to the constructor is kept for
' subclasses and callers.
Imports lbDataAccessHelper

Public MustInherit Class CAgentInfoBase
    ''' <summary>
    ''' Assigned only by the constructor and exposed read-only through App.
    ''' </summary>
    Protected m_App As TCommonApplicationLib
    Protected MustOverride Function OnLtdSmallIcon() As Icon
    Protected MustOverride Function OnLtdMidIcon() As Icon
    Protected MustOverride Function OnLtdBigIcon() As Icon
    Protected MustOverride Function OnLtdTitleIcon() As Icon
    Protected MustOverride Function OnLoginBackImage() As Image
    Protected MustOverride Function OnLoginBackInternetImg() As Image
    Protected MustOverride Function OnAgentName() As String
    Protected MustOverride Function OnAgentPhoneNo() As String
    Protected MustOverride Function OnAgentURL() As String
    Protected MustOverride Function OnAgentMidTitle() As String
    Protected MustOverride Function OnRegAccountNo() As String
    Protected MustOverride Function OnLtdURLColor() As Color
    Protected MustOverride Function OnLtdTitleColor() As Color
    Protected MustOverride Function OnLtdPhoneNoColor() As Color
    Protected MustOverride Function OnLtdMidTitleColor() As Color
    Protected MustOverride Function OnVersionName() As String
    Public MustOverride Function AgentID() As Integer
    Public MustOverride Function AllowChangeAccountNo() As Boolean

    ''' <summary>
    ''' The icon and image accessors pass the hook result through unchanged, so a Nothing from a
    ''' subclass reaches the caller as Nothing.
    ''' </summary>
    Public Overridable Function LtdSmallIcon() As Icon
        Return OnLtdSmallIcon()
    End Function
    Public Overridable Function LtdMidIcon() As Icon
        Dim icon As Icon = OnLtdMidIcon()

        Return icon
    End Function
    Public Overridable Function LtdBigIcon() As Icon
        Dim icon As Icon = OnLtdBigIcon()

        Return icon
    End Function
    Public Overridable Function LtdTitleIcon() As Icon
        Dim icon As Icon = OnLtdTitleIcon()

        Return icon
    End Function
    Public Overridable Function LoginBackImage() As Image
        Dim Img As Image = OnLoginBackImage()

        Return Img
    End Function
    Public Overridable Function LoginBackInternetImg() As Image
        Dim Img As Image = OnLoginBackInternetImg()

        Return Img
    End Function
    Public Overridable Function AgentName() As String
        Dim s As String = OnAgentName()
        ' Len returns 0 for Nothing as well as for "", so either result from the hook gives the
        ' fixed default name.
        If Len(s) > 0 Then
            Return s
        Else
            Return "云 帆 科 技"
        End If
    End Function

    Public Overridable Function AgentPhoneNo() As String
        Dim s As String = OnAgentPhoneNo()
        ' An empty or Nothing hook result comes back as "", so callers never receive Nothing from
        ' this accessor.
        If Len(s) > 0 Then
            Return s
        Else
            Return ""
        End If
    End Function
    Public Overridable Function AgentURL() As String
        Dim s As String = OnAgentURL()
        If Len(s) > 0 Then
            Return s
        Else
            Return ""
        End If
    End Function

    Public Overridable Function AgentMidTitle() As String
        Dim s As String = OnAgentMidTitle()
        If Len(s) > 0 Then
            Return s
        Else
            Return "挖掘管理您的财富！"
        End If
    End Function
    Public Overridable Function RegAccountNo() As String
        Dim s As String = OnRegAccountNo()
        ' Without a subclass value, the fixed "demoacct1" account is returned, so a registration
        ' account is never empty.
        If Len(s) > 0 Then
            Return s
        Else
            Return "demoacct1"
        End If
    End Function

    Public Overridable Function VersionName() As String
        ' Unlike the string accessors, this applies no default, so an empty or Nothing hook result
        ' is returned as it is.
        Return OnVersionName()
    End Function
    Public Overridable Function LtdTitleColor() As Color
        Dim Cr As Color = OnLtdTitleColor()
        ' Color.Equals also compares known-colour identity, so only Color.Transparent itself
        ' triggers the fallback, not any colour with alpha 0.
        If Cr.Equals(Color.Transparent) Then
            Return TVersionInfo.gLtdTitleColor
        Else
            Return Cr
        End If
    End Function

    Public Overridable Function LtdURLColor() As Color
        Dim Cr As Color = OnLtdURLColor()
        ' The URL colour falls back to the title colour default rather than to a default of its
        ' own.
        If Cr.Equals(Color.Transparent) Then
            Return TVersionInfo.gLtdTitleColor
        Else
            Return Cr
        End If
    End Function

    Public Overridable Function LtdPhoneNoColor() As Color
        Dim Cr As Color = OnLtdPhoneNoColor()
        If Cr.Equals(Color.Transparent) Then
            ' The phone number is the only colour here whose fallback is plain black.
            Return Color.Black
        Else
            Return Cr
        End If
    End Function
    Public Overridable Function LtdMidTitleColor() As Color
        Dim Cr As Color = OnLtdMidTitleColor()
        If Cr.Equals(Color.Transparent) Then
            Return TVersionInfo.gLtdTitleColor
        Else
            Return Cr
        End If
    End Function
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        m_App = oApp
    End Sub
    Public ReadOnly Property App() As TCommonApplicationLib
        Get
            Return m_App
        End Get
    End Property

End Class
