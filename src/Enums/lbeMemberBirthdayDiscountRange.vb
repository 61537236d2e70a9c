' Byte codes 0-2 for the birthday discount window: that day, week or month.
Namespace Enums
Public Enum lbeMemberBirthdayDiscountRange As Byte
    当日
    本周
    本月
End Enum
End Namespace
