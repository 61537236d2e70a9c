' Direction of a shop data change: Increase 0 or Decrease 1.
Namespace Enums
Public Enum lbeShopDataOpType As Byte
    Increase
    Decrease
End Enum
End Namespace
