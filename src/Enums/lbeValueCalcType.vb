' Calculation mode as Integer: ByPercent 0, ByValue 1; ByIntegerUnit is another name for 1.
Namespace Enums
Public Enum lbeValueCalcType
    ByPercent
    ByValue
    ByIntegerUnit = ByValue
End Enum
End Namespace
