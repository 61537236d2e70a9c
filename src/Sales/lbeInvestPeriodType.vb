' Investment period units: day 0, month 1, year 2.
Imports VIPCardLibrary.Enums

Namespace Sales
Public Enum lbeInvestPeriodType As Byte
    天
    月
    年
End Enum
End Namespace
