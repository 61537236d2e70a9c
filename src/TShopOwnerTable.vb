' Builds a permission-filtered menu tree on a MenuStrip from the application's function catalogue,
' and raises ExecuteFunc with the clicked item's CFunc. AddMenus fetches the top-level functions
' and creates an item for each. OnAddMenuStripItem then recurses through the children, creating
' each item with OnAddOneMenuStripItem. GetHelpTreeFuncs walks the same tree into a flat
' CFuncCollection instead of controls. The table and record classes put a ShopOwnerUserID column
' into each table's fields and add it to the generated select and delete conditions, so rows are
' scoped to one shop owner.
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUserRight

Public Class TClientCustomConst
    Public Const C_pdAddNew As String = "pdAddNew"
    Public Const C_pdModify As String = "pdModify"
    Public Const C_memAddMember As String = "memAddMember"
    Public Const C_opMemberConsume As String = "opMemberConsume"
End Class
Public Class CMainMenuCreator
    Private m_App As TCommonApplicationLib = Nothing
    Private m_ImageList As ImageList = Nothing
    Private m_MenuStrip As MenuStrip = Nothing
    ''' <summary>
    ''' Raised only for items whose Tag is set, with CFuncExecArgs built from that Tag and the
    ''' Normal exec method.
    ''' </summary>
    Public Event ExecuteFunc(ByVal sender As Object, ByVal e As CFuncExecArgs)

    Public ReadOnly Property ImageList As ImageList
        Get
            Return m_ImageList
        End Get
    End Property

    Public ReadOnly Property MenuStrip As MenuStrip
        Get
            Return m_MenuStrip
        End Get
    End Property
    ''' <summary>
    ''' Looks the image up by the function's SmallIcon key. It returns Nothing when there is no
    ''' image list or the key is absent, so the item simply has no image.
    ''' </summary>
    Protected Overridable Function OnGetImage(ByVal oFunc As CFunc) As Image

        If (Not m_ImageList Is Nothing) Then
            If (m_ImageList.Images.ContainsKey(oFunc.SmallIcon)) Then
                Return m_ImageList.Images(oFunc.SmallIcon)
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Only stores the references. AddMenus later reads MenuStrip.Parent, so the strip must already
    ''' sit in a container before menus are built.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oMenuStrip As MenuStrip, ByVal oImageList As ImageList)
        m_MenuStrip = oMenuStrip
        m_ImageList = oImageList
        m_App = oApp
    End Sub
    Public ReadOnly Property App As TCommonApplicationLib
        Get
            Return m_App
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the strip from scratch. Layout is suspended on both the strip and its parent, so
    ''' the many insertions end in one layout pass at the end.
    ''' </summary>
    Public Sub AddMenus(ByVal oFuncs As CFuncCollection, ByVal e As CMainMenuCreatorArgs)

        Dim oImageList As ImageList = Me.ImageList

        Me.MenuStrip.SuspendLayout()
        Me.MenuStrip.Parent.SuspendLayout()
        Me.MenuStrip.ShowItemToolTips = False
        Me.MenuStrip.Items.Clear()

        Dim iIndex As Integer = 0

        Dim oLastTopBtn As ToolStripDropDownButton = Nothing

        ' The first argument is the parent FuncID, as in the child query in OnAddMenuStripItem, so
        ' 0 asks for root entries, limited to TopMenuItem types and the current user's function
        ' dictionary.
        Dim oTopMenuArgs As New CGetSubFuncsArgs(0, True, CFuncTypeList.TopMenuItem(), Me.App.CurrentUser.GetFuncDict)
        Dim All As CFuncCollection = Me.App.UR.Funcs.GetSubFuncs(oTopMenuArgs)
        Dim lvstTopToAll() As CFunc = All.ToSortedArray

        If (Not lvstTopToAll Is Nothing) Then
            For i As Integer = 0 To lvstTopToAll.GetUpperBound(0)
                Dim oFuncTopToAll As CFunc = lvstTopToAll(i)
                ' A top entry needs both its Visible flag and ChekTopMenuRight. Overriding that
                ' public check changes which top menus appear.
                If (oFuncTopToAll.Visible AndAlso ChekTopMenuRight(oFuncTopToAll)) Then
                    '=======================================================
                    Dim AllSon As CFuncCollection = oFuncTopToAll.GetSubFuncs(True)
                    Dim TopItem As ToolStripMenuItem
                    ' Top entries with children get their item and are then filled recursively.
                    ' Childless ones get a bare item, and it is still clickable through its Tag.
                    If (AllSon.Count > 0) Then
                        TopItem = Me.OnAddOneMenuStripItem(Me.MenuStrip, oFuncTopToAll)
                        '=========================================================================================
                        If (AllSon.Count > 0) Then
                            OnAddMenuStripItem(TopItem, AllSon)
                        End If
                    Else
                        Me.OnAddOneMenuStripItem(Me.MenuStrip, oFuncTopToAll)
                    End If
                    iIndex = iIndex + 1
                End If
            Next
        End If
        ' Hook runs after every item exists but before layout resumes, so overrides can adjust the
        ' finished tree.
        OnSetRights()

        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.MenuStrip.Parent.ResumeLayout(False)
        Me.MenuStrip.Parent.PerformLayout()
    End Sub

    ''' <summary>
    ''' Attaches to whichever container oParent is, falling back to the strip itself. The name
    ''' counts only top-level strip items: with 3 top items, two separators in one submenu would
    ''' both be named TStripSeparator4.
    ''' </summary>
    Protected Sub OnAddSeparator(ByVal oParent As Object)
        Dim oSeperator As New ToolStripSeparator
        oSeperator.Name = "TStripSeparator" & Me.MenuStrip.Items.Count + 1
        oSeperator.Size = New Size(6, 25)
        oSeperator.Tag = Nothing

        ' Tag is Nothing, so OnButton_Click ignores clicks on separators.
        AddHandler oSeperator.Click, AddressOf OnButton_Click

        If (TypeOf oParent Is ToolStrip) Then
            DirectCast(oParent, ToolStrip).Items.Add(oSeperator)
        ElseIf (TypeOf oParent Is ToolStripDropDownButton) Then
            DirectCast(oParent, ToolStripDropDownButton).DropDownItems.Add(oSeperator)
        ElseIf (TypeOf oParent Is ToolStripMenuItem) Then
            DirectCast(oParent, ToolStripMenuItem).DropDownItems.Add(oSeperator)
        Else
            Me.MenuStrip.Items.Add(oSeperator)
        End If
    End Sub
    ''' <summary>
    ''' sender is converted implicitly to ToolStripItem, so only tool strip items are expected here.
    ''' </summary>
    Private Sub OnButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim oClickedItem As ToolStripItem = sender

        If (Not oClickedItem.Tag Is Nothing) Then
            Dim oFuncExecArgs As New CFuncExecArgs(oClickedItem.Tag, lbeExecMethod.Normal)
            RaiseEvent ExecuteFunc(sender, oFuncExecArgs)
        End If

    End Sub
    ''' <summary>
    ''' Only the strip's top-level Items are visited when detaching handlers; items nested in
    ''' drop-downs are not. Any error is shown in a critical message box instead of propagating.
    ''' </summary>
    Public Sub ClearButtons()
        Try
            Dim n01 As Integer = 0, n02 As Integer = Me.MenuStrip.Items.Count - 1
            For i As Integer = n01 To n02
                RemoveHandler (Me.MenuStrip.Items(i)).Click, AddressOf OnButton_Click
            Next
            Me.MenuStrip.Items.Clear()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Protected Overridable Sub OnSetRights()

    End Sub

    ''' <summary>
    ''' Always adds to the strip's top level whatever the function's depth, and applies no right
    ''' check to visibility.
    ''' </summary>
    Protected Function OnAddDropDownButton(ByVal oFunc As CFunc) As ToolStripDropDownButton
        Dim ret As New ToolStripDropDownButton

        With ret
            .Name = "Btn" & oFunc.KeyValue
            .Image = OnGetImage(oFunc)
            .ImageTransparentColor = Color.Magenta
            .Size = New Size(51, 22)
            .Text = oFunc.GetButtonText
            .Tag = oFunc
        End With
        Me.MenuStrip.Items.Add(ret)

        AddHandler ret.Click, AddressOf OnButton_Click

        Return ret
    End Function


    ''' <summary>
    ''' Same naming, image and Tag setup as OnAddDropDownButton, but the parent decides where the
    ''' item goes.
    ''' </summary>
    Protected Function OnAddOneMenuStripItem(ByVal oParent As Object, ByVal oFunc As CFunc) As ToolStripMenuItem

        Dim ret As New ToolStripMenuItem

        With ret
            .Name = "Btn" & oFunc.KeyValue
            .Image = OnGetImage(oFunc)
            .ImageTransparentColor = Color.Magenta
            .Size = New Size(51, 22)
            .Text = oFunc.GetButtonText
            .Tag = oFunc
        End With

        If (TypeOf oParent Is ToolStrip) Then
            DirectCast(oParent, ToolStrip).Items.Add(ret)
        ElseIf (TypeOf oParent Is ToolStripDropDownButton) Then
            DirectCast(oParent, ToolStripDropDownButton).DropDownItems.Add(ret)
        ElseIf (TypeOf oParent Is ToolStripMenuItem) Then
            DirectCast(oParent, ToolStripMenuItem).DropDownItems.Add(ret)
        Else
            Me.MenuStrip.Items.Add(ret)
        End If

        ' Visibility is set after insertion, so an item failing CheckMenuItemRight stays in the
        ' tree hidden. Under OnAddMenuStripItem the item was already checked, so this only hides
        ' top entries whose ChekTopMenuRight override allowed them.
        ret.Visible = Me.CheckMenuItemRight(oFunc)

        AddHandler ret.Click, AddressOf OnButton_Click

        Return ret
    End Function
    ''' <summary>
    ''' Recursive builder: one call per tree level, each adding the sorted, visible, permitted
    ''' children of the current function under oParent.
    ''' </summary>
    Protected Sub OnAddMenuStripItem(ByVal oParent As Object, ByVal oFuncs As CFuncCollection)

        Dim oMenuButton As New ToolStripMenuItem
        Dim lvstAll() As CFunc = oFuncs.ToSortedArray

        Dim bShopOwner As Boolean = Me.App.CurrentUser.IsShopOwner
        Dim CurFuncs As Dictionary(Of Integer, Integer) = Me.App.CurrentUser.GetFuncDict


        ' An empty sorted array has upper bound -1, so nothing is added.
        For i As Integer = 0 To lvstAll.GetUpperBound(0)
            Dim oFuncAll As CFunc = lvstAll(i)
            If (oFuncAll.Visible AndAlso CheckMenuItemRight(oFuncAll)) Then

                ' Separator entries become ToolStripSeparator controls and are never recursed
                ' into.
                If oFuncAll.FuncType = CFuncTypeList.Seperator Then
                    OnAddSeparator(oParent)
                Else

                    Dim oItem As ToolStripMenuItem = OnAddOneMenuStripItem(oParent, oFuncAll)
                    '获取最下层的权限
                    Dim oSons As CFuncCollection, oSonsArgs As CGetSubFuncsArgs
                    ' Grandchildren and deeper are queried with the shop-owner flag and
                    ' NormalMenuItem types. Children of a top entry instead come from
                    ' GetSubFuncs(True) in AddMenus.
                    oSonsArgs = New CGetSubFuncsArgs(oFuncAll.FuncID, bShopOwner, CFuncTypeList.NormalMenuItem(), CurFuncs)
                    oSons = oFuncAll.GetSubFuncs(oSonsArgs)

                    If (oSons.Count > 0) Then
                        OnAddMenuStripItem(oItem, oSons) ''递归调用
                    End If
                End If

            End If
        Next
    End Sub
    ''' <summary>
    ''' Public and overridable, unlike CheckMenuItemRight; both use the same CurrentUser.CheckRight
    ''' test by default.
    ''' </summary>
    Public Overridable Function ChekTopMenuRight(ByVal oFunc As CFunc) As Boolean
        Return (Me.App.CurrentUser.CheckRight(oFunc.FuncID))
    End Function

    Private Function CheckMenuItemRight(ByVal oFunc As CFunc) As Boolean
        Return (Me.App.CurrentUser.CheckRight(oFunc.FuncID))
    End Function

    ''' <summary>
    ''' Mirrors AddMenus but appends CFunc objects depth-first, parent before its children, into one
    ''' flat collection with text-only display.
    ''' </summary>
    Public Function GetHelpTreeFuncs() As CFuncCollection
        Dim oFuncs As New CFuncCollection(Me.App.UR)

        Dim oTopMenuArgs As New CGetSubFuncsArgs(0, True, CFuncTypeList.TopMenuItem(), Me.App.CurrentUser.GetFuncDict)
        Dim lvstTopToAll() As CFunc = Me.App.UR.Funcs.GetSubFuncs(oTopMenuArgs).ToSortedArray
        If (Not lvstTopToAll Is Nothing) Then
            For i As Integer = 0 To lvstTopToAll.GetUpperBound(0)
                Dim oFuncTopToAll As CFunc = lvstTopToAll(i)
                If (oFuncTopToAll.Visible AndAlso ChekTopMenuRight(oFuncTopToAll)) Then
                    Dim AllSon As CFuncCollection = oFuncTopToAll.GetSubFuncs(True)
                    ' Extra filter beyond AddMenus: the top function must also be a key in the
                    ' current group's function dictionary.
                    If (Me.App.CurrentUser.CurrentGroup.GetFuncDict.ContainsKey(oFuncTopToAll.FuncID)) Then
                        If AllSon.Count > 0 Then
                            oFuncs.Add(oFuncTopToAll)

                            If (AllSon.Count > 0) Then
                                pAddFuncsToResultFuncs(oFuncs, AllSon)
                            End If

                        Else
                            oFuncs.Add(oFuncTopToAll)
                        End If
                    End If
                End If
            Next
        End If

        oFuncs.OnlyShowText = True
        Return oFuncs
    End Function

    ''' <summary>
    ''' Unlike OnAddMenuStripItem it checks neither Visible nor CheckRight, only membership in the
    ''' current group's function dictionary.
    ''' </summary>
    Private Sub pAddFuncsToResultFuncs(ByVal oResultFuncs As CFuncCollection, ByVal oFuncs As CFuncCollection)
        Dim oMenuButton As New ToolStripMenuItem
        Dim lvstAll() As CFunc = oFuncs.ToSortedArray

        Dim bShopOwner As Boolean = Me.App.CurrentUser.IsShopOwner
        Dim CurFuncs As Dictionary(Of Integer, Integer) = Me.App.CurrentUser.GetFuncDict

        For i As Integer = 0 To lvstAll.GetUpperBound(0)
            Dim oFuncAll As CFunc = lvstAll(i)

            ' Separators add nothing to the help list.
            If oFuncAll.FuncType = CFuncTypeList.Seperator Then
                '不添加

            Else

                ' A function missing from the group dictionary is skipped together with its whole
                ' subtree, because the recursion happens only inside this branch.
                If (Me.App.CurrentUser.CurrentGroup.GetFuncDict.ContainsKey(oFuncAll.FuncID)) Then

                    oResultFuncs.Add(oFuncAll)

                    '获取最下层的权限
                    Dim oSons As CFuncCollection, oSonsArgs As CGetSubFuncsArgs
                    oSonsArgs = New CGetSubFuncsArgs(oFuncAll.FuncID, bShopOwner, CFuncTypeList.NormalMenuItem(), CurFuncs)
                    oSons = oFuncAll.GetSubFuncs(oSonsArgs)

                    If (oSons.Count > 0) Then
                        pAddFuncsToResultFuncs(oResultFuncs, oSons) ''递归调用
                    End If

                End If

            End If
        Next
    End Sub
End Class
Public Class CMainMenuCreatorArgs

    ''' <summary>
    ''' Defaults to Normal when the parameterless constructor is used.
    ''' </summary>
    Protected m_MainMenuCreateOption As lbeMainMenuCreateOption = lbeMainMenuCreateOption.Normal
    Public ReadOnly Property MainMenuCreateOption As lbeMainMenuCreateOption
        Get
            Return m_MainMenuCreateOption
        End Get
    End Property
    Public Sub New()

    End Sub

    Public Sub New(ByVal e As lbeMainMenuCreateOption)
        m_MainMenuCreateOption = e
    End Sub
End Class
''' <summary>
''' Record type that stamps the current shop owner onto its table's fields.
''' </summary>
Public Class TDetailRecordForShopOwner
    Inherits TVIPCardRecord

    Public Sub New(ByVal oTable As TVIPCardTable)
        MyBase.New(oTable)
    End Sub

    ''' <summary>
    ''' The base sync runs first, so in the record-to-field direction the shop owner value overrides
    ''' whatever the base wrote. The field-to-record direction adds nothing.
    ''' </summary>
    Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
        MyBase.SyncWithFields(bRecordToField)
        With Me.Table.Fields
            If (bRecordToField) Then
                If (.ContainsKey("ShopOwnerUserID")) Then
                    .Item("ShopOwnerUserID").Value = CurShopOwnerUserID
                End If
            Else

            End If
        End With
    End Sub
End Class
''' <summary>
''' Detail table base: the constructor adds ShopOwnerUserID as a hidden numeric primary-key field,
''' unless the base table already defined it.
''' </summary>
Public MustInherit Class TDetailTblForShopOwner
    Inherits TDetailTable

    Public MustOverride Overrides Function NewTable() As lbnDataAccess.TTableBase
    Protected MustOverride Overrides Function OnNewRecord() As lbnDataAccess.TRecordBase
    Public MustOverride Overrides Sub SetLineNumbers()
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String, ByVal oParentRecord As TVIPCardRecord)
        MyBase.New(oApp, sTableName, oParentRecord)
        If (Not Fields.ContainsKey("ShopOwnerUserID")) Then
            Dim z As TFieldBase
            z = Fields.AddNumericField("ShopOwnerUserID", "店铺拥有者")
            z.ShowInGrid = False
            z.IsPrimaryKey = True
        End If
    End Sub
    ''' <summary>
    ''' With alias d and owner 12 this yields d.ShopOwnerUserID=12, which is AND-merged with the
    ''' base condition.
    ''' </summary>
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim sWhere As String = "ShopOwnerUserID=" & App.ShopOwnerUserID

        If (Len(Me.TableAlias) > 0) Then sWhere = (Me.TableAlias & "." & sWhere)
        Return Me.MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), sWhere)
    End Function

    ''' <summary>
    ''' Replaces the base delete condition rather than merging with it, and uses this table's own
    ''' RegisterID and ShopOwnerUserID: RegisterID 5 and owner 12 give RegisterID = 5 and
    ''' ShopOwnerUserID=12.
    ''' </summary>
    Public Overrides Function OnGetWhereSegment_DeleteAll() As String
        Return "RegisterID = " & Me.RegisterID & " and ShopOwnerUserID=" & Me.ShopOwnerUserID
    End Function

End Class
''' <summary>
''' Main table base: the constructor always adds a hidden, non-null ShopOwnerUserID field.
''' </summary>
Public MustInherit Class TShopOwnerMainTbl
    Inherits TMainTable

    Public MustOverride Overrides Function NewTable() As lbnDataAccess.TTableBase

    Protected MustOverride Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase


    ''' <summary>
    ''' Zero means no owner has been pointed to, so reads fall back to the application's owner.
    ''' </summary>
    Private m_PointedShopOwnerUserID As Integer = 0

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String, ByVal bComboBoxFillItems As Boolean)
        MyBase.New(oApp, sTableName)

        With Me.Fields
            With .AddNumericField("ShopOwnerUserID", "店面拥有者")
                .ShowInGrid = False
                .IsAllowNull = False
            End With
        End With
    End Sub

    ''' <summary>
    ''' Any stored value of 0 or below yields App.ShopOwnerUserID. Setting 7 selects owner 7's rows;
    ''' setting 0 reverts to the app owner.
    ''' </summary>
    Public Property PointedShopOwnerUserID As Integer
        Get
            If (Me.m_PointedShopOwnerUserID > 0) Then Return Me.m_PointedShopOwnerUserID Else Return App.ShopOwnerUserID
        End Get
        Set(ByVal value As Integer)
            If (Me.m_PointedShopOwnerUserID <> value) Then
                Me.m_PointedShopOwnerUserID = value
            End If
        End Set
    End Property

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        ' Select uses the pointed owner, while DeleteAll below always uses the app owner. Pointing
        ' at another owner therefore changes what is read but not what DeleteAll removes.
        Dim sWhere As String = FdPrefix & "ShopOwnerUserID=" & Me.PointedShopOwnerUserID
        Return Me.MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), sWhere)
    End Function

    Public Overrides Function OnGetWhereSegment_DeleteAll() As String
        Dim sWhere As String = FdPrefix & "ShopOwnerUserID=" & Me.App.ShopOwnerUserID
        Return Me.MergeWhere_And(MyBase.OnGetWhereSegment_DeleteAll(), sWhere)
    End Function

    Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
        ' Builds a complete delete statement from the database's delete head, the table name, this
        ' table's RegisterID and the given application's owner ID.
        Dim sSQL As String = oApp.DB.DeleteHead() & Me.TableName & " where RegisterID=" & Me.RegisterID & " and ShopOwnerUserID=" & oApp.ShopOwnerUserID
        Return sSQL
    End Function
End Class
