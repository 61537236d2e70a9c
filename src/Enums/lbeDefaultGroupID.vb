' Fixed IDs 1-4 of the built-in back-office groups; DefaultGroupCount is 5, one past the last ID,
' so no group has ID 0.
Namespace Enums
'*************************************************************************
'  Function:    lbeDefaultGroupID
'  Description: 后台默认的几个组
'*************************************************************************
Public Enum lbeDefaultGroupID As Byte
    联盟运营商 = 1
    子商盟管理员 = 2
    店面管理员 = 3
    店面收银员 = 4
    DefaultGroupCount = 5
End Enum
End Namespace
