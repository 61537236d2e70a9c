' Purchase document kinds 0-3: purchase, return, and stock adjustment in and out.
Namespace Enums
Public Enum lbePurchOrderType As Byte
    PurchaseOrder
    RejectedOrder
    AdjustInOrder
    AdjustOutOrder
End Enum
End Namespace
