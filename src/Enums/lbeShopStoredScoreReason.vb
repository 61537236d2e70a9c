' Reasons for shop point balance changes, None 0 through 8; EnumCount is 9.
Namespace Enums
Public Enum lbeShopStoredScoreReason As Byte
    None
    会员积分增加_本店积分减少
    会员积分扣除_本店积分增加

    总店增加积分
    总店扣除积分

    上级店面增加积分
    上级店面减少积分

    下级店面增加积分_本店积分减少
    下级店面减少积分_本店积分增加

    EnumCount    '枚举个数
End Enum
End Namespace
