' Sex codes as Byte: unknown 0, male 1, female 2.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeSex As Byte
    未知
    男
    女
End Enum
End Namespace
