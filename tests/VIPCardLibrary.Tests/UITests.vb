' Checks the library's WinForms pieces against a fresh example application with a logged-on user:
' toolbar, main menu creator, menu manager, function history, member panel, title banners, form
' helpers, grid layout, label help storage, work-type tree and the example's main window. Most
' tests first build a trade whose rights are a set of function IDs, register a small function tree
' on oApp.UR, and may then log on a clerk whose group holds a second ID set. A control is then
' hosted on a shown form, and the visible items are turned into a comma-joined string that is
' compared with the expected result. What a control shows follows from both sets: the shown
' results are the trade's IDs met with the group's.
Imports System.Drawing
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUserRight
Imports VIPCardLibrary
Imports VIPCardLibrary.HumanResources
Imports VIPCardExample

Public Class UITests

    ''' <summary>
    ''' The merchant's trade allows nTradeFuncs; the host registers under "会员管理" (300): 301 会员登记, a separator
    ''' (302), 303 会员删除; and 400 报表 at the top beside the example's 101 核心参数.
    ''' </summary>
    Private Shared Function UIAppWithFuncs(ByVal ParamArray nTradeFuncs() As Integer) As TExampleApplication
        ' The registrant of account "shop-a" is logged on, so the later Logon of a clerk in
        ' UILogonClerk uses that same account.
        Dim oApp = NewLoggedOnApp()
        Dim oTrade As CClientProfessionTbl.CClientProfessionRecord = New CClientProfessionTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        ' SetRights takes a dictionary, and each ID is mapped to itself here. ToDictionary throws
        ' on a repeated ID, so callers must pass distinct numbers.
        oTrade.SetRights(nTradeFuncs.ToDictionary(Function(n) n))
        Assert.True(oTrade.SubmitExtend(False))
        ' The functions are registered on oApp.UR only after the trade is stored. Parent 0 puts
        ' 300 and 400 at the top level, and 301 to 303 under 300, with 302 of separator type.
        With oApp.UR
            .AddFunc(300, 0, CFuncTypeList.Normal, "mnuMember", "会员管理")
            .AddFunc(301, 300, CFuncTypeList.Normal, "memAddMember", "会员登记")
            .AddFunc(302, 300, CFuncTypeList.Seperator, "memSep", "-")
            .AddFunc(303, 300, CFuncTypeList.Normal, "memDelete", "会员删除")
            .AddFunc(400, 0, CFuncTypeList.Normal, "mnuReport", "报表")
        End With
        Return oApp
    End Function

    ''' <summary>Logs on a clerk of a new group holding sGroupFuncs.</summary>
    Private Shared Sub UILogonClerk(ByVal oApp As TExampleApplication, ByVal sGroupFuncs As String)
        Dim oGroup As CUGroupTbl.CUGroupRecord = New CUGroupTbl(oApp, False).NewRecord(lbeRecordState.NewAdd)
        oGroup.GroupName = "clerks"
        oGroup.GroupType = Enums.lbeUserGroupType.用户创建
        ' The group's rights are a comma-separated list of function IDs, for example
        ' "300,303,400".
        oGroup.FuncIDList = sGroupFuncs
        Assert.True(oGroup.SubmitExtend(False))
        Dim oUser As CUserTbl.CUserRecord = New CUserTbl(oApp, True).NewRecord(lbeRecordState.NewAdd)
        oUser.WorkerNo = "0002" : oUser.Name = "clerk" : oUser.Password = "pw"
        oUser.GroupID = oGroup.GroupID : oUser.OpShopID = 1
        Assert.True(oUser.SubmitExtend(False))
        ' The clerk's logon replaces the registrant as oApp.CurrentUser. The tests then attach
        ' that user to the controls.
        Assert.True(oApp.Logon("shop-a", "0002", "pw"))
    End Sub

    ''' <summary>
    ''' Showing the form and pumping messages once gives the control a handle and a layout before
    ''' any assertion reads sizes or items. The caller disposes the form through Using.
    ''' </summary>
    Private Shared Function UIShow(ByVal oCtl As Control) As Form
        Dim oForm As New Form With {.Width = 640}
        oForm.Controls.Add(oCtl)
        oForm.Show()
        Application.DoEvents()
        Return oForm
    End Function

    Private Shared Function UINames(ByVal oItems As ToolStripItemCollection) As String
        ' Available is used rather than Visible because Visible reads false for items whose parent
        ' is not shown, such as drop-down items. Separators with no text show as empty entries,
        ' and a disabled item gets "(x)".
        Return String.Join(",", oItems.Cast(Of ToolStripItem)().Where(Function(i) i.Available).Select(Function(i) i.Text & If(i.Enabled, "", "(x)")))
    End Function

    <Fact>
    Public Sub ToolBarShowsTheUsersFunctionsAndRaisesThem()
        ' The trade allows 101, 300, 301 and 303 but not 400. 400 is registered but must not
        ' appear.
        Dim oApp = UIAppWithFuncs(101, 300, 301, 303)
        ' A public function is shown even though the trade does not list 500.
        oApp.UR.AddFunc(500, 0, CFuncTypeList.Normal, "sysSaveAll", "全部保存").IsPublic = True
        oApp.UR.AddFunc(600, 0, CFuncTypeList.Normal, "sysHidden", "隐藏").Visible = False
        Dim oBar As New CtlToolBar
        Using oForm = UIShow(oBar)
            oBar.AttachUserRecord(oApp.CurrentUser)
            ' The default CAddButtonArgs turns a function with sub-functions into a drop-down
            ' button.
            oBar.AddButtons(oApp.UR.Funcs.GetSubFuncs(True), New CAddButtonArgs())
            ' 400 is not in the trade, 600 is hidden; 300 has sub-functions and becomes a drop-down
            Assert.Equal("核心参数,,会员管理,,全部保存", UINames(oBar.ToolStripCtl.Items))
            Assert.IsType(Of ToolStripDropDownButton)(oBar.FindToolStripItem("mnuMember"))
            ' The drop-down keeps the separator 302, whose text is "-", between 301 and 303.
            Assert.Equal("会员登记,-,会员删除", UINames(CType(oBar.FindToolStripItem("mnuMember"), ToolStripDropDownButton).DropDownItems))

            Dim oRaised As New List(Of Integer)
            AddHandler oBar.ExecuteFunc, Sub(s, e) oRaised.Add(e.Func.FuncID)
            ' Items(1) is the empty entry between 核心参数 and 会员管理 in the expected string, so only
            ' the click on 101 should be recorded.
            oBar.FindToolStripItem("sysCoreParameter").PerformClick()
            oBar.ToolStripCtl.Items(1).PerformClick()       ' a separator raises nothing
            Assert.Equal({101}, oRaised.ToArray())

            ' Setting the changed state twice still yields a single "*". Clearing it restores the
            ' plain text.
            oBar.SetDataChanged(True) : oBar.SetDataChanged(True)
            ' The short key "SaveAll" reaches the item named "sysSaveAll". Likewise "sysCore"
            ' reaches "sysCoreParameter" in UpdateButtonState below.
            Assert.Equal("全部保存*", oBar.FindToolStripItem("SaveAll").Text)
            oBar.SetDataChanged(False)
            Assert.Equal("全部保存", oBar.FindToolStripItem("SaveAll").Text)

            oBar.UpdateButtonState("sysCore", False)
            Assert.False(oBar.FindToolStripItem("sysCoreParameter").Enabled)
            ' Turning it on again works because the user holds 101 in the trade.
            oBar.UpdateButtonState("sysCore", True)
            Assert.True(oBar.FindToolStripItem("sysCoreParameter").Enabled)
            oBar.UpdateButtonState("SaveAll", False)        ' public: no right asked, turned off and on again
            Assert.False(oBar.FindToolStripItem("SaveAll").Enabled)
            oBar.UpdateButtonState("SaveAll", True)
            Assert.True(oBar.FindToolStripItem("SaveAll").Enabled)

            ' For each size the bar must be at least 22 pixels taller than the icon: 32 needs 54
            ' and 48 needs 70.
            For Each t In {New With {.e = Enums.lbeButtonImageSizeType.MiddleIcon, .n = 32, .h = 54}, New With {.e = Enums.lbeButtonImageSizeType.BigIcon, .n = 48, .h = 70}}
                oBar.ButtonImageSizeType = t.e
                Assert.Equal(New Size(t.n, t.n), oBar.ToolStripCtl.ImageScalingSize)
                Assert.Equal(t.n, oBar.ImageList.ImageSize.Width)
                Assert.True(oBar.Height >= t.h)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ToolBarOfAClerkFollowsGroupAndTrade()
        Dim oApp = UIAppWithFuncs(101, 300, 301, 400)
        ' The trade holds 101, 300, 301 and 400, while the group holds 300, 303 and 400. Only 300
        ' and 400 are in both: 101 and 301 fail the group and 303 fails the trade.
        UILogonClerk(oApp, "300,303,400")
        Dim oBar As New CtlToolBar
        Using oForm = UIShow(oBar)
            oBar.AttachUserRecord(oApp.CurrentUser)
            ' In this mode 300 stays a plain button although it has sub-functions. The middle
            ' entry of the result has empty text and is disabled.
            oBar.AddButtons(oApp.UR.Funcs.GetSubFuncs(True), New CAddButtonArgs(Enums.lbeCreateButtonMode.AllButtonAsToolStripButton))
            ' 101 is in the trade only, not the group; no drop-downs in this mode
            Assert.Equal("会员管理,(x),报表", UINames(oBar.ToolStripCtl.Items))
            Assert.IsType(Of ToolStripButton)(oBar.FindToolStripItem("mnuMember"))
        End Using
    End Sub

    <Fact>
    Public Sub MainMenuHelpTreeMenuManagerAndNavigation()
        Dim oApp = UIAppWithFuncs(101, 300, 301, 302, 303)
        ' The group holds 300, 301 and 400, while the trade holds 101 and 300 to 303. The creator
        ' drops whatever either side refuses, which leaves only 300 with its child 301.
        UILogonClerk(oApp, "300,301,400")
        Using oForm As New Form
            Dim oStrip As New MenuStrip
            oForm.Controls.Add(oStrip)
            Dim oCreator As New CMainMenuCreator(oApp, oStrip, Nothing)
            oCreator.AddMenus(oApp.UR.Funcs.GetSubFuncs(True), New CMainMenuCreatorArgs())
            Assert.Equal("会员管理", UINames(oStrip.Items))
            ' The item is assigned to a ToolStripMenuItem variable by an implicit narrowing
            ' conversion.
            Dim oMember As ToolStripMenuItem = oStrip.Items(0)
            Assert.Equal("会员登记", UINames(oMember.DropDownItems))
            Dim oRaised As New List(Of Integer)
            AddHandler oCreator.ExecuteFunc, Sub(s, e) oRaised.Add(e.Func.FuncID)
            oMember.DropDownItems(0).PerformClick()
            Assert.Equal({301}, oRaised.ToArray())
            ' The help tree lists the functions the creator actually placed, here 300 and 301,
            ' sorted by ID.
            Assert.Equal({300, 301}, oCreator.GetHelpTreeFuncs().ToSortedArray().Select(Function(f) f.FuncID).ToArray())

            ' the menu manager keeps refused items, disabled; a public item is enabled
            oApp.UR.AddFunc(500, 0, CFuncTypeList.Normal, "sysSaveAll", "全部保存").IsPublic = True
            ' Unlike the creator, the manager keeps refused functions as disabled items. 101 is
            ' kept but disabled because the group lacks it, and 400 starts enabled.
            Dim oMgr As New TVIPMenuManager(oApp)
            Dim oBar As New MenuStrip
            oMgr.ToolStrip = oBar
            oMgr.AddFromFuncs(oApp.UR.Funcs.GetSubFuncs(True))
            Assert.Equal("核心参数(x),会员管理,报表,全部保存", UINames(oBar.Items))
            ' A public item takes whatever state is asked for, with no right check.
            oMgr.UpdateMenuItemState("SaveAll", True)       ' public: no right asked, turned on and off again
            Assert.True(oBar.Items(3).Enabled)
            oMgr.UpdateMenuItemState("SaveAll", False)
            Assert.False(oBar.Items(3).Enabled)
            ' 303 is disabled because the group lacks it, while the separator keeps its place.
            Assert.Equal("会员登记,,会员删除(x)", UINames(CType(oBar.Items(1), ToolStripMenuItem).DropDownItems))
            oMgr.UpdateMenuItemState("mnuMember", False)
            Assert.False(oBar.Items(1).Enabled)
            ' Asking to enable checks both sides. 400 is in the group but not the trade, and 101
            ' in the trade but not the group, so both end up off, as does 300 after it was turned
            ' off above.
            oMgr.UpdateMenuItemState("mnuReport", True)     ' the group has it, the trade not: turned off
            oMgr.UpdateMenuItemState("sysCore", True)
            Assert.Equal("核心参数(x),会员管理(x),报表(x),全部保存(x)", UINames(oBar.Items))
        End Using

        Dim oNav As New Sys.CFuncNavigate
        Dim oRun As New List(Of Integer)
        ' Each executed function is both logged and passed to the navigator, so navigation that
        ' re-executes a function also shows up in oRun.
        AddHandler oApp.UR.ExecuteFunc, Sub(s, e)
                                            oRun.Add(e.Func.FuncID)
                                            oNav.OnRecordMenuItemFunc(s, e)
                                        End Sub
        ' With no history both calls fail. OrElse calls GoPrevious only when GoBack returns false.
        Assert.False(oNav.GoBack() OrElse oNav.GoPrevious())
        ' Three bare top-level functions, type 0 with empty text, are added just to be executed.
        Dim aF() As CFunc = {701, 702, 703}.Select(Function(n) oApp.UR.AddFunc(n, 0, 0, "nav" & n, "")).ToArray()
        ' The functions run in the order 701, 702, 702, 703. The second 702 comes right after the
        ' first and is not stored again, so the history holds three entries.
        For Each i In {0, 1, 1, 2}
            aF(i).Execute(Me, lbeExecMethod.Normal)
        Next
        Assert.Equal(3, oNav.Count())
        ' From 703, going back twice re-executes 702 and then 701. A third step back has nowhere
        ' to go.
        Assert.True(oNav.GoBack() AndAlso oNav.GoBack())
        Assert.False(oNav.GoBack())
        ' Going forward re-executes 702 and 703. Moves through the history do not add entries, so
        ' the count stays 3.
        Assert.True(oNav.GoPrevious() AndAlso oNav.GoPrevious())
        Assert.False(oNav.GoPrevious())
        ' Trace of oRun: the four direct runs 701, 702, 702, 703, then back 702, 701, then forward
        ' 702, 703.
        Assert.Equal({701, 702, 702, 703, 702, 701, 702, 703}, oRun.ToArray())
        Assert.Equal(3, oNav.Count())
    End Sub

    <Fact>
    Public Sub MemberPanelEmptyAndBeforeInit()
        Dim oApp = NewLoggedOnApp()
        Using oCtl As New CtlMemberInfo()
            Dim oRec As Sales.CMemberTbl.CMemberRecord = New Sales.CMemberTbl(oApp, False, False).NewRecord(lbeRecordState.Added)
            ' Filling values before Init raises exactly one message box, which the helper answers
            ' and collects.
            Assert.Single(AnswerMessageBoxes(Sub() oCtl.SetValuesToControl(oRec)))      ' "Please call Init First"
            oCtl.Init(New Sales.CMemberTbl(oApp, False, False), True)
            ' With no members in the fresh database, the details panel stays hidden after Init.
            Assert.False(oCtl.Controls.Find("TableLayoutPanel1", True)(0).Visible)
        End Using
    End Sub

    ''' <summary>A fake opener first on PATH: it writes the target it is given to a file.</summary>
    Private Shared Function UIFakeOpener() As String
        ' A unique folder keeps runs of this test apart.
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "ui-opener-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(sDir)
        Dim sOut As String = IO.Path.Combine(sDir, "opened.txt")
        ' The shell script appends each argument list as one line, so every URL the control opens
        ' adds one line to opened.txt.
        IO.File.WriteAllText(IO.Path.Combine(sDir, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$@"" >> " & sOut & vbLf)
        ' The script must be executable to be found on PATH. Prepending the folder to PATH means
        ' this xdg-open is found before any system one.
        Process.Start("chmod", "+x " & IO.Path.Combine(sDir, "xdg-open")).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", sDir & ":" & Environment.GetEnvironmentVariable("PATH"))
        Return sOut
    End Function

    Private Shared Sub UIClick(ByVal oCtl As Control)
        ' OnMouseClick and OnClick are protected, so they are called through reflection. One click
        ' goes to the banner itself and one to its picLtd child, which together raise ClickMe
        ' twice.
        GetType(Control).GetMethod("OnMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oCtl, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oCtl.Controls.Find("picLtd", True)(0), {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub TitleBannersLayOutTheirImagesAndOpenTheURL()
        ' PATH is kept so that it can be restored at the end of the test.
        Dim sPath As String = Environment.GetEnvironmentVariable("PATH")
        Dim sOpened As String = UIFakeOpener()
        Dim oTitle As New CtlLtdTitle With {.LtdName = "Test Ltd", .LtdURL = "http://shop.example/a"}
        Using oForm = UIShow(oTitle)
            oTitle.Width = 400
            ' The banner's height stays 60 after the width is set.
            Assert.Equal(60, oTitle.Height)
            oTitle.LtdImg = New Bitmap(40, 40)
            ' A 40x40 image gets a 60x60 picture box, while a 120-wide image gets a 120-wide box.
            Assert.Equal(New Size(60, 60), oTitle.Controls.Find("picLtd", True)(0).Size)
            oTitle.LtdImg = New Bitmap(120, 40)
            Assert.Equal(120, oTitle.Controls.Find("picLtd", True)(0).Width)
            Using oBmp As New Bitmap(400, 60)
                oTitle.DrawToBitmap(oBmp, New Rectangle(0, 0, 400, 60))
                ' The name should be drawn to the right of the 120-wide picture. Pixels 125 to 224
                ' on the middle row are searched for a dark one.
                Assert.True(Enumerable.Range(125, 100).Any(Function(x) oBmp.GetPixel(x, 30).GetBrightness() < 0.3), "name not drawn")
            End Using
            Dim nClicks As Integer = 0
            AddHandler oTitle.ClickMe, Sub() nClicks += 1
            UIClick(oTitle)
            ' Both clicks also open the URL, which gives two lines in the opener's file.
            Assert.Equal(2, nClicks)
        End Using

        ' An empty URL makes the clicks raise ClickMe without opening anything. The file therefore
        ' still ends with exactly two lines.
        Dim oEx As New CtlLtdTitleEx With {.LtdURL = ""}
        Using oForm = UIShow(oEx)
            oEx.Width = 365
            oEx.LtdImg = New Bitmap(40, 40)
            oEx.MiddleImg = New Bitmap(100, 30)
            Assert.Equal(New Rectangle(0, 0, 40, 60), oEx.Controls.Find("picLtd", True)(0).Bounds)
            ' picMiddle is centred in the width left of picLtd: 40 + (365 − 40 − 100) / 2 = 152.5,
            ' which lands at 152.
            Assert.Equal(New Rectangle(152, 0, 100, 60), oEx.Controls.Find("picMiddle", True)(0).Bounds)
            Dim nClicks As Integer = 0
            AddHandler oEx.ClickMe, Sub() nClicks += 1
            UIClick(oEx)                                    ' no URL: raised, nothing opened
            Assert.Equal(2, nClicks)
        End Using
        ' The opener runs as a separate process, so the file is polled until both lines are there.
        Assert.True(WaitFor(Function() IO.File.Exists(sOpened) AndAlso IO.File.ReadAllLines(sOpened).Length = 2))
        Assert.Equal({"http://shop.example/a", "http://shop.example/a"}, IO.File.ReadAllLines(sOpened))
        Environment.SetEnvironmentVariable("PATH", sPath)
    End Sub

    <Fact>
    Public Sub FormOpsAndTableLayout()
        Using oForm As New Form With {.BackColor = Color.White}
            Dim oPanel As New Panel
            oPanel.Controls.Add(New TextBox)
            oForm.Controls.AddRange(New Control() {oPanel, New Button})
            ' The panel and the button, the form's direct children, are both disabled.
            Arithmetic.CFormOp.EnabledFormControls(oForm, False)
            Assert.Equal({False, False}, {oForm.Controls(0).Enabled, oForm.Controls(1).Enabled})
            ' Transparent leaves the colour unchanged, while an opaque colour is applied.
            Arithmetic.CFormOp.SetFormBackcolor(oForm, Color.Transparent)
            Assert.Equal(Color.White, oForm.BackColor)
            Arithmetic.CFormOp.SetFormBackcolor(oForm, Color.Red)
            Assert.Equal(Color.Red, oForm.BackColor)
        End Using

        ' 250 / 24 -> 10 rows; 300 / 4 -> columns 75 wide
        Dim oLayout As New TTableLayout(0, 4, New Size(300, 250), 24)
        Assert.Equal(10, oLayout.Rows)
        ' The first 1x1 cell takes column 0, row 0. Each cell starts one pixel in.
        Assert.Equal(New Point(1, 1), oLayout.GetFreeCell().Location)
        Dim oBig = oLayout.GetFreeCell(2, 2)
        ' The 2x2 block goes to columns 1 and 2 of rows 0 and 1: x = 75 + 1, width 2 × 75, height
        ' 2 × 24.
        Assert.Equal(New Rectangle(76, 1, 150, 48), oBig.GetBounds())
        ' The client area is one pixel smaller on each side: 150 − 2 by 48 − 2.
        Assert.Equal(New Size(148, 46), oBig.ClientSize)
        ' (0,3) runs off the grid, (1,0) meets the 2x2 block: the first fit is row 2
        Assert.Equal(New Point(1, 49), oLayout.GetLocation(oLayout.GetFreeCell(1, 3)))
        Dim oColumn = oLayout.GetFreeCell(20, 1)                   ' cut to the 10 rows: all of column 3
        ' The block starts at x = 3 × 75 + 1 = 226, and its 20 rows are cut to 10.
        Assert.Equal({226, 1, 10}, {oColumn.Location.X, oColumn.Location.Y, oColumn.CtlRows})
        ' Each column now holds a used cell, so no full-height block fits and the call returns
        ' Nothing.
        Assert.Null(oLayout.GetFreeCell(20, 1))
    End Sub

    <Fact>
    Public Sub LabelHelpIsKeptPerFormAndApplied()
        Dim oApp = NewLoggedOnApp()
        Dim NewForm = Function()
                          Dim f As New Form With {.Name = "frmUIHelp"}
                          Dim oPanel As New Panel
                          oPanel.Controls.Add(New InsightWindowLabel With {.Name = "lblB", .Note = "note B"})
                          f.Controls.AddRange(New Control() {New InsightWindowLabel With {.Name = "lblA", .Note = "note A"},
                                              New InsightWindowLabel With {.Name = "lblFixed", .LabelType = 1, .Note = "fixed"}, oPanel})
                          Return f
                      End Function
        ' Rows are ordered by key, and each is shown as section.key=value.
        Dim Rows = Function() String.Join(",", oApp.DB.GetDataTable("select SECTIONKEY, TKEY, TVALUE from VIP_INI_TABLE order by TKEY").Rows.Cast(Of DataRow)().Select(Function(r) r(0) & "." & r(1) & "=" & r(2)))
        Using f = NewForm()
            Dim oIni As New Sys.CIniTable(oApp)
            ' Notes of labels nested in the panel are stored too, while lblFixed, with LabelType
            ' 1, is not.
            oIni.LoadFromForm(f)
            Assert.Equal("frmUIHelp.lblA=note A,frmUIHelp.lblB=note B", Rows())
            Dim oRec As Sys.CIniTable.CIniRecord = New Sys.CIniTable.CIniRecord(oIni, "frmUIHelp", "lblB")
            oRec.TValue = "edited"
            Assert.True(oRec.SubmitExtend(False))
            ' Loading again does not overwrite an existing key, so the edited note of lblB
            ' survives.
            oIni.LoadFromForm(f)
            Assert.Equal("frmUIHelp.lblA=note A,frmUIHelp.lblB=edited", Rows())
        End Using
        Using f = NewForm()
            ' A fresh form gets the stored notes, and lblFixed keeps its own.
            Call New Sys.CIniTable(oApp).ApplyToForm(f)
            Dim Note = Function(s As String) CType(f.Controls.Find(s, True)(0), InsightWindowLabel).Note
            Assert.Equal({"note A", "edited", "fixed"}, {Note("lblA"), Note("lblB"), Note("lblFixed")})
        End Using
    End Sub

    <Fact>
    Public Sub WorkTypeTreeShowsShopsAndTheirWorkTypes()
        Dim oApp = NewLoggedOnApp()
        Dim oShop As Sales.CShopTbl.CShopRecord = New Sales.CShopTbl(oApp, False).NewRecord(lbeRecordState.NewAdd)
        ' Shop 2 is placed under shop 1.
        oShop.ShopID = 2 : oShop.ParentShopID = 1 : oShop.ShopName = "分店" : oShop.ShopOwnerUserID = 1
        Assert.True(oShop.SubmitExtend(False))
        Dim oTypes As New CWKTypeTbl(oApp, False)
        Dim oType As CWKTypeTbl.CWKTypeTblRecord = Nothing
        For Each t In {New With {.Shop = 1, .Name = "技师"}, New With {.Shop = 2, .Name = "前台"}}
            oType = oTypes.NewRecord(lbeRecordState.NewAdd)
            oType.ShopID = t.Shop : oType.PosiName = t.Name
            Assert.True(oType.SubmitExtend(False))
        Next
        Dim oTree As New TreeView
        Using oForm = UIShow(oTree)
            Dim oCtl As New VirtualControls.CWKTypeTreeViewControler(oApp, oTree)
            oCtl.LoadTreeView()
            ' The lambda is declared with an explicit type so that it can call itself for child
            ' nodes. Children are shown in brackets.
            Dim Show As Func(Of TreeNodeCollection, String) = Function(c) String.Join(",", c.Cast(Of TreeNode)().Select(Function(n) n.Text & If(n.Nodes.Count > 0, "[" & Show(n.Nodes) & "]", "")))
            ' Any name is allowed for shop 1's node. Inside it the branch shop 分店 with its work
            ' type 前台 comes before shop 1's 技师.
            Assert.Matches("^[^,\[]*\[分店\[前台\],技师\]$", Show(oTree.Nodes))
            ' Work-type nodes are keyed by shop ID, "_" and position ID. Selecting one publishes
            ' both IDs as strings through AppService.
            oTree.SelectedNode = oTree.Nodes.Find("2_" & oType.PosiID, True).Single()
            Assert.Equal({"2", CStr(oType.PosiID)}, {oApp.AppService("SelectedShopID"), oApp.AppService("SelectedPosiID")})
        End Using
    End Sub

    <Fact>
    Public Sub Example_MainWindowShowsTheUsersToolBarAndOpensCoreParameters()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "vipcard-ui-" & Guid.NewGuid().ToString("N") & ".db3")
        Dim oApp As New TExampleApplication(sFile)
        oApp.Init()
        ' On a fresh database this logon leaves a registry user logged on, which the next line
        ' checks.
        Assert.True(oApp.LogonExample("0007", "secret"))
        Assert.True(oApp.CurrentUser.IsRegistryUser())
        ' No licensed function yet: the toolbar stays empty.
        Using oMain As New frmExampleMain(oApp)
            oMain.Show()
            ' With no trade rights yet, the user's toolbar has no items.
            Assert.Equal("", UINames(oMain.Controls.OfType(Of CtlToolBar)().Single().ToolStripCtl.Items))
        End Using
        ' The trade's licence data lists the core parameters: a later start shows them and opens the form.
        Dim oTrade As CClientProfessionTbl.CClientProfessionRecord = New CClientProfessionTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        ' The trade record is tied to the registered profession, so the next start finds right
        ' 101.
        oTrade.ProfessionID = oApp.RegistryInfo.ProfessionID
        oTrade.SetRights(New Dictionary(Of Integer, Integer) From {{101, 101}})
        Assert.True(oTrade.SubmitExtend(False))
        ' A second application on the same file acts as a later start.
        Dim oAgain As New TExampleApplication(sFile)
        oAgain.Init()
        Assert.False(oAgain.LogonExample("0007", "wrong"))
        Assert.True(oAgain.LogonExample("0007", "secret"))
        Using oMain As New frmExampleMain(oAgain)
            oMain.Show()
            Application.DoEvents()
            Dim oBar As CtlToolBar = oMain.Controls.OfType(Of CtlToolBar)().Single()
            Assert.Equal("核心参数", UINames(oBar.ToolStripCtl.Items))
            Assert.Single(oMain.Controls.OfType(Of CtlMemberInfo)())
            ' Clicking the core-parameter button should open exactly one frmCoreParameter, which
            ' is then closed.
            oBar.FindToolStripItem("sysCoreParameter").PerformClick()
            Dim oParam As Form = Application.OpenForms.OfType(Of Sys.frmCoreParameter)().Single()
            oParam.Close()
        End Using
        ' The second start and logon must not add a second registry row.
        Assert.Equal(1L, CLng(oAgain.DB.GetDataTable("select count(*) from VIP_Registry").Rows(0)(0)))
    End Sub

End Class
