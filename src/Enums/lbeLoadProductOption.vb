Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Namespace Enums
'*************************************************************************
'  Function:    lbeLoadProductOption
'  Description: 用于加载产品信息时的参数设置
'*************************************************************************
Public Enum lbeLoadProductOption As Byte
    '加载产品列表
    ProductList

    '加载产品列表(用于搜索功能)
    ProductSearch

    '加载采购下单界面
    PurchOrder

    '加载采购退货
    PurchRejectOrder

    '加载所有产品(用于显示：限制次数及已消费次数)
    MemberStoreCount

    '加载所有产品(手工消费的产品)
    MemberConsume

    '加载所有产品(用于显示：进货价及SKU库存)
    PurchStockEnquiry

    '加载所有产品(库存调整)
    PurchAdjustOrder
End Enum
End Namespace
