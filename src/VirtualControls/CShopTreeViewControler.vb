Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnDragTree

Namespace VirtualControls
''' <summary>
''' Shop tree: every shop of the register as a node keyed by its ShopID, under its parent shop.
''' Subclasses add their own rows below the shop nodes (a node whose parent key is a ShopID).
''' </summary>
Public Class CShopTreeViewControler
    Inherits TTreeViewControlerBase

    Private m_ShopTbl As Sales.CShopDataView

    Public Sub New(ByVal oApp As TVIPCardApplicationLib, ByVal oTreeView As TreeView)
        MyBase.New(oApp, oTreeView)
        m_ShopTbl = New Sales.CShopDataView(oApp)
    End Sub

    Public Shadows ReadOnly Property App() As TVIPCardApplicationLib
        Get
            Return CType(MyBase.App, TVIPCardApplicationLib)
        End Get
    End Property

    Protected Overrides ReadOnly Property MainTable() As TTableBase
        Get
            Return m_ShopTbl
        End Get
    End Property

    ''' <summary>
    ''' Loads the shops afresh on every call, whatever MainTable a subclass shows.
    ''' </summary>
    Protected Overrides Sub OnLoadTreeView()
        m_ShopTbl.LoadFromTable()
        For i As Integer = 0 To m_ShopTbl.Rows.UBound
            TreeViewManager.AddNode(CType(m_ShopTbl.Rows(i), ITreeViewMgrTreeNode))
        Next
    End Sub
End Class
End Namespace
