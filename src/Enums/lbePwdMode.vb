' Member verification codes: card password (0) or mobile dynamic password (1).
Namespace Enums
Public Enum lbePwdMode As Byte
    会员卡密码
    手机动态密码
End Enum
End Namespace
