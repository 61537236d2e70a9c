' Byte codes selecting between the mm55 (0) and mm58 (1) printer types.
Namespace Enums
Public Enum lbeDJPrinterType As Byte
    mm55
    mm58
End Enum
End Namespace
