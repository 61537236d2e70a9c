' Builds a tool strip of buttons, combo boxes and drop-down menus from a collection of function
' descriptors, gates each item by the attached user's rights, and reports clicks and combo
' selections through the ExecuteFunc event. Hosts first attach a user record or a server
' application, which decides where the image list comes from, and then call AddButtons. AddButtons
' leaves out functions the user may not see, and pSetRights then enables or disables what was
' built. Each created item carries its function descriptor in Tag, and the click, lookup, state
' and rights methods all read that Tag to find the function behind an item. The icon size type
' drives both the strip's image scaling and which icon key each item uses.
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.HumanResources

Public Class CtlToolBar
    Private m_ButtonCount As Integer = 0
    Private m_ImageList As System.Windows.Forms.ImageList = Nothing
    Private m_UserRecord As HumanResources.CUserTbl.CUserRecord = Nothing
    ''' <summary>
    ''' Raised with the clicked or selected item as sender and with arguments built from its tagged
    ''' function, always using the Normal execution method.
    ''' </summary>
    Public Event ExecuteFunc(sender As Object, e As lbDataAccessHelper.lbnUserRight.CFuncExecArgs)
    Private m_App As TVIPCardApplicationLib
    Private m_SvrApp As TVIPCardSvrApplicationLib = Nothing
    ''' <summary>
    ''' True only while AddButtons is rebuilding the strip; the Finally block there resets it even
    ''' when building fails.
    ''' </summary>
    Private m_BeginUpdating As Boolean = False
    Public ToolBarFuncKey As String = ""

    Private m_ButtonImageSizeType As lbeButtonImageSizeType = lbeButtonImageSizeType.SmallIcon
    Public Property ButtonImageSizeType() As lbeButtonImageSizeType
        Get
            Return Me.m_ButtonImageSizeType
        End Get
        Set(ByVal value As lbeButtonImageSizeType)
            Me.m_ImageList = Nothing
            If Me.m_ButtonImageSizeType <> value Then
                Me.m_ButtonImageSizeType = value
                Call OnSetBoolBarImageSize()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Matches the strip's image scaling to the size type (16, 32 or 48 pixels) and grows the
    ''' control to at least 54 or 70 pixels tall for the middle and big sizes; the small size never
    ''' shrinks it. This also runs from the Resize handler, and the less-than guards make the second
    ''' Resize raised by setting Height do nothing, so it does not loop. Errors are swallowed.
    ''' </summary>
    Private Sub OnSetBoolBarImageSize()
        Try
            Select Case Me.m_ButtonImageSizeType
                Case lbeButtonImageSizeType.SmallIcon
                    If Me.ToolStrip1.ImageScalingSize.Width <> 16 Then
                        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(16, 16)
                    End If
                Case lbeButtonImageSizeType.MiddleIcon
                    If Me.ToolStrip1.ImageScalingSize.Width <> 32 Then
                        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(32, 32)
                    End If
                    If Me.Height < 54 Then Me.Height = 54
                Case lbeButtonImageSizeType.BigIcon
                    If Me.ToolStrip1.ImageScalingSize.Width <> 48 Then
                        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(48, 48)
                    End If
                    If Me.Height < 70 Then Me.Height = 70
            End Select
        Catch ex As Exception

        End Try
    End Sub
    Public Function IsUpdating() As Boolean
        Return Me.m_BeginUpdating
    End Function

    Public Function App() As TVIPCardApplicationLib
        App = Me.m_App
    End Function
    Public Function GetItemsCount() As Integer
        Return Me.ToolStrip1.Items.Count
    End Function
    ''' <summary>
    ''' Sums the widths of visible top-level items only, separators included; for example, visible
    ''' items 51, 6 and 51 wide plus one hidden item give 108. Items inside drop-downs are not
    ''' counted.
    ''' </summary>
    Public Function GetItemsWidth() As Integer
        Dim iWidth As Integer = 0
        Dim oToolstripItem As ToolStripItem
        For i As Integer = 0 To Me.ToolStrip1.Items.Count - 1
            oToolstripItem = Me.ToolStrip1.Items(i)
            If oToolstripItem.Visible Then
                iWidth = iWidth + oToolstripItem.Width
            End If
        Next
        GetItemsWidth = iWidth
    End Function
    ''' <summary>
    ''' Replaces the user and takes the client application from it, so the next ImageList read
    ''' reloads from that application; rights are reapplied at once to items already on the strip.
    ''' oUserRecord must not be Nothing, because its App is read directly.
    ''' </summary>
    Public Sub AttachUserRecord(ByVal oUserRecord As HumanResources.CUserTbl.CUserRecord)
        Me.m_ImageList = Nothing
        Me.m_UserRecord = oUserRecord
        Me.m_App = oUserRecord.App
        Me.pSetRights()
    End Sub

    ''' <summary>
    ''' Drops the cached image list; the server application supplies images only while no client
    ''' application is attached.
    ''' </summary>
    Public Sub AttachServerApp(ByVal oSvrApp As TVIPCardSvrApplicationLib)
        Me.m_SvrApp = oSvrApp
        Me.m_ImageList = Nothing
    End Sub
    Public Property Enabled() As Boolean
        Get
            Enabled = Me.ToolStrip1.Enabled
        End Get
        Set(ByVal Value As Boolean)
            Me.ToolStrip1.Enabled = Value
        End Set
    End Property
    ''' <summary>
    ''' Decides whether AddButtons builds a function at all: public functions pass, any function
    ''' passes when no user is attached, and otherwise the user record decides.
    ''' </summary>
    Private Function CheckRight(oFunc As lbDataAccessHelper.lbnUserRight.CFunc) As Boolean
        If oFunc.IsPublic Then
            Return True
        End If
        If Not Me.m_UserRecord Is Nothing Then
            Return Me.m_UserRecord.CheckRight(oFunc.FuncID)
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Enables or disables built top-level items, and changes nothing when no user record is
    ''' attached. A shop owner gets every top-level item enabled and drop-down children are left
    ''' untouched. Otherwise an item is enabled when its function is public or its ID is a key in
    ''' the user's function dictionary, and untagged items such as separators are disabled. Children
    ''' are visited only under an enabled drop-down button, so under a disabled one they keep their
    ''' state.
    ''' </summary>
    Private Sub pSetRights()
        If Not Me.m_UserRecord Is Nothing Then
            Dim oUserRights As System.Collections.Generic.Dictionary(Of Integer, Integer) = Me.m_UserRecord.GetFuncDict()
            Dim bShopOwner As Boolean = Me.m_UserRecord.IsShopOwner
            Dim oDDL As lbDataAccessHelper.lbnUserRight.CFunc
            Dim oItem As ToolStripItem = Nothing
            Dim oToolStripItem As ToolStripItem
            For i As Integer = 0 To Me.ToolStrip1.Items.Count - 1
                oItem = Me.ToolStrip1.Items(i)
                oToolStripItem = oItem
                If bShopOwner Then
                    oToolStripItem.Enabled = True
                Else
                    If Not oToolStripItem.Tag Is Nothing Then
                        oDDL = oToolStripItem.Tag
                        oToolStripItem.Enabled = (oDDL.IsPublic OrElse oUserRights.ContainsKey(oDDL.FuncID))
                        If oItem.Enabled Then
                            If TypeOf oItem Is System.Windows.Forms.ToolStripDropDownButton Then
                                Dim oDropButton As System.Windows.Forms.ToolStripDropDownButton = DirectCast(oItem, ToolStripDropDownButton)
                                Me.pSetChildrenRights(oDropButton.DropDownItems, oUserRights)
                            End If
                        End If
                    Else
                        oToolStripItem.Enabled = False
                    End If
                End If
                oToolStripItem = Nothing
            Next
        End If
    End Sub
    ''' <summary>
    ''' Applies the same public-or-in-dictionary rule to each tagged menu item and recurses into its
    ''' sub-menus; an untagged item is skipped along with its children. Unlike the top level, a
    ''' child's sub-menu is still visited even when the child has just been disabled.
    ''' </summary>
    Private Sub pSetChildrenRights(ByVal oDropDownItems As System.Windows.Forms.ToolStripItemCollection, ByVal oRightDict As System.Collections.Generic.Dictionary(Of Integer, Integer))
        Dim oToolStripItem As ToolStripDropDownItem
        Dim oDDL As lbDataAccessHelper.lbnUserRight.CFunc
        For Each oToolStripItem In oDropDownItems
            If Not oToolStripItem.Tag Is Nothing AndAlso TypeOf oToolStripItem.Tag Is lbDataAccessHelper.lbnUserRight.CFunc Then
                oDDL = oToolStripItem.Tag
                oToolStripItem.Enabled = (oDDL.IsPublic OrElse oRightDict.ContainsKey(oDDL.FuncID))
                If oToolStripItem.DropDownItems.Count > 0 Then
                    Me.pSetChildrenRights(oToolStripItem.DropDownItems, oRightDict)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Loads lazily and caches the result: the client application wins over the server application,
    ''' and with neither attached it stays Nothing so items get no images. The cache is reset by
    ''' AttachUserRecord, AttachServerApp and the size setter.
    ''' </summary>
    Public ReadOnly Property ImageList() As System.Windows.Forms.ImageList
        Get
            If Me.m_ImageList Is Nothing Then
                If Not Me.m_App Is Nothing Then
                    Me.m_ImageList = Me.m_App.GetButtonImageList(Me.m_ButtonImageSizeType)

                ElseIf Not Me.m_SvrApp Is Nothing Then
                    Me.m_ImageList = Me.m_SvrApp.GetButtonImageList(Me.m_ButtonImageSizeType)
                End If
            End If
            Return Me.m_ImageList
        End Get
    End Property
    ''' <summary>
    ''' Separators are also wired here but carry no Tag, so clicking them raises nothing.
    ''' </summary>
    Private Sub OnButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim oItem As ToolStripItem = sender

        If Not oItem.Tag Is Nothing Then
            Dim oArgs As lbDataAccessHelper.lbnUserRight.CFuncExecArgs = New lbDataAccessHelper.lbnUserRight.CFuncExecArgs(oItem.Tag, lbDataAccessHelper.lbnUserRight.lbeExecMethod.Normal)
            RaiseEvent ExecuteFunc(sender, oArgs)
        End If
    End Sub
    ''' <summary>
    ''' Fills the event arguments with the selected index and text; ParamID is the key the
    ''' function's fill items give for that text, or 0 when the function has no fill items. Because
    ''' OnAddButton hooks this handler before selecting the first entry, building a combo box
    ''' already raises ExecuteFunc once.
    ''' </summary>
    Private Sub OnSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim oTSCB As System.Windows.Forms.ToolStripComboBox = sender
        If Not oTSCB.Tag Is Nothing Then
            Dim oArgs As lbDataAccessHelper.lbnUserRight.CFuncExecArgs = New lbDataAccessHelper.lbnUserRight.CFuncExecArgs(oTSCB.Tag, lbDataAccessHelper.lbnUserRight.lbeExecMethod.Normal)
            oArgs.ComboBoxSelectedIndex = oTSCB.SelectedIndex
            oArgs.ParamValue = oTSCB.Text
            If oArgs.Func.HasComboBoxFillItems Then
                oArgs.ParamID = oArgs.Func.ComboBoxFillItems.GetKey(oTSCB.Text)
            Else
                oArgs.ParamID = 0
            End If
            RaiseEvent ExecuteFunc(sender, oArgs)
        End If
    End Sub
    ''' <summary>
    ''' Returns the first top-level item whose function key contains sFuncKeyValue, ignoring case,
    ''' so "Save" also matches a key such as "FileSave"; drop-down children are not searched. For a
    ''' combo-box function, the label is added first with the same tag, so the label is what gets
    ''' returned.
    ''' </summary>
    Public Function FindToolStripItem(ByVal sFuncKeyValue As String) As ToolStripItem
        Dim obj As ToolStripItem
        For Each obj In Me.ToolStrip1.Items
            If TypeOf obj.Tag Is lbDataAccessHelper.lbnUserRight.CFunc Then
                If InStr(CType(obj.Tag, lbDataAccessHelper.lbnUserRight.CFunc).KeyValue, sFuncKeyValue, CompareMethod.Text) > 0 Then
                    Return obj
                End If
            End If
        Next
        Return Nothing
    End Function
    Public ReadOnly Property ToolStripCtl() As ToolStrip
        Get
            Return Me.ToolStrip1
        End Get
    End Property
    ''' <summary>
    ''' Unhooks this control's handlers before removing items: combo boxes lose their selection
    ''' handler, labels have none, and every other item loses its click handler. Errors are shown in
    ''' a message box rather than thrown.
    ''' </summary>
    Public Sub ClearButtons()
        Try
            For i As Integer = 0 To Me.ToolStrip1.Items.Count - 1
                Dim oToolStripItem As ToolStripItem = Me.ToolStrip1.Items(i)
                If TypeOf oToolStripItem Is ToolStripComboBox Then
                    Dim oToolStripComboBox As ToolStripComboBox = DirectCast(oToolStripItem, ToolStripComboBox)
                    RemoveHandler oToolStripComboBox.SelectedIndexChanged, AddressOf Me.OnSelectedIndexChanged
                ElseIf TypeOf oToolStripItem Is ToolStripLabel Then
                Else
                    RemoveHandler oToolStripItem.Click, AddressOf Me.OnButton_Click
                End If
            Next
            Me.ToolStrip1.Items.Clear()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' A function of the combo-box type becomes a caption label plus a drop-down-list combo box,
    ''' both tagged with the function. The combo box is filled in order from the function's fill
    ''' items, and its first entry is selected if one exists. Every other type becomes a plain
    ''' button, which shows its image above its text unless the small icon size is in use.
    ''' </summary>
    Protected Sub OnAddButton(ByVal oFunc As lbDataAccessHelper.lbnUserRight.CFunc)
        Dim iResID As Integer = oFunc.FuncType

        If iResID = CFuncTypeList.ToolStripComboBox Then
            Dim oToolStripLabel As New ToolStripLabel
            With oToolStripLabel
                .Name = "Lbl" & oFunc.KeyValue
                .Image = OnGetImage(oFunc)
                .ImageTransparentColor = System.Drawing.Color.Magenta
                .Size = New System.Drawing.Size(51, 22)
                .AutoSize = True
                .Text = oFunc.GetButtonText & "："
                .Tag = oFunc
            End With
            Me.ToolStrip1.Items.Add(oToolStripLabel)
            Dim oToolStripComb As New ToolStripComboBox
            With oToolStripComb
                .Name = "Btn" & oFunc.KeyValue
                .ImageTransparentColor = System.Drawing.Color.Magenta
                .Size = New System.Drawing.Size(150, 22)
                .DropDownStyle = ComboBoxStyle.DropDownList
                .Tag = oFunc
                .Sorted = False
                .Items.Clear()
                If oFunc.HasComboBoxFillItems Then
                    Dim i As Integer
                    For i = 0 To oFunc.ComboBoxFillItems.UBound
                        .Items.Add(oFunc.ComboBoxFillItems.Values(i).Value)
                    Next
                End If
            End With
            Me.ToolStrip1.Items.Add(oToolStripComb)
            AddHandler oToolStripComb.SelectedIndexChanged, AddressOf Me.OnSelectedIndexChanged
            If oToolStripComb.Items.Count > 0 Then
                oToolStripComb.SelectedIndex = 0
            End If
        Else
            Dim oToolStripButton As New ToolStripButton
            With oToolStripButton
                .Name = "Btn" & oFunc.KeyValue
                .Image = OnGetImage(oFunc)
                .ImageTransparentColor = System.Drawing.Color.Magenta
                .Size = New System.Drawing.Size(51, 22)
                .Text = oFunc.GetButtonText
                .Tag = oFunc
                If Me.ButtonImageSizeType = lbeButtonImageSizeType.SmallIcon Then
                Else
                    .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    .TextImageRelation = TextImageRelation.ImageAboveText
                End If
            End With
            Me.ToolStrip1.Items.Add(oToolStripButton)
            AddHandler oToolStripButton.Click, AddressOf Me.OnButton_Click
        End If


    End Sub
    ''' <summary>
    ''' Adds a top-level drop-down button for a function that has sub-functions and returns it so
    ''' the caller can fill its menu; its own click is wired to raise ExecuteFunc just like a plain
    ''' button.
    ''' </summary>
    Protected Function OnAddDropDownButton(ByVal oFunc As lbDataAccessHelper.lbnUserRight.CFunc) As System.Windows.Forms.ToolStripDropDownButton
        Dim oToolStripButton As New ToolStripDropDownButton
        With oToolStripButton
            .Name = "Btn" & oFunc.KeyValue
            .Image = OnGetImage(oFunc)
            .ImageTransparentColor = System.Drawing.Color.Magenta
            .Size = New System.Drawing.Size(51, 22)
            .Text = oFunc.GetButtonText
            .Tag = oFunc
        End With
        Me.ToolStrip1.Items.Add(oToolStripButton)
        AddHandler oToolStripButton.Click, AddressOf Me.OnButton_Click
        Return oToolStripButton
    End Function
    ''' <summary>
    ''' Creates a tagged menu item and adds it under a tool strip, a drop-down button or another
    ''' menu item, chosen by the parent's runtime type; any other parent puts it on this control's
    ''' strip.
    ''' </summary>
    Protected Function OnAddOneMenuStripItem(ByVal oParent As Object, ByVal oFunc As lbDataAccessHelper.lbnUserRight.CFunc) As System.Windows.Forms.ToolStripMenuItem
        Dim oToolStripMenuItem As New ToolStripMenuItem
        With oToolStripMenuItem
            .Name = "Btn" & oFunc.KeyValue
            .Image = OnGetImage(oFunc)
            .ImageTransparentColor = System.Drawing.Color.Magenta
            .Size = New System.Drawing.Size(51, 22)
            .Text = oFunc.GetButtonText
            .Tag = oFunc
        End With
        If TypeOf oParent Is System.Windows.Forms.ToolStrip Then
            DirectCast(oParent, ToolStrip).Items.Add(oToolStripMenuItem)
        ElseIf TypeOf oParent Is System.Windows.Forms.ToolStripDropDownButton Then
            DirectCast(oParent, ToolStripDropDownButton).DropDownItems.Add(oToolStripMenuItem)
        ElseIf TypeOf oParent Is System.Windows.Forms.ToolStripMenuItem Then
            DirectCast(oParent, ToolStripMenuItem).DropDownItems.Add(oToolStripMenuItem)
        Else
            Me.ToolStrip1.Items.Add(oToolStripMenuItem)
        End If
        AddHandler oToolStripMenuItem.Click, AddressOf Me.OnButton_Click
        Return oToolStripMenuItem
    End Function
    ''' <summary>
    ''' Builds a menu tree depth first: each function of the sorted array is added under oParent,
    ''' and when it has sub-functions they are added under the new item by a recursive call. No
    ''' rights are checked here; pSetRights sets the enabled state afterwards.
    ''' </summary>
    Protected Sub OnAddMenuStripItem(ByVal oParent As Object, ByVal oFuncs As lbDataAccessHelper.lbnUserRight.CFuncCollection)
        Dim oToolStripMenuItem As New ToolStripMenuItem
        Dim oFunc As lbDataAccessHelper.lbnUserRight.CFunc
        Dim aryButtons() As lbDataAccessHelper.lbnUserRight.CFunc = oFuncs.ToSortedArray
        For i As Integer = 0 To aryButtons.GetUpperBound(0)
            oFunc = aryButtons(i)
            Dim oItem As ToolStripMenuItem = Me.OnAddOneMenuStripItem(oParent, oFunc)
            Dim oSubFuncs As lbDataAccessHelper.lbnUserRight.CFuncCollection = oFunc.GetSubFuncs(True)
            If oSubFuncs.Count > 0 Then
                Me.OnAddMenuStripItem(oItem, oSubFuncs)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Reads the cached field rather than the ImageList property, so it finds nothing unless the
    ''' cache was filled first. The icon key follows the size type, and any other value uses the
    ''' small key; a key missing from the list gives Nothing rather than an error.
    ''' </summary>
    Protected Function OnGetImage(ByVal oFunc As lbDataAccessHelper.lbnUserRight.CFunc) As System.Drawing.Image
        If Not Me.m_ImageList Is Nothing Then
            Select Case Me.m_ButtonImageSizeType
                Case lbeButtonImageSizeType.MiddleIcon
                    If Me.m_ImageList.Images.ContainsKey(oFunc.MiddleIcon) Then
                        Return Me.m_ImageList.Images(oFunc.MiddleIcon)
                    End If
                Case lbeButtonImageSizeType.BigIcon
                    If Me.m_ImageList.Images.ContainsKey(oFunc.BigIcon) Then
                        Return Me.m_ImageList.Images(oFunc.BigIcon)
                    End If
                Case Else
                    If Me.m_ImageList.Images.ContainsKey(oFunc.SmallIcon) Then
                        Return Me.m_ImageList.Images(oFunc.SmallIcon)
                    End If
            End Select
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Rebuilds the strip from oFuncs in sorted order with layout suspended. Only visible functions
    ''' that pass CheckRight are built, with a separator before each one except the first. In the
    ''' all-buttons mode every function becomes a flat button or combo box; otherwise a function
    ''' with sub-functions becomes a drop-down button carrying its menu tree. Errors are shown in a
    ''' message box, and layout is always resumed.
    ''' </summary>
    Public Sub AddButtons(ByVal oFuncs As lbDataAccessHelper.lbnUserRight.CFuncCollection, ByVal e As CAddButtonArgs)
        Me.m_BeginUpdating = True

        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        Try
            ' Reading the property fills the image cache that OnGetImage depends on; without this,
            ' items built after a cache reset would get no images.
            Dim imglist As System.Windows.Forms.ImageList = Me.ImageList
            Me.ToolStrip1.ShowItemToolTips = False
            Me.ToolStrip1.Items.Clear()
            Dim iButtonCount As Integer = 0
            Dim oToolStripDropDownButton As ToolStripDropDownButton = Nothing
            Dim aryButtons() As lbDataAccessHelper.lbnUserRight.CFunc = oFuncs.ToSortedArray
            If Not aryButtons Is Nothing Then
                Dim oSubFuncs As lbDataAccessHelper.lbnUserRight.CFuncCollection
                Dim oFunc As lbDataAccessHelper.lbnUserRight.CFunc
                For i As Integer = 0 To aryButtons.GetUpperBound(0)
                    oFunc = aryButtons(i)
                    If oFunc.Visible AndAlso Me.CheckRight(oFunc) Then
                        If iButtonCount > 0 Then
                            Me.OnAddSeparator()
                        End If
                        If e.CreateButtonMode = lbeCreateButtonMode.AllButtonAsToolStripButton Then
                            Me.OnAddButton(oFunc)
                        Else
                            oSubFuncs = oFunc.GetSubFuncs(True)
                            If oSubFuncs.Count > 0 Then
                                oToolStripDropDownButton = Me.OnAddDropDownButton(oFunc)
                                If oSubFuncs.Count > 0 Then
                                    Me.OnAddMenuStripItem(oToolStripDropDownButton, oSubFuncs)
                                End If
                            Else
                                Me.OnAddButton(oFunc)
                            End If
                        End If
                        iButtonCount = iButtonCount + 1
                    End If
                Next
            End If
            ' Runs after building so that the dictionary-based rights rule, not just CheckRight,
            ' sets each item's enabled state.
            Me.pSetRights()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "CtlToolBar.AddButtons")
        Finally
            Me.ToolStrip1.ResumeLayout(False)
            Me.ToolStrip1.PerformLayout()
            Me.ResumeLayout(False)
            Me.PerformLayout()
            Me.m_BeginUpdating = False
        End Try
    End Sub
    Protected Sub OnAddSeparator()
        Dim oToolStripSeparator As New ToolStripSeparator
        ' The name counts from the current item count; for example, a separator added when three
        ' items exist is named TStripSeparator4.
        oToolStripSeparator.Name = "TStripSeparator" & Me.ToolStrip1.Items.Count + 1
        oToolStripSeparator.Size = New System.Drawing.Size(6, 25)
        oToolStripSeparator.Tag = Nothing
        AddHandler oToolStripSeparator.Click, AddressOf Me.OnButton_Click
        Me.ToolStrip1.Items.Add(oToolStripSeparator)
    End Sub
    ''' <summary>
    ''' Copies the color onto the inner strip so the control and the strip match.
    ''' </summary>
    Public Overrides Property BackColor As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(value As System.Drawing.Color)
            MyBase.BackColor = value
            Me.ToolStrip1.BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Marks the first top-level item whose name contains "Save", ignoring case, with a trailing
    ''' asterisk when data has changed, and removes the mark when it has not. For example, "Save"
    ''' with True becomes "Save*", and "Save*" with False becomes "Save" again. Text that already
    ''' matches the state is left alone, and later matching items are never touched.
    ''' </summary>
    Public Sub SetDataChanged(ByVal bDataChanged As Boolean)
        Dim oToolStripItem As ToolStripItem
        For Each oToolStripItem In Me.ToolStrip1.Items
            If InStr(oToolStripItem.Name, "Save", CompareMethod.Text) > 0 Then
                Dim sText As String = oToolStripItem.Text
                If MyRight(sText, 1) = "*" Then
                    If Not bDataChanged Then
                        oToolStripItem.Text = MyLeft(sText, Len(sText) - 1)
                    End If
                Else
                    If bDataChanged Then
                        oToolStripItem.Text = sText & "*"
                    End If
                End If
                Exit Sub
            End If
        Next
    End Sub
    Public Sub UpdateButtonState(ByVal sFuncKey As String, ByVal bEnabled As Boolean)
        Dim oToolStripItem As ToolStripItem = Nothing
        Dim oDDL As lbDataAccessHelper.lbnUserRight.CFunc
        ' Stops at the first top-level item whose function key contains sFuncKey, ignoring case;
        ' for example, "Del" would match a "Delete" key. Every tagged top-level item is read as a
        ' function, and for a combo-box function the label comes first with the same tag.
        For i As Integer = 0 To Me.ToolStrip1.Items.Count - 1
            oToolStripItem = Me.ToolStrip1.Items(i)
            With oToolStripItem
                If Not .Tag Is Nothing Then
                    oDDL = .Tag
                    If InStr(oDDL.KeyValue, sFuncKey, CompareMethod.Text) > 0 Then
                        ' AttachUserRecord must have run first, because m_UserRecord is read
                        ' without a Nothing check. A missing right disables the item whatever
                        ' bEnabled says; a public function needs none.
                        If oDDL.IsPublic OrElse Me.m_UserRecord.CheckRight(oDDL.FuncID) Then
                            oToolStripItem.Enabled = bEnabled
                        Else
                            oToolStripItem.Enabled = False
                        End If
                        Exit Sub
                    End If
                End If
            End With
            oToolStripItem = Nothing
        Next

    End Sub

    Private Sub CtlToolBar_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' Applies the image scaling for whatever size type was set before the control loaded.
        Call OnSetBoolBarImageSize()
    End Sub

    Private Sub CtlToolBar_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        Call OnSetBoolBarImageSize()
    End Sub
    ''' <summary>
    ''' Sets only the inner strip's layout direction, not the control's own.
    ''' </summary>
    Public Sub SetRightToLeft()
        Me.ToolStrip1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
    End Sub
End Class
