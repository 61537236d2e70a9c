' Version state as Integer: Normal 0, Disabled 1.
Namespace VIPServer.Registry
Public Enum lbeVersionState As Integer
    Normal
    Disabled
End Enum
End Namespace
