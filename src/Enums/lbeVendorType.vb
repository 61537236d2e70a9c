Namespace Enums
'*************************************************************************
'  Function:    lbeVendorType
'  Description: 往来类别
'*************************************************************************
Public Enum lbeVendorType As Byte
    ''' <summary>
    ''' Vendor is 0 and Customer 1; stored numbers depend on this order.
    ''' </summary>
    Vendor  '供应商
    Customer ' 客户
End Enum
End Namespace
