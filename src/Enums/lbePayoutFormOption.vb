' Chooses the full (0) or compact (1) payment screen layout.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbePayoutFormOption As Byte
    普通支付界面
    简洁支付界面
End Enum
End Namespace
