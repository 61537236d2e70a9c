' Sales order header table fixed to the quick stored-value and score order type.
Imports VIPCardLibrary.Enums

Namespace Sales.Order

Public Class CQuickStoreValueHeaderTbl
    Inherits CSalesOrderHeaderTbl

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, True, lbeSalesOrderType.快速储值积分)
    End Sub

End Class

End Namespace
