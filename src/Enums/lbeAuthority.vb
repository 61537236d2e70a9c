' Byte codes for permission group kinds and user kinds; user kinds skip 1, so 店铺拥有者 is 2.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Namespace Enums
Public Enum lbeGroupType As Byte
    '管理员
    gpAdmin
    '操作员
    gpOperate
    '其它
    gpOther
End Enum

Public Enum lbeUserType As Byte
    '普通用户
    普通用户
    ' 店铺拥有者
    店铺拥有者 = 2
End Enum
End Namespace
