' Value mode: ByPercent 0 as a percentage, ByValue 1 as a fixed amount.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports VIPCardLibrary.Enums

Namespace HumanResources
Public Enum lbeMentionValueType As Byte
    ByPercent '按百分比计
    ByValue '按值计
End Enum
End Namespace
