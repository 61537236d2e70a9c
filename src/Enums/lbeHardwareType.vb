' Peripheral kinds with fixed codes: receipt printer 0, customer display 1.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeHardwareType As Byte
    '小票打印机
    小票打印机 = 0

    '顾客显示屏
    顾客显示屏 = 1

End Enum
End Namespace
