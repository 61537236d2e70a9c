' Printer port codes: LPT1 to LPT3 are 0-2 and USB is 3.
Namespace Enums
Public Enum lbePrintPort As Byte
    LPT1
    LPT2
    LPT3
    USB
End Enum
End Namespace
