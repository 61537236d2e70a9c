' Member account states as Byte: Enabled 0, Locked 1, Disabled 2.
Namespace Enums
Public Enum lbeMemberState As Byte
    Enabled
    Locked
    Disabled
End Enum
End Namespace
