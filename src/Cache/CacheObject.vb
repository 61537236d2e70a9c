' Declares two Byte-backed table-type enumerations; the second holds only its zero default member.
Imports VIPCardLibrary.Enums

Namespace Cache
    Public Enum lbeTblTypeA As Byte
        未设定 = 0
        员工提成设置 = 1
        系统分区表 = 2
        产品相关表 = 3
        销售相关表 = 4
        采购相关表 = 5
        系统相关表 = 6
        VIP相关表 = 7
        文档相关表 = 8
    End Enum
    Public Enum lbeTblTypeB As Byte
        未设定 = 0
    End Enum

End Namespace
