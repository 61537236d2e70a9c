' Deduction actions: deduct value 0, deduct points 1, clear value 2, clear points 3.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Sales
Public Enum lbeMgFeeDeductAction As Byte
    扣除储值
    扣除积分
    储值清零
    积分清零
End Enum
End Namespace
