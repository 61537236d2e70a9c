' Sort direction codes: Asc 0, Desc 1.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeSortType As Byte
    Asc
    Desc
End Enum
End Namespace
