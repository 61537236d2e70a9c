Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Namespace Enums
''' <summary>
''' Stored as Byte, so the members take the values 0, 1 and 2 in order.
''' </summary>
Public Enum lbeProductViewMode As Byte
    ListAll
    ListServiceProduct
    ListNonServiceProduct
End Enum
End Namespace
