' User search filter: system-created (0) or user-created (1) entries.
Namespace Enums
Public Enum lbeUserSearchType As Byte
    SystemCreated
    UserCreated
End Enum
End Namespace
