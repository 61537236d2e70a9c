' Reasons for shop SMS count changes, None 0 through 6; EnumCount is 7.
Namespace Enums
Public Enum lbeShopStoredMsgReason As Byte
    None
    总店增加短信
    总店减少短信
    上级店面增加短信
    上级店面减少短信
    下级店面增加短信_本店短信减少
    下级店面减少短信_本店短信增加
    EnumCount    '枚举个数
End Enum
End Namespace
