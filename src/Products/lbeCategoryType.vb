' Product category kinds starting at 1: normal 1, count-based 2, time-based 3.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Products
Public Enum lbeCategoryType As Byte
    普通项目 = 1
    计次项目 = 2
    计时项目 = 3
End Enum
End Namespace
