' General state codes: Enabled 0, Disabled 2, with 1 unnamed, the same codes as lbeProductState.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeState As Byte
    Enabled '可用
    Disabled = 2 '不可用
End Enum
End Namespace
