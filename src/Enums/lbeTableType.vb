' Table kind codes: member 0, product 1, gift 2.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeTableType As Byte
    etMemberTbl
    etProductTbl
    etGiftTbl
End Enum
End Namespace
