Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess

Namespace Cache
''' <summary>
''' The library's cache manager: the groups built with it register themselves here and have their
''' tables tagged with the library's table kinds.
''' </summary>
Public Class CTableCacheManager
    Inherits TTableCacheManagerBase

    ''' <summary>
    ''' Stamps every table cache of the group with the two kinds (read back as CTableCache.TblTypeA
    ''' and TblTypeB), so the tables registered before this call carry them.
    ''' </summary>
    Public Sub F_SetGroupTblTypes(ByVal oGroup As TTableCacheGroupBase, ByVal eTblTypeA As lbeTblTypeA, ByVal eTblTypeB As lbeTblTypeB)
        For i As Integer = 0 To oGroup.Count - 1
            oGroup(i).SetTblTypes(eTblTypeA, eTblTypeB)
        Next
    End Sub
End Class

''' <summary>
''' The framework's cache group base under the name the core group (CTableCacheMustGroup) uses.
''' </summary>
Public MustInherit Class CTableCacheGroupBase
    Inherits TTableCacheGroupBase
    Public Sub New(ByVal oTableCacheManager As TTableCacheManagerBase, ByVal sGroupName As String)
        MyBase.New(oTableCacheManager, sGroupName)
    End Sub
End Class
End Namespace
