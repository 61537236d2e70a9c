''' <summary>
''' Holds the application object passed to the constructor and exposes it as the common type or, by
''' cast, as the VIP card application, which the manual card-entry check reads.
''' </summary>
Public Class TAppFuncs
    Public Sub New(ByVal oApp As VIPCardLibrary.TCommonApplicationLib)
        m_App = oApp
    End Sub

    Public ReadOnly Property App() As TCommonApplicationLib
        Get
            Return m_App
        End Get
    End Property

    ''' <summary>
    ''' The cast throws if the application object is not a TVIPCardApplicationLib.
    ''' </summary>
    Public ReadOnly Property VIPCardApp() As TVIPCardApplicationLib
        Get
            Return CType(m_App, TVIPCardApplicationLib)
        End Get
    End Property

    Private m_App As TCommonApplicationLib
    '是否禁止手动输入卡号
    Public Function IsStopInputCardNoManually() As Boolean
        ' If the parameter permits manual entry, the group flag is ignored and the result is
        ' False.
        If Me.VIPCardApp.CoreParameter.OtherParams.是否允许手动输入卡号 = VIPCardLibrary.Enums.lbeYesNo.否 Then
            Return VIPCardApp.CurrentUser.CurrentGroup.StopInputCardNoManually
        End If
        Return False
    End Function
End Class
