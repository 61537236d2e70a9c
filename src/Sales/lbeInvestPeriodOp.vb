' Comparison for an investment period: equal (0) or less than (1).
Imports VIPCardLibrary.Enums

Namespace Sales
Public Enum lbeInvestPeriodOp As Byte
    等于
    小于
End Enum
End Namespace
