' Order kinds: product sale 0, service by count 1, points for gift 2.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Sales
Public Enum lbeOrderType As Byte
    ProductConsume '产品消费
    ServiceConsume '现金消费（减次）
    ScoreChangeGift '积分兑换礼品
End Enum
End Namespace
