' Product coverage: NormalProduct 0, ServiceProduct 1, or Both 2.
Namespace VIPServer.Registry
    Public Enum lbeProfessionType As Byte
        NormalProduct
        ServiceProduct
        Both
    End Enum

End Namespace
