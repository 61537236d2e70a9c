Imports VIPCardLibrary.Enums

Namespace Sys.Msg
''' <summary>
''' Base of the text-message suppliers. The return codes of a send are the library's lbeMsgReturn,
''' whose member names are the texts shown to the user.
''' </summary>
Public MustInherit Class CMsgSupplierBase
    ''' <summary>
    ''' The text of a return code, e.g. 发送成功 for 1; a code outside the list reads as 其它错误.
    ''' </summary>
    Public Shared Function gGetReturnText(ByVal e As lbeMsgReturn) As String
        If Not [Enum].IsDefined(GetType(lbeMsgReturn), e) Then e = lbeMsgReturn.其它错误
        Return e.ToString()
    End Function
End Class
End Namespace
