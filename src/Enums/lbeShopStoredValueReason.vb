' Reasons for shop stored value changes, None 0 through 8; EnumCount is 9.
Namespace Enums
Public Enum lbeShopStoredValueReason As Byte
    None
    会员储值增加_本店储值减少
    会员储值扣除_本店储值增加

    运营商增加储值
    运营商扣除储值

    上级店面增加储值
    上级店面减少储值

    下级店面增加储值_本店储值减少
    下级店面减少储值_本店储值增加

    EnumCount    '枚举个数
End Enum
End Namespace
