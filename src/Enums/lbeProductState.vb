' Product state codes: Enabled 0, Disabled 2; the value 1 has no name.
Namespace Enums
Public Enum lbeProductState As Byte
    Enabled '可用
    Disabled = 2 '不可用
End Enum
End Namespace
