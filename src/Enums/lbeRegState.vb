Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
''' <summary>
''' Registration states as Integer 0-4: new, normal, expired, expired and stopped, disabled.
''' </summary>
Public Enum lbeRegState As Integer
    新建
    正常
    到期
    到期停用
    禁用
End Enum
End Namespace
