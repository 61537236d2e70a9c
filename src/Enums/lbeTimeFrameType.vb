' Recurrence codes for a time frame: a specific date, or every year, month or week.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeTimeFrameType As Byte
    SpecialDate
    EveryYear
    EveryMonth
    EveryWeek
End Enum
End Namespace
