' Byte codes 0-2 for decimal handling: keep decimals, round, or drop the fraction.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeDecimalSetup As Byte
    保留小数
    四舍五入
    小数取整
End Enum
End Namespace
