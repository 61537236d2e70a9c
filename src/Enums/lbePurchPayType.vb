' Direction of a purchase payment entry: pay out (0) or receive (1).
Namespace Enums
Public Enum lbePurchPayType As Byte
    付款
    收款
End Enum
End Namespace
