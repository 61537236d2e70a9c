Namespace Enums
''' <summary>
''' Sub-type of an order, stored in Sales_SalesOrderHeader.OrderType2 (tinyint); 0 is an ordinary
''' order of its OrderType.
''' </summary>
Public Enum lbeSaleOrderType2 As Byte
    Normal = 0
    ''' <summary>店面储值调整: a shop's stored value moved to or from another shop.</summary>
    StoredValueAdjust = 1
End Enum
End Namespace
