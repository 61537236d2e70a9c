' Byte codes telling an ordinary member (0) from a franchisee (1).
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeMemberCategory As Byte
    会员
    加盟商
End Enum
End Namespace
