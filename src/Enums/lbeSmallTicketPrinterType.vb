' Receipt printer connection kinds: COMPrinter 0 or USBPrinter 1.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeSmallTicketPrinterType As Byte
    COMPrinter
    USBPrinter
End Enum
End Namespace
