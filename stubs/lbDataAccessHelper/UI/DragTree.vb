' Replacement of the maker's framework assembly lbDataAccessHelper (tree nodes and the controller that fills a
' WinForms TreeView), written from the library's callers.
Imports lbDataAccessHelper.lbnDataAccess

Namespace lbDataAccessHelper.lbnDragTree

    ''' <summary>A record shown as one node of a managed tree: the node hangs under the node whose key is NodeParentKey.</summary>
    Public Interface ITreeViewMgrTreeNode
        ReadOnly Property NodeKey() As String
        ReadOnly Property NodeParentKey() As String
        ReadOnly Property NodeText() As String
        ReadOnly Property NodeImgIndex() As Integer
        ReadOnly Property NodeSelectedImgIndex() As Integer
        ReadOnly Property NodeForeColor() As System.Drawing.Color
        ReadOnly Property NodeHidden() As Boolean
        ReadOnly Property AutoExpanded() As Boolean
    End Interface

    ''' <summary>
    ''' 可拖动树的节点: the model behind a node of a drag-and-drop tree. The tree calls Create for a new child, SaveTo
    ''' after an edit, ChangeParent after a drop and Delete. Owner is the record behind the node. It is shown in a
    ''' managed tree with ID as key and ParentID as parent key.
    ''' </summary>
    Public MustInherit Class DragTreeNodeBase
        Implements ITreeViewMgrTreeNode

        Private m_Owner As Object

        Public Property Owner() As Object
            Get
                Return m_Owner
            End Get
            Set(ByVal value As Object)
                m_Owner = value
            End Set
        End Property

        Public MustOverride Property Hidden() As Boolean
        Public MustOverride Property ID() As Long
        Public MustOverride Property ImgIndex() As Integer
        Public MustOverride Property SelectedImgIndex() As Integer
        Public MustOverride Property Categ() As Integer
        Public MustOverride Property Tag() As String
        Public MustOverride Property Text() As String
        Public MustOverride Property ParentID() As Long
        Public MustOverride Function GetNewID() As Long
        Public MustOverride Sub SaveTo()
        Public MustOverride Function ChangeParent(ByVal nNewParentID As Long) As Boolean
        Public MustOverride Function Delete() As Boolean
        Public MustOverride Function Create(ByVal nParentID As Long) As DragTreeNodeBase

        Private ReadOnly Property NodeKey() As String Implements ITreeViewMgrTreeNode.NodeKey
            Get
                Return CStr(ID)
            End Get
        End Property
        Private ReadOnly Property NodeParentKey() As String Implements ITreeViewMgrTreeNode.NodeParentKey
            Get
                Return CStr(ParentID)
            End Get
        End Property
        Private ReadOnly Property NodeText() As String Implements ITreeViewMgrTreeNode.NodeText
            Get
                Return Text
            End Get
        End Property
        Private ReadOnly Property NodeImgIndex() As Integer Implements ITreeViewMgrTreeNode.NodeImgIndex
            Get
                Return ImgIndex
            End Get
        End Property
        Private ReadOnly Property NodeSelectedImgIndex() As Integer Implements ITreeViewMgrTreeNode.NodeSelectedImgIndex
            Get
                Return SelectedImgIndex
            End Get
        End Property
        Private ReadOnly Property NodeForeColor() As System.Drawing.Color Implements ITreeViewMgrTreeNode.NodeForeColor
            Get
                Return System.Drawing.SystemColors.WindowText
            End Get
        End Property
        Private ReadOnly Property NodeHidden() As Boolean Implements ITreeViewMgrTreeNode.NodeHidden
            Get
                Return Hidden
            End Get
        End Property
        Private ReadOnly Property AutoExpanded() As Boolean Implements ITreeViewMgrTreeNode.AutoExpanded
            Get
                Return False
            End Get
        End Property
    End Class

    ''' <summary>
    ''' 树管理器: fills a TreeView from ITreeViewMgrTreeNode objects. Each TreeNode is named by NodeKey and carries the
    ''' object in Tag. A node goes under the node named NodeParentKey; while that parent is not there it stays at the
    ''' root and moves under the parent when the parent is added. Adding a key again updates the existing node.
    ''' </summary>
    Public Class TTreeViewManager
        Private ReadOnly m_TreeView As TreeView
        Private ReadOnly m_Nodes As New Dictionary(Of String, TreeNode)

        Public Sub New(ByVal oTreeView As TreeView)
            m_TreeView = oTreeView
        End Sub

        Public ReadOnly Property TreeView() As TreeView
            Get
                Return m_TreeView
            End Get
        End Property

        Public Sub Clear()
            m_Nodes.Clear()
            m_TreeView.Nodes.Clear()
        End Sub

        ''' <summary>The node of a key, or Nothing.</summary>
        Public Function FindNode(ByVal sKey As String) As TreeNode
            Dim oNode As TreeNode = Nothing
            m_Nodes.TryGetValue(sKey, oNode)
            Return oNode
        End Function

        ''' <summary>Adds or updates the node of oItem; hidden items are left out. Returns the node or Nothing.</summary>
        Public Function AddNode(ByVal oItem As ITreeViewMgrTreeNode) As TreeNode
            If oItem Is Nothing OrElse oItem.NodeHidden Then Return Nothing
            Dim sKey As String = oItem.NodeKey & ""
            Dim oNode As TreeNode = FindNode(sKey)
            If oNode Is Nothing Then
                oNode = New TreeNode With {.Name = sKey}
                m_Nodes.Add(sKey, oNode)
            End If
            With oNode
                .Text = oItem.NodeText
                .ImageIndex = oItem.NodeImgIndex
                .SelectedImageIndex = oItem.NodeSelectedImgIndex
                .ForeColor = oItem.NodeForeColor
                .Tag = oItem
            End With
            ' Parent: the node named by the parent key; the root when it is missing or the node itself.
            Dim oParent As TreeNode = FindNode(oItem.NodeParentKey & "")
            If oParent Is oNode Then oParent = Nothing
            Dim oTarget As TreeNodeCollection = If(oParent Is Nothing, m_TreeView.Nodes, oParent.Nodes)
            If Not (oNode.Parent Is oParent AndAlso oNode.TreeView IsNot Nothing) Then
                oNode.Remove()
                oTarget.Add(oNode)
            End If
            ' Root nodes waiting for this node as their parent move under it.
            For Each oOrphan As TreeNode In m_TreeView.Nodes.Cast(Of TreeNode).ToArray
                Dim oOrphanItem As ITreeViewMgrTreeNode = TryCast(oOrphan.Tag, ITreeViewMgrTreeNode)
                If oOrphan IsNot oNode AndAlso oOrphanItem IsNot Nothing AndAlso oOrphanItem.NodeParentKey & "" = sKey Then
                    oOrphan.Remove()
                    oNode.Nodes.Add(oOrphan)
                End If
            Next
            Return oNode
        End Function

        ''' <summary>Expands every node whose item asks for AutoExpanded.</summary>
        Public Sub ExpandAutoNodes()
            For Each oNode As TreeNode In m_Nodes.Values
                Dim oItem As ITreeViewMgrTreeNode = TryCast(oNode.Tag, ITreeViewMgrTreeNode)
                If oItem IsNot Nothing AndAlso oItem.AutoExpanded Then oNode.Expand()
            Next
        End Sub
    End Class

    ''' <summary>
    ''' 树控制器基类: owns a TreeView and its TTreeViewManager. LoadTreeView clears the tree, lets OnLoadTreeView add
    ''' the nodes (by default the records of MainTable) and expands the AutoExpanded ones. Selecting a node calls
    ''' OnTreeViewAfterSelect.
    ''' </summary>
    Public MustInherit Class TTreeViewControlerBase
        Private ReadOnly m_App As TApplicationBase
        Private ReadOnly m_TreeView As TreeView
        Private ReadOnly m_TreeViewManager As TTreeViewManager

        Public Sub New(ByVal oApp As TApplicationBase, ByVal oTreeView As TreeView)
            m_App = oApp
            m_TreeView = oTreeView
            m_TreeViewManager = New TTreeViewManager(oTreeView)
            AddHandler oTreeView.AfterSelect, AddressOf OnTreeViewAfterSelect
        End Sub

        Public ReadOnly Property App() As TApplicationBase
            Get
                Return m_App
            End Get
        End Property

        Public ReadOnly Property TreeView() As TreeView
            Get
                Return m_TreeView
            End Get
        End Property

        Public ReadOnly Property TreeViewManager() As TTreeViewManager
            Get
                Return m_TreeViewManager
            End Get
        End Property

        ''' <summary>The table whose records the tree shows.</summary>
        Protected MustOverride ReadOnly Property MainTable() As TTableBase

        Public Sub LoadTreeView()
            m_TreeView.BeginUpdate()
            Try
                m_TreeViewManager.Clear()
                OnLoadTreeView()
                m_TreeViewManager.ExpandAutoNodes()
            Finally
                m_TreeView.EndUpdate()
            End Try
        End Sub

        ''' <summary>Loads MainTable and adds each of its records that is a tree node.</summary>
        Protected Overridable Sub OnLoadTreeView()
            Dim oTable As TTableBase = MainTable
            If oTable Is Nothing Then Return
            oTable.LoadFromTable()
            For I As Integer = 0 To oTable.Rows.UBound
                Dim oItem As ITreeViewMgrTreeNode = TryCast(oTable.Rows(I), ITreeViewMgrTreeNode)
                If oItem IsNot Nothing Then m_TreeViewManager.AddNode(oItem)
            Next
        End Sub

        ''' <summary>Hook for the selection of a node (e.Node is the selected node).</summary>
        Protected Overridable Sub OnTreeViewAfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        End Sub
    End Class
End Namespace
