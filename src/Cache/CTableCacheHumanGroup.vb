' Defines two table cache groups for a cache manager: one named "Human" and a nested one named
' "Partition". Each constructor registers a fixed list of table names, creating one CTableCache
' per table and adding it to the group. It then passes the group to the manager's
' F_SetGroupTblTypes with a pair of table-type enum values. Neither group builds tables on demand,
' because CreateTableByName returns Nothing for every name.
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess

Namespace Cache
Public Class CTableCacheHumanGroup
    Inherits TTableCacheGroupBase

#Region "Construct"
    Public Sub New( _
    ByVal oTableCacheManager As TTableCacheManagerBase)
        MyBase.New(oTableCacheManager, "Human")
        Dim oTableCache As TTableCacheBase

        ' One variable is reused for each table cache, and each instance is added to the group
        ' before the variable is reassigned.
        oTableCache = New CTableCache(Me, "Human_EmployeeCntCsmMention", True, True)
        Me.Add(oTableCache)
        oTableCache = New CTableCache(Me, "Human_EmployeeConsumeMention", True, True)
        Me.Add(oTableCache)

        oTableCache = New CTableCache(Me, "Human_EmployeeSaleCardMention", True, True)
        Me.Add(oTableCache)
        oTableCache = New CTableCache(Me, "Human_EmployeeStoredValHistory", True, True)
        Me.Add(oTableCache)
        oTableCache = New CTableCache(Me, "Human_EmployeeStoreValMention", True, True)
        Me.Add(oTableCache)

        oTableCache = New CTableCache(Me, "Human_WKType", True, True)
        Me.Add(oTableCache)
        oTableCache = New CTableCache(Me, "Human_Worker", True, True)
        Me.Add(oTableCache)

        ' This runs after every Add, so the group is fully populated when it is passed in. The
        ' cast throws InvalidCastException if the manager is not a CTableCacheManager.
        CType(Me.TableCacheManager, CTableCacheManager).F_SetGroupTblTypes(Me, lbeTblTypeA.员工提成设置, lbeTblTypeB.未设定)
    End Sub


#End Region

#Region "AutoCreateTables"
    Public Overrides Function CreateTableByName( _
    ByVal oApp As lbDataAccessHelper.TApplicationBase, _
    ByVal sTableName As String) As TTableBase

        ' Returns Nothing regardless of oApp or sTableName, so no table is ever created through
        ' this group.
        Return Nothing
    End Function

#End Region
#Region "Partition"
    Public Class CTableCachePartitionGroup
        Inherits TTableCacheGroupBase
#Region "Construct"
        Public Sub New( _
 ByVal oTableCacheManager As TTableCacheManagerBase)
            MyBase.New(oTableCacheManager, "Partition")
            Dim oTableCache As TTableCacheBase

            ' Human_EmployeeStoredValHistory is also registered in the enclosing Human group, so
            ' the same table name belongs to both groups, each with its own CTableCache.
            oTableCache = New CTableCache(Me, "Human_EmployeeStoredValHistory", True, True)
            Me.Add(oTableCache)
            oTableCache = New CTableCache(Me, "Sales_MemberStoredValHistory", True, True)
            Me.Add(oTableCache)
            oTableCache = New CTableCache(Me, "Sales_SalesOrderHeader", True, True)
            Me.Add(oTableCache)
            oTableCache = New CTableCache(Me, "Sales_SalesOrderDetail", True, True)
            Me.Add(oTableCache)
            oTableCache = New CTableCache(Me, "Prod_Product", True, True)
            Me.Add(oTableCache)
            oTableCache = New CTableCache(Me, "Prod_ProductInventory", True, True)
            Me.Add(oTableCache)
            oTableCache = New CTableCache(Me, "Sales_Member", True, True)
            Me.Add(oTableCache)
            oTableCache = New CTableCache(Me, "Sales_MemberData", True, True)
            Me.Add(oTableCache)

            CType(Me.TableCacheManager, CTableCacheManager).F_SetGroupTblTypes(Me, lbeTblTypeA.系统分区表, lbeTblTypeB.未设定)
        End Sub

#End Region

#Region "AutoCreateTables"
        Public Overrides Function CreateTableByName( _
        ByVal oApp As lbDataAccessHelper.TApplicationBase, _
        ByVal sTableName As String) As TTableBase

            Return Nothing
        End Function

#End Region

    End Class
#End Region


End Class
End Namespace
