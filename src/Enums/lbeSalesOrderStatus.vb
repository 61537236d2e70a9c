Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
''' <summary>
''' Sales order status codes: started 0, shipping 1, and completed jumping to 6.
''' </summary>
Public Enum lbeSalesOrderStatus As Byte
    OrderStarted  '订单开始。
    Shipping      '出货。    
    Completed = 6 ' 任务完成
End Enum
End Namespace
