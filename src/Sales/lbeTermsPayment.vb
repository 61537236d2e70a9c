' Payment method codes 0-4, identical to Enums.lbeTermsPayment but a separate type.
Namespace Sales
Public Enum lbeTermsPayment As Byte
    MemberCard
    MoneyPay
    CreditCard
    RepaceMoneyTicket
    Union
End Enum
End Namespace
