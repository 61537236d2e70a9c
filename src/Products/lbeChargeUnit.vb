' Billing time units as Byte, from Hour 0 up to Year 4.
Namespace Products
Public Enum lbeChargeUnit As Byte
    Hour
    Day
    Week
    Month
    Year
End Enum
End Namespace
