' Sales order header table fixed to the rule-based stored-value order type.
Namespace Sales.Order

Public Class CRuleStoreValueHeaderTbl
    Inherits CSalesOrderHeaderTbl

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, True, Enums.lbeSalesOrderType.规则储值单)
    End Sub

End Class

End Namespace
