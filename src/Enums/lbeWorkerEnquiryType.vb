' Staff list filter: all 0, sales staff 1, purchasing staff 2.
Namespace Enums
Public Enum lbeWorkerEnquiryType As Byte
    AllWorker
    SalesWorker '可销售的员工
    PurchaseWorker '可采购的员工
End Enum
End Namespace
