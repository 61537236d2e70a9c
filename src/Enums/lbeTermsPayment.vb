' Payment method codes 0-4; Sales.lbeTermsPayment declares the same names and codes.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeTermsPayment As Byte
    MemberCard
    MoneyPay
    CreditCard
    RepaceMoneyTicket
    Union
End Enum
End Namespace
