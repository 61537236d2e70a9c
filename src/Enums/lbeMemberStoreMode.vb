' Two enums with identical members and codes 0-2: no limit, quick recharge only, rule recharge
' only.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeMemberRechargeMode As Byte
    不限
    仅限快速充值
    仅限规则充值
End Enum
Public Enum lbeMemberStoreMode As Byte
    不限
    仅限快速充值
    仅限规则充值
End Enum
End Namespace
