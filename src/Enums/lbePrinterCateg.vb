' Printer category codes starting at 1 with NormalPrinter, up to UmlChartPrinter at 5.
Namespace Enums
Public Enum lbePrinterCateg As Byte
    NormalPrinter = 1
    SmallTicket '小票
    PurchOrderPrinter
    SalesOrderPrinter
    UmlChartPrinter
End Enum
End Namespace
