' Withdrawal source as Integer: points 0, stored value 1.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Sales.Order
Public Enum lbeGetMoneyType As Integer
    积分提现
    储值提现
End Enum
End Namespace
