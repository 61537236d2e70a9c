' Reserved permission group IDs as Integer; no member takes 0, so an unset value matches none of
' them.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeUserAccessRule
    企业注册人 = 1
    '进入后台时企业注册人使所在的权限组的用户组ID为10
    '为了跟普通组的权限进行区分，所以在此定义ID=1的组为企业注定人所在的权限组。
    加盟商 = 2
    '进入后台时加盟店所使用的权限组的用户组ID为11
    '为了跟普通组的权限进行区分，所以在此定义ID=2的组为加盟商所在的权限组。
    用户创建组 = 3
    '所有小于3的权限组都为预定义的系统组，不可由用户创建。所有用户创建的权限组的权限组ID都大于2
End Enum
End Namespace
