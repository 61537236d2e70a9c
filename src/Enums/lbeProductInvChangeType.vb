Namespace Enums
''' <summary>
''' Purchase is 0, so an unset Byte value reads as Purchase.
''' </summary>
Public Enum lbeProductInvChangeType As Byte
    Purchase    ' 手工采购
    PurchaseRejected  '采购退货
    Sales           ' 卖出
    SalesRejected   ' 卖出退货
    AdjustQty       ' 调整库存
End Enum
End Namespace
