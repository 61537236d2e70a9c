' Member filter codes: All 0 means no restriction, then walk-in 1, member 2.
Namespace Enums
Public Enum lbeMemberType As Byte
    All    '不限制
    散客
    会员
End Enum
End Namespace
