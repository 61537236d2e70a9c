' User query scope codes: All 0, CurUserEdit 1, CurUserView 2.
Namespace Enums
Public Enum lbeUserGet As Byte
    All
    CurUserEdit
    CurUserView
End Enum
End Namespace
