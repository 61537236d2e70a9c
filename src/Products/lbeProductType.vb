' Product kinds: Normal 0, ProductSet 1, and OnlyEnquiryAll 2.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Products
Public Enum lbeProductType As Byte
    Normal
    ProductSet
    OnlyEnquiryAll
End Enum
End Namespace
