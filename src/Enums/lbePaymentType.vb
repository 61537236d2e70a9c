' Payment entry codes: income kinds take 0-4, payout kinds restart at 11 and 12.
Namespace Enums
Public Enum lbePaymentType As Byte
    '收入部分
    StoredValIncome
    CashIncome
    BankCardIncome
    ReplaceMoneyIncome
    OtherIncome

    '支出部分
    StoredValPayout = 11
    CashPayout

End Enum
End Namespace
