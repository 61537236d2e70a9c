' Holds the application object passed in when it is constructed and exposes it read-only through
' App, doing nothing else with it.
Imports System.Data.SqlClient

Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities


Imports VIPCardLibrary.Sys
Imports VIPCardLibrary.Sys.Msg


Namespace Sys
Public Class CMessageManager
    Protected m_App As TCommonApplicationLib

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        m_App = oApp
    End Sub

    Public ReadOnly Property App() As TCommonApplicationLib
        Get
            Return m_App
        End Get
    End Property

End Class
End Namespace
