' Row flag codes: Normal 0 and Deleted 1.
Namespace Sales
Public Enum lbeRecordFlag As Byte
    Normal
    Deleted
End Enum
End Namespace
