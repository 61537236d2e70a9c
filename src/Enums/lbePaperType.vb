' Paper type codes 0-6, with ptNone 0 and ptCustom 1 before the standard sizes.
Namespace Enums
Public Enum lbePaperType As Byte
    ptNone
    ptCustom
    ptA3
    ptA3Transverse
    ptA4
    ptA5
    ptLetter
End Enum
End Namespace
