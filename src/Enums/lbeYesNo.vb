Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
''' <summary>
''' 否 is 0 and 是 is 1, by declaration order.
''' </summary>
Public Enum lbeYesNo As Byte
    否
    是
    Yes = 是 : Null = 255 ' Null: not set (CCoreParameterBase marks Changed = 255)
End Enum
End Namespace
