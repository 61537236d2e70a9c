' Message template kinds starting at 1: normal 1, member 2, system 3.
Namespace Sys.Msg
Public Enum lbeMsgTemplateType As Byte
    NormalTemplate = 1
    MemberTemplate
    SysTemplate
End Enum
End Namespace
