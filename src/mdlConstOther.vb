' Icon key names for shop tree nodes; plain shops use the child-shop icon.
Option Strict Off
Option Explicit On
Module mdlConstOther
    Public Const C_IconParentShop As String = "ParentShop"
    Public Const C_IconUnionShop As String = "UnionShop"
    Public Const C_IconChildShop As String = "ChildShop"
    Public Const C_IconShop As String = C_IconChildShop
End Module
