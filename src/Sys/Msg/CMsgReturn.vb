' Holds the result of sending a message: any return value, a status that starts at the success
' member, and an optional phone-number array.
Option Strict Off
Option Explicit On
Imports VIPCardLibrary.Enums
Imports System.Data.SqlClient
Imports VIPCardLibrary.Cls

Namespace Sys.Msg
    Public Class CMsgReturn
        Public ReturnValue As Object = Nothing
        Public MsgReturn As lbeMsgReturn = lbeMsgReturn.发送成功

        Public PhoneNoArray As String() = Nothing

        Public Function GetReturnText() As String
            ' The display text is looked up from whatever status MsgReturn holds at call time.
            Return CMsgSupplierBase.gGetReturnText(Me.MsgReturn)
        End Function

        Public Sub New(ByVal vReturnVal As Object, ByVal eMsgReturn As lbeMsgReturn)
            Me.ReturnValue = vReturnVal
            Me.MsgReturn = eMsgReturn
        End Sub

        Public Sub New()
        End Sub
    End Class

End Namespace
