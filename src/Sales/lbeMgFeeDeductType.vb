' Deduction schedule: once 0, then daily, weekly, monthly, yearly as 1-4.
Namespace Sales
Public Enum lbeMgFeeDeductType As Byte
    一次性
    每天
    每周
    每月
    每年
End Enum
End Namespace
