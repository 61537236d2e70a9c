' Validity period units as Integer: Forever 0, then Year 1 down to Day 5.
Namespace Sales
Public Enum lbeValidityType
    Forever
    Year
    Quarter
    Month
    Week
    Day
End Enum
End Namespace
