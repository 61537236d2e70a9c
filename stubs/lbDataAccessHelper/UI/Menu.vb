' Replacement of the maker's framework assembly lbDataAccessHelper (menu manager over WinForms ToolStrip items),
' written from the library's callers.
Imports lbDataAccessHelper.lbnUserRight

Namespace lbDataAccessHelper.lbnMenu

    ''' <summary>
    ''' 菜单管理器: builds ToolStrip menu items from functions and raises ExecuteFunc when an item holding a function
    ''' is clicked. The items go to ToolStrip (a MenuStrip or ContextMenuStrip) once the host sets it.
    ''' </summary>
    Public Class CMenuManager
        Private ReadOnly m_Items As CMenuItemCollection
        Private m_ToolStrip As ToolStrip

        Public Event ExecuteFunc(ByVal sender As Object, ByVal e As CFuncExecArgs)

        Public Sub New()
            m_Items = New CMenuItemCollection(Me, Nothing)
        End Sub

        Public ReadOnly Property Items() As CMenuItemCollection
            Get
                Return m_Items
            End Get
        End Property

        ''' <summary>The strip showing the top-level items; items made before it is set are moved onto it.</summary>
        Public Property ToolStrip() As ToolStrip
            Get
                Return m_ToolStrip
            End Get
            Set(ByVal value As ToolStrip)
                m_ToolStrip = value
                m_Items.SetTarget(If(value Is Nothing, Nothing, value.Items))
            End Set
        End Property

        ''' <summary>Adds the visible functions in sorted order, separators as separators, with their sub-functions below.</summary>
        Public Overridable Sub AddFromFuncs(ByVal oFuncs As CFuncCollection)
            pAddFuncs(m_Items, oFuncs)
        End Sub

        Private Sub pAddFuncs(ByVal oItems As CMenuItemCollection, ByVal oFuncs As CFuncCollection)
            For Each oFunc As CFunc In oFuncs.ToSortedArray
                If Not oFunc.Visible Then Continue For
                If oFunc.FuncType = CFuncTypeList.Seperator Then
                    oItems.AddSeperator()
                Else
                    Dim oItem As CMenuItem = oItems.AddMenuItem(oFunc.FuncID, oFunc.GetButtonText, oFunc.SmallIcon)
                    oItem.Tag = oFunc
                    pAddFuncs(oItem.Items, oFunc.GetSubFuncs(True))
                End If
            Next
        End Sub

        ''' <summary>Enables or disables the items (at any level) whose function key contains sFuncKey.</summary>
        Public Overridable Sub UpdateMenuItemState(ByVal sFuncKey As String, ByVal bEnabled As Boolean)
            pUpdateState(m_Items, sFuncKey, bEnabled)
        End Sub

        Private Sub pUpdateState(ByVal oItems As CMenuItemCollection, ByVal sFuncKey As String, ByVal bEnabled As Boolean)
            For I As Integer = 0 To oItems.UBound
                Dim oFunc As CFunc = TryCast(oItems(I).Tag, CFunc)
                If oFunc IsNot Nothing AndAlso InStr(oFunc.KeyValue, sFuncKey, CompareMethod.Text) > 0 Then
                    oItems(I).AttachedToolStripItem.Enabled = bEnabled
                End If
                If TypeOf oItems(I) Is CMenuItem Then pUpdateState(DirectCast(oItems(I), CMenuItem).Items, sFuncKey, bEnabled)
            Next
        End Sub

        Friend Sub OnItemClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim oFunc As Object = DirectCast(sender, ToolStripItem).Tag
            If oFunc IsNot Nothing Then RaiseEvent ExecuteFunc(sender, New CFuncExecArgs(oFunc, lbeExecMethod.Normal))
        End Sub
    End Class

    ''' <summary>One entry of a menu, wrapping the ToolStripItem that shows it.</summary>
    Public Class CMenuItemBase
        Protected m_ToolStripItem As ToolStripItem

        Public Sub New(ByVal oToolStripItem As ToolStripItem)
            m_ToolStripItem = oToolStripItem
        End Sub

        Public ReadOnly Property AttachedToolStripItem() As ToolStripItem
            Get
                Return m_ToolStripItem
            End Get
        End Property

        ''' <summary>The function of the item; kept on the ToolStripItem so that clicks carry it.</summary>
        Public Property Tag() As Object
            Get
                Return m_ToolStripItem.Tag
            End Get
            Set(ByVal value As Object)
                m_ToolStripItem.Tag = value
            End Set
        End Property
    End Class

    Public Class CMenuItem
        Inherits CMenuItemBase
        Private ReadOnly m_Items As CMenuItemCollection
        Private ReadOnly m_FuncID As Integer

        Public Sub New(ByVal oManager As CMenuManager, ByVal nFuncID As Integer, ByVal sText As String, ByVal sImageKey As String)
            MyBase.New(New ToolStripMenuItem(sText))
            m_FuncID = nFuncID
            With DirectCast(m_ToolStripItem, ToolStripMenuItem)
                .Name = "Mnu" & nFuncID
                .ImageKey = sImageKey
                AddHandler .Click, AddressOf oManager.OnItemClick
                m_Items = New CMenuItemCollection(oManager, .DropDownItems)
            End With
        End Sub

        Public ReadOnly Property FuncID() As Integer
            Get
                Return m_FuncID
            End Get
        End Property

        Public Property Enabled() As Boolean
            Get
                Return m_ToolStripItem.Enabled
            End Get
            Set(ByVal value As Boolean)
                m_ToolStripItem.Enabled = value
            End Set
        End Property

        ''' <summary>Sub-items, shown in the drop-down of this item.</summary>
        Public ReadOnly Property Items() As CMenuItemCollection
            Get
                Return m_Items
            End Get
        End Property
    End Class

    Public Class CMenuItemCollection
        Private ReadOnly m_Manager As CMenuManager
        Private ReadOnly m_List As New List(Of CMenuItemBase)
        Private m_Target As ToolStripItemCollection

        Friend Sub New(ByVal oManager As CMenuManager, ByVal oTarget As ToolStripItemCollection)
            m_Manager = oManager
            m_Target = oTarget
        End Sub

        Friend Sub SetTarget(ByVal oTarget As ToolStripItemCollection)
            m_Target = oTarget
            If oTarget Is Nothing Then Return
            For Each oItem As CMenuItemBase In m_List
                oTarget.Add(oItem.AttachedToolStripItem)
            Next
        End Sub

        Private Function pAdd(Of T As CMenuItemBase)(ByVal oItem As T) As T
            m_List.Add(oItem)
            If m_Target IsNot Nothing Then m_Target.Add(oItem.AttachedToolStripItem)
            Return oItem
        End Function

        Public Function AddMenuItem(ByVal nFuncID As Integer, ByVal sText As String, ByVal sImageKey As String) As CMenuItem
            Return pAdd(New CMenuItem(m_Manager, nFuncID, sText, sImageKey))
        End Function

        Public Function AddSeperator() As CMenuItemBase
            Return pAdd(New CMenuItemBase(New ToolStripSeparator))
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        Public Function UBound() As Integer
            Return m_List.Count - 1
        End Function

        Default Public ReadOnly Property Item(ByVal nIndex As Integer) As CMenuItemBase
            Get
                Return m_List(nIndex)
            End Get
        End Property
    End Class
End Namespace
