' User group kinds 0-7; codes 1-4 line up with the lbeDefaultGroupID group IDs.
Namespace Enums
Public Enum lbeUserGroupType As Byte
    普通用户
    联盟运营商
    子商盟管理员
    店面管理员
    店面收银员
    注册人 = 5
    自营拥有者 = 6
    用户创建 = 7
End Enum
End Namespace
