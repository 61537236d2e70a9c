' Pairs a keyword name with its text, and GetKeyWorkText wraps the text in braces, so "Name"
' becomes "{Name}". GetFuncPtr stays Nothing until a caller assigns a delegate.
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Namespace Sys.Msg

Public Class CMsgKeyWordBase
    Public KeyWordName As String = ""
    Public KeyWordText As String = ""

    Public Function GetKeyWorkText() As String
        Return "{" & Me.KeyWordText & "}"
    End Function

    Public Sub New(ByVal sKeyWordName As String, ByVal sKeyWorkText As String)
        KeyWordName = sKeyWordName
        KeyWordText = sKeyWorkText
        Me.GetFuncPtr = Nothing
    End Sub
    Public GetFuncPtr As MsgKeyWordGetDelegate

End Class

End Namespace
