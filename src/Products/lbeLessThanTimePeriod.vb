' A single-member Integer enum in which xx has the value 0.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Products
Public Enum lbeLessThanTimePeriod
    xx '小时
End Enum
End Namespace
