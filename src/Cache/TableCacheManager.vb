' Sets up three table-cache groups for product, purchase and VIP tables, each attached to a
' table-cache manager. Each constructor first passes the manager and a group name to the base
' class. It then registers one CTableCache per table name through Add. Finally it casts
' TableCacheManager to CTableCacheManager and calls F_SetGroupTblTypes to give the whole group a
' table category. That call comes after every Add in its constructor, and CreateTableByName
' returns Nothing in all three groups.
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess

Namespace Cache
''' <summary>
''' Holds the nineteen Prod_ tables; every name starts with the group name "Prod" given to the base
''' constructor.
''' </summary>
Public Class CTableCacheProdGroup
    Inherits TTableCacheGroupBase

#Region "构造函数"
    ''' <summary>
    ''' 构造函数
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal oTableCacheManager As TTableCacheManagerBase)
        ' The cast at the end of this constructor throws InvalidCastException if TableCacheManager
        ' is not a CTableCacheManager, so this group can only be built on that manager type.
        MyBase.New(oTableCacheManager, "Prod")

        '增加表缓冲
        Add(New CTableCache(Me, "Prod_Gift", True, False))    '注意⊙是否允许并发
        ' Each Add registers one table by its exact name, and every table in this group gets the
        ' same flag pair, True then False.
        Add(New CTableCache(Me, "Prod_GiftCategory", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Prod_MemberGiftQty", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Prod_MemberProductQty", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Prod_Product", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Prod_ProductCategory", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Prod_ProductCategoryShop", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Prod_ProductCostHistory", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Prod_ProductDocument", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Prod_ProductInventory", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Prod_ProductMention", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Prod_ProductOverTimeRule", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Prod_ProductParam", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Prod_ProductSalePriceHistory", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Prod_ProductSetProduct", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Prod_ProductSetShop", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Prod_SubProduct", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Prod_SubProductInventory", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Prod_Unit", True, False))    '注意⊙是否允许并发


        '设置所有表类型
        CType(TableCacheManager, CTableCacheManager).F_SetGroupTblTypes(Me, lbeTblTypeA.产品相关表, lbeTblTypeB.未设定)   '注意⊙
    End Sub
#End Region


#Region "创建指定名称的表个体"
    ''' <summary>
    ''' 创建指定名称的表个体
    ''' </summary>
    Public Overrides Function CreateTableByName(ByVal oApp As TApplicationBase, ByVal sTableName As String) As TTableBase
        ' Returns Nothing whatever oApp and sTableName are, so a caller asking this group for a
        ' table object by name always gets Nothing back.
        Return Nothing     '注意⊙一定要写
    End Function
#End Region

End Class

''' <summary>
''' Holds the five Purch_ tables under the group name "Purch".
''' </summary>
Public Class CTableCachePurchGroup
    Inherits TTableCacheGroupBase

#Region "构造函数"
    ''' <summary>
    ''' 构造函数
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal oTableCacheManager As TTableCacheManagerBase)
        ' Built the same way as the product group; the same cast to CTableCacheManager is needed.
        MyBase.New(oTableCacheManager, "Purch")

        '增加表缓冲
        Add(New CTableCache(Me, "Purch_OrderDetail", True, False))    '注意⊙是否允许并发
        ' Same True, False flag pair as every other registration in this file.
        Add(New CTableCache(Me, "Purch_OrderHeader", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Purch_Pay", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Purch_ProductVendor", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "Purch_Vendor", True, False))    '注意⊙是否允许并发


        '设置所有表类型
        CType(TableCacheManager, CTableCacheManager).F_SetGroupTblTypes(Me, lbeTblTypeA.采购相关表, lbeTblTypeB.未设定)   '注意⊙
    End Sub
#End Region


#Region "创建指定名称的表个体"
    ''' <summary>
    ''' 创建指定名称的表个体
    ''' </summary>
    Public Overrides Function CreateTableByName(ByVal oApp As TApplicationBase, ByVal sTableName As String) As TTableBase
        ' As in the product group, no table is created for any name.
        Return Nothing     '注意⊙一定要写
    End Function
#End Region

End Class

''' <summary>
''' Holds the twelve VIP_ tables under the group name "VIP".
''' </summary>
Public Class CTableCacheVIPGroup
    Inherits TTableCacheGroupBase

#Region "构造函数"
    ''' <summary>
    ''' 构造函数
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal oTableCacheManager As TTableCacheManagerBase)
        ' The same cast to CTableCacheManager runs at the end of this constructor.
        MyBase.New(oTableCacheManager, "VIP")

        '增加表缓冲
        Add(New CTableCache(Me, "VIP_Agent", True, False))   '注意⊙是否允许并发
        ' Each VIP table is registered with the same True, False pair.
        Add(New CTableCache(Me, "VIP_AuthorizeCode", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "VIP_ClientProfession", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "VIP_CoreParameter", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "VIP_Grid_Control", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "VIP_GroupNavigates", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "VIP_ProgramObject", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "VIP_Registry", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "VIP_TimeFrame_Product", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "VIP_UGroup", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "VIP_Users", True, False))    '注意⊙是否允许并发
        Add(New CTableCache(Me, "VIP_UsersData", True, False))    '注意⊙是否允许并发


        '设置所有表类型
        CType(TableCacheManager, CTableCacheManager).F_SetGroupTblTypes(Me, lbeTblTypeA.采购相关表, lbeTblTypeB.未设定)   '注意⊙
    End Sub
#End Region


#Region "创建指定名称的表个体"
    ''' <summary>
    ''' 创建指定名称的表个体
    ''' </summary>
    Public Overrides Function CreateTableByName(ByVal oApp As TApplicationBase, ByVal sTableName As String) As TTableBase
        ' Returns Nothing for every table name, like the other two groups.
        Return Nothing     '注意⊙一定要写
    End Function
#End Region

End Class
End Namespace
