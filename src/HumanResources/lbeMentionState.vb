' State codes: stopped 0, enabled 1, so a zero default reads as stopped.
Namespace HumanResources
Public Enum lbeMentionState As Byte
    停用
    启用
End Enum
End Namespace
