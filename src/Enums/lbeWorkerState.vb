' Staff availability codes: Free 0, Busy 1.
Namespace Enums
    Public Enum lbeWorkerState As Byte
        Free '空
        Busy '忙
    End Enum
End Namespace
