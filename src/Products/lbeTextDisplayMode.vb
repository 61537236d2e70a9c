' Product text display codes: 0-2 declared in order, Normal repeats 0, ShowPrice and PurchasePrice
' repeat 1, ShowStdCost 3, ProductSalePrice 4.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Products
Public Enum lbeTextDisplayMode As Byte
    ShowSalesPrice
    ShowPurchasePrice
    ShopInventoryQty '店面库存
    Normal = ShowSalesPrice : ShowPrice = ShowPurchasePrice : PurchasePrice = ShowPurchasePrice : ShowStdCost = 3 : ProductSalePrice = 4
End Enum
End Namespace
