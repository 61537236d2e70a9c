' Page orientation codes starting at 1: Portrait 1, Landscape 2; 0 is not a member.
Namespace Enums
Public Enum lbeOrientation As Byte
    Portrait = 1
    Landscape = 2
End Enum
End Namespace
