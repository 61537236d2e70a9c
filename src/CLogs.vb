''' <summary>
''' Keeps the application path given to the constructor and exposes it through the read-only AppPath
''' property; nothing else in the class changes it.
''' </summary>
Public Class CLogs
    Private m_AppPath As String = ""

    Public ReadOnly Property AppPath() As String
        Get
            Return m_AppPath
        End Get
    End Property

    Public Sub New(ByVal sAppPath As String)
        m_AppPath = sAppPath
    End Sub

    Public Sub AddLog(ByVal sLog As String)
    End Sub

    Public Sub Clear()
    End Sub

    Public Function Count() As Integer
        Return 0
    End Function
End Class
