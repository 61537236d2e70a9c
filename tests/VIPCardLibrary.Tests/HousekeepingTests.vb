Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardExample
Imports VIPCardLibrary
Imports VIPCardLibrary.Products

''' <summary>
''' Each unit row these tests add goes through CUnitTbl on a fresh application. In the expected
''' strings, 11 is the logged-on merchant's RegisterID and 12 is a second merchant set by hand.
''' </summary>
Public Class HousekeepingTests

    ''' <summary>Each test starts as a host's first application (units ask CProductTbl.DefaultTbl before a delete; gRestoreMaxID keeps its counter table).</summary>
    Public Sub New()
        ' xUnit builds a new instance of the class for each test, so this unbinding runs before
        ' every test here and not once for the whole class.
        UnbindDefaultTables()
    End Sub

    ''' <summary>
    ''' Stores one unit the way a screen does. A refused submit fails the test at once, naming the
    ''' unit. The returned record is kept by tests that later recycle, restore or purge that row.
    ''' </summary>
    Private Shared Function AddUnit(ByVal oTbl As CUnitTbl, ByVal sName As String) As CUnitTbl.CUnitRecord
        Dim oRec = CType(oTbl.NewRecord(lbeRecordState.NewAdd), CUnitTbl.CUnitRecord)
        oRec.UnitName = sName
        Assert.True(oRec.SubmitExtend(False), "unit not stored: " & sName)
        Return oRec
    End Function

    ''' <summary>
    ''' Reads the raw table without the library's merchant filter and renders each row as
    ''' RegisterID, then name, then "*" when DeleteFlag is 1. A recycled box of merchant 11 gives
    ''' "11box*". Sorting on RegisterID and name keeps the string stable, and sTable lets the same
    ''' rendering read the history table.
    ''' </summary>
    Private Shared Function Units(ByVal oApp As TExampleApplication, Optional ByVal sTable As String = "Prod_Unit") As String
        Dim dt = oApp.DB.GetDataTable("select RegisterID, UnitName, DeleteFlag from " & sTable & " order by RegisterID, UnitName")
        Return String.Join(",", dt.Rows.Cast(Of DataRow)().Select(Function(r) r(0) & r(1) & If(CInt(r(2)) = 1, "*", "")))
    End Function

    <Fact>
    Public Sub HousekeepingTouchesOnlyTheCurrentMerchant()
        Dim oApp = NewLoggedOnApp()
        ' Both tables share one application. Changing oOther's RegisterID to 12 makes the rows it
        ' adds belong to a second merchant, while oTbl keeps the logged-on one.
        Dim oTbl As New CUnitTbl(oApp), oOther As New CUnitTbl(oApp)
        oOther.ChangeRegisterID(12)
        AddUnit(oTbl, "box") : AddUnit(oTbl, "kg") : AddUnit(oOther, "pcs")
        Assert.True(oTbl.Exists("UnitName='kg'"))
        ' A bare name condition misses the other merchant's pcs row, while a condition that names
        ' RegisterID=12 finds it.
        Assert.False(TVIPCardTable.gExists(oApp, "Prod_Unit", "UnitName='pcs'"))
        Assert.True(TVIPCardTable.gExists(oApp, "Prod_Unit", "RegisterID=12 and UnitName='pcs'"))

        ' A window of one hour either side of Now covers the rows just added. Both of merchant
        ' 11's units are copied to Prod_Unit_HIS and leave the live table, and merchant 12's pcs
        ' stays.
        Assert.True(oTbl.BackupAndDelete(Now.AddHours(-1), Now.AddHours(1)))
        Assert.Equal("11box,11kg", Units(oApp, "Prod_Unit_HIS"))
        Assert.Equal("12pcs", Units(oApp))
        ' Without the history table nothing is deleted.
        AddUnit(oTbl, "mm")
        oApp.DB.ExecSql("drop table Prod_Unit_HIS")
        Assert.False(oTbl.BackupAndDelete(Now.AddHours(-1), Now.AddHours(1)))
        Assert.Equal("11mm,12pcs", Units(oApp))

        AddUnit(oTbl, "m")
        ' A window two to three days back matches none of today's rows, yet the call returns True:
        ' a delete that finds nothing still counts as success, and m is still there.
        Assert.True(oTbl.DeleteByDateRange(Now.AddDays(-3), Now.AddDays(-2)))
        Assert.True(oTbl.Exists("UnitName='m'"))
        Assert.True(oTbl.DeleteByDateRange(Now.AddHours(-1), Now.AddHours(1)))
        AddUnit(oTbl, "l")
        ' PutToRecycleByOwner only flags merchant 11's row, which shows as the "*" on l.
        ' EmptyByOwner then removes it outright and leaves 12pcs.
        oTbl.PutToRecycleByOwner()
        Assert.Equal("11l*,12pcs", Units(oApp))
        oTbl.EmptyByOwner()
        Assert.Equal("12pcs", Units(oApp))
        AddUnit(oTbl, "g")
        ' EmptyTable and then EmptyByRegisterID each remove merchant 11's fresh unit. Merchant
        ' 12's pcs survives every kind of delete in this test.
        Assert.True(oTbl.EmptyTable())
        AddUnit(oTbl, "t")
        Assert.True(oTbl.EmptyByRegisterID())
        Assert.Equal("12pcs", Units(oApp))

        ' Without a merchant nothing is deleted.
        Dim oNone As New CUnitTbl(oApp)
        ' OrElse stops at the first True, so the assertion holds only when each of the four
        ' deletes returns False for RegisterID 0.
        oNone.ChangeRegisterID(0)
        Assert.False(oNone.EmptyTable() OrElse oNone.EmptyByRegisterID() OrElse
                     oNone.DeleteByDateRange(Now.AddDays(-1), Now.AddDays(1)) OrElse oNone.BackupAndDelete(Now.AddDays(-1), Now.AddDays(1)))
        Assert.Equal("12pcs", Units(oApp))
    End Sub

    ''' <summary>
    ''' The bin keeps one counter row per merchant and table. An empty result string means there is
    ''' no counter row for merchant 11's Prod_Unit.
    ''' </summary>
    Private Shared Function BinCount(ByVal oApp As TExampleApplication) As String
        Dim dt = oApp.DB.GetDataTable("select DeletedRecordCount from Sys_Recycle where RegisterID=11 and TableName='Prod_Unit'")
        Return String.Join(",", dt.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))))
    End Function

    <Fact>
    Public Sub RecycleBinPutRestorePurge()
        Dim oApp = NewLoggedOnApp()
        Dim oTbl As New CUnitTbl(oApp)
        Dim oBox = AddUnit(oTbl, "box"), oKg = AddUnit(oTbl, "kg")
        ' Each PutToRecycle raises the bin counter by one, so two recycled units read "2".
        Assert.True(oBox.PutToRecycle())
        Assert.True(oKg.PutToRecycle())
        Assert.Equal("2", BinCount(oApp))
        ' LoadFromTable returns 0 because flagged rows are not loaded, yet both rows stay in the
        ' table with DeleteFlag set, as the "*" marks show.
        Assert.Equal(0, oTbl.LoadFromTable())
        Assert.Equal("11box*,11kg*", Units(oApp))

        Dim oGrid As New DataGridView
        ' FillGridRecycle binds a DataTable holding both recycled units. The names are sorted
        ' before comparing, so the grid's own row order does not matter.
        oTbl.FillGridRecycle(oGrid)
        Assert.Equal({"box", "kg"}, CType(oGrid.DataSource, DataTable).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("UnitName"))).OrderBy(Function(s) s))

        ' Restoring box lowers the counter to 1 and makes box loadable again, so LoadFromTable now
        ' returns 1.
        Assert.True(oBox.RestoreFromRecycle())
        Assert.Equal("1", BinCount(oApp))
        Assert.Equal(1, oTbl.LoadFromTable())
        ' A record not in the bin is not purged.
        Dim oLoaded = CType(oTbl.NewRecord(lbeRecordState.Unchanged), CUnitTbl.CUnitRecord)
        oLoaded.UnitID = oBox.UnitID
        oLoaded.GetDetail()
        Assert.False(oLoaded.DeleteFromRecycle())
        oLoaded.UnitID = oKg.UnitID
        oLoaded.GetDetail()
        ' Purging kg removes the row itself and brings the counter to 0, so only the restored box
        ' is left.
        Assert.True(oLoaded.DeleteFromRecycle())
        Assert.Equal("0", BinCount(oApp))
        Assert.Equal("11box", Units(oApp))

        ' CreateTableByName maps a stored table name back to its table class. For an unknown name
        ' it returns Nothing after exactly one message box, which AnswerMessageBoxes closes.
        Assert.IsType(Of CUnitTbl)(oApp.RecycleTbl.CreateTableByName("Prod_Unit"))
        Dim oTexts = AnswerMessageBoxes(Sub() Assert.Null(oApp.RecycleTbl.CreateTableByName("Nope")))
        Assert.Single(oTexts)
    End Sub

    <Fact>
    Public Sub RestoreMaxIDRaisesTheCounterAndResetToZero()
        Dim oApp = NewLoggedOnApp()
        Dim oTbl As New CUnitTbl(oApp)
        AddUnit(oTbl, "box") : AddUnit(oTbl, "kg")
        ' After two units, gRestoreMaxID reports the table's highest UnitID, 2. The counter then
        ' goes on at 3 and 4.
        Assert.Equal(2L, CIDGeneratorTbl.gRestoreMaxID(oTbl, "UnitID"))
        Assert.Equal(3L, CIDGeneratorTbl.gGenerateID(oTbl, "UnitID"))
        Assert.Equal(4L, CIDGeneratorTbl.gGenerateID(oTbl, "UnitID"))
        ' A counter above the real maximum is kept.
        Assert.Equal(2L, CIDGeneratorTbl.gRestoreMaxID(oTbl, "UnitID"))
        ' The counter stood at 4, above the maximum of 2, and it was not lowered, so the next ID
        ' is 5.
        Assert.Equal(5L, CIDGeneratorTbl.gGenerateID(oTbl, "UnitID"))
        ' Prod_Product keeps a counter of its own: its first ID is 1 while Prod_Unit's counter is
        ' at 5.
        Assert.Equal(1L, CIDGeneratorTbl.gGenerateID(oApp, "Prod_Product", "ProductID"))
        Dim oGen As New CIDGeneratorTbl(oApp)
        ' RestoreMaxIDToZero resets only the named table's counter. UnitID starts again at 1,
        ' while ProductID goes on to 2.
        oGen.RestoreMaxIDToZero("Prod_Unit")
        Assert.Equal(1L, CIDGeneratorTbl.gGenerateID(oTbl, "UnitID"))
        Assert.Equal(2L, CIDGeneratorTbl.gGenerateID(oApp, "Prod_Product", "ProductID"))
    End Sub

    <Fact>
    Public Sub BatchSubmitStopsAtTheFirstFailure()
        Dim oApp = NewLoggedOnApp()
        Dim oUnits As New CUnitTbl(oApp), oSettings As New Sales.CSettingTbl(oApp)
        Dim NewUnit = Function(s As String) As CUnitTbl.CUnitRecord
                          Dim r = CType(oUnits.NewRecord(lbeRecordState.NewAdd), CUnitTbl.CUnitRecord)
                          r.UnitName = s
                          Return r
                      End Function
        Dim oSetting = CType(oSettings.NewRecord(lbeRecordState.NewAdd), Sales.CSettingTbl.CSettingRecord)
        oSetting.FormName = "frmX" : oSetting.ControlName = "txtA" : oSetting.ControlValue = "1"
        Dim oBatch As New TBatchSubmit(oApp)
        ' The order matters: box, then a setting, then a second box that breaks the per-merchant
        ' name rule, then kg.
        oBatch.Add(NewUnit("box")) : oBatch.Add(oSetting) : oBatch.Add(NewUnit("box")) : oBatch.Add(NewUnit("kg"))
        Assert.False(oBatch.SubmitExtend())
        ' Only the first box is stored, and the setting added before the failure is kept. So
        ' records ahead of the failing one stay stored, and kg, which comes after it, is never
        ' written.
        Assert.Equal("11box", Units(oApp))
        Assert.Equal("txtA=1", String.Join(",", oApp.DB.GetDataTable("select ControlName, ControlValue from Sys_Setting").Rows.Cast(Of DataRow)().Select(Function(r) r(0) & "=" & r(1))))

        ' Loaded rows, changed and submitted together.
        oBatch.Clear()
        oUnits.LoadFromTable()
        CType(oUnits.Rows(0), CUnitTbl.CUnitRecord).UnitName = "case"
        ' Clear empties the batch, and AddFrom takes the loaded rows, here box renamed to case.
        ' One Submit then updates that row and inserts kg together.
        oBatch.AddFrom(oUnits)
        oBatch.Add(NewUnit("kg"))
        Assert.True(oBatch.Submit())
        Assert.Equal("11case,11kg", Units(oApp))
    End Sub

    ''' <summary>Runs oAction, then deletes the workstation files and (empty) folders a host keeps beside the program.</summary>
    Private Shared Sub WithStartupFiles(ByVal oAction As Action)
        Try
            oAction()
        Finally
            ' This runs in Finally, so it cleans up even when the action throws. File.Delete does
            ' nothing for a missing file, and a folder is removed only when it is empty, so other
            ' content beside the program is kept.
            For Each sName In {"UserData.dat", "MySetting.ini"}
                IO.File.Delete(IO.Path.Combine(Application.StartupPath, sName))
            Next
            For Each sDir In {"Bak", "FileLog", "Icons", "MyDocuments"}.Select(Function(s) IO.Path.Combine(Application.StartupPath, s))
                If IO.Directory.Exists(sDir) AndAlso Not IO.Directory.EnumerateFileSystemEntries(sDir).Any() Then IO.Directory.Delete(sDir)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub WorkstationFileWrittenAndReadBack()
        WithStartupFiles(
            Sub()
                Dim oApp = NewApp()
                Dim oData As New CUserData(oApp)
                ' A CUserData with nothing loaded and no ID set asks for a unique ID.
                Assert.True(oData.NeedUniqueIntID())
                ' StoredCpuID takes this machine's CPU ID. Because of that, the data read back
                ' below counts as this machine's own, and NeedUniqueIntID turns False.
                oData.UniqueIntID = 7 : oData.PCLocationID = "3" : oData.StoredCpuID = CUserData.gGetCpuID()
                oData("Printer") = "P1" : oData("Scale") = "COM2"
                Assert.True(oData.DataChanged)
                ' Save writes UserData.dat under FileManager.AppPath and clears DataChanged.
                Assert.True(oData.Save())
                Assert.False(oData.DataChanged)
                Assert.True(IO.File.Exists(IO.Path.Combine(oApp.FileManager.AppPath, "UserData.dat")))

                Dim oBack As New CUserData(oApp)
                Assert.True(oBack.Load())
                ' The ID comes back as "7" after CStr. A key that was never set, None, reads as an
                ' empty string rather than failing.
                Assert.Equal({"7", "3", "P1", "COM2", ""}, {CStr(oBack.UniqueIntID), oBack.PCLocationID, oBack("Printer"), oBack("Scale"), oBack("None")})
                Assert.False(oBack.NeedUniqueIntID())
                ' Setting the same value changes nothing; another machine's CPU asks for a new ID.
                oBack.PCLocationID = "3"
                Assert.False(oBack.DataChanged)
                oBack.StoredCpuID = "another-cpu"
                Assert.True(oBack.DataChanged AndAlso oBack.NeedUniqueIntID())
            End Sub)
    End Sub

    <Fact>
    Public Sub ProgramFoldersAndIniFile()
        WithStartupFiles(
            Sub()
                Dim sPath = IO.Path.Combine(IO.Path.GetTempPath(), "vipcard-i6-" & Guid.NewGuid().ToString("N"))
                ' A fresh folder under the temp path for each run. The Finally below deletes it
                ' recursively with everything in it.
                Try
                    ' Constructing CFileManager creates the four working folders beneath the given
                    ' path.
                    Dim oFM As New CFileManager(sPath)
                    For Each sDir In {"Icons", "MyDocuments", "Bak", "FileLog"}
                        Assert.True(IO.Directory.Exists(IO.Path.Combine(sPath, sDir)), sDir)
                    Next
                    ' Folders end with the platform's separator: inside sPath under Mono too.
                    Assert.Equal(IO.Path.Combine(sPath, "DB"), oFM.DBPath)
                    ' The menu file is looked up under a Menus folder of the same base path.
                    Assert.Equal(IO.Path.Combine(sPath, "Menus", "FuncList.mnu"), oFM.GetMenuFile())
                    ' SetDBPath replaces the database folder outright, and DBPath returns the
                    ' given path as it is.
                    oFM.SetDBPath("/data/db")
                    Assert.Equal("/data/db", oFM.DBPath)

                    ' Writing Left twice keeps the last value, 15.
                    oFM.Ini.WriteValue("frmMain", "Left", "10")
                    oFM.Ini.WriteValue("frmMain", "Top", "20")
                    oFM.Ini.WriteValue("frmMain", "Left", "15")
                    ' A separate CIni opened on MySetting.ini beside the program reads those
                    ' values, so FileManager.Ini writes that file and not one under sPath. A
                    ' missing section yields the default that is passed in.
                    Dim oIni As New CIni(IO.Path.Combine(Application.StartupPath, "MySetting.ini"))
                    Assert.Equal({"15", "20", "none"}, {oIni.ReadValue("frmMain", "Left", ""), oIni.ReadValue("frmMain", "Top", ""), oIni.ReadValue("frmOther", "Left", "none")})
                Finally
                    IO.Directory.Delete(sPath, True)
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' Press calls OnKeyDown directly, so a key reaches the form's KeyDown handlers without real
    ''' keyboard input.
    ''' </summary>
    Private Class KeyFormI6
        Inherits Form
        Public Sub Press(ByVal eKey As Keys)
            OnKeyDown(New KeyEventArgs(eKey))
        End Sub
    End Class

    ''' <summary>A form named frmI6Setting with one control of each kind TFormSetting keeps.</summary>
    Private Shared Function NewSettingForm(ByVal oApp As TExampleApplication, ByRef oSet As TFormSetting) As Form
        ' Both calls build a form with the same name, so the second form reads what the first
        ' stored under frmI6Setting. oSet comes back ByRef so the test can call ReadlastValues and
        ' StoreLastValues on it.
        Dim oForm As New Form With {.Name = "frmI6Setting", .Size = New Drawing.Size(400, 300)}
        Dim oSplit As New SplitContainer With {.Name = "split", .Dock = DockStyle.Fill}
        oForm.Controls.Add(oSplit)
        oSplit.Panel1.Controls.AddRange({New TextBox With {.Name = "txtName"}, New CheckBox With {.Name = "chkVip"},
                                        New ComboBox With {.Name = "cboKind"}, New lbDataAccessHelper.lbnDataAccess.CtlTextEditor With {.Name = "edtNote"}})
        oSet = New TFormSetting(oApp, oForm)
        ' The SplitContainer is registered too, so its SplitterDistance is kept along with each
        ' editor inside Panel1.
        oSet.Add(oSplit)
        For Each c As Control In oSplit.Panel1.Controls
            oSet.Add(c)
        Next
        Return oForm
    End Function

    <Fact>
    Public Sub FormStateStoredAndRestored()
        WithStartupFiles(
            Sub()
                Dim oApp = NewApp()
                Dim oSet As TFormSetting = Nothing
                Dim oForm = NewSettingForm(oApp, oSet)
                oForm.Show()
                Dim Ctl = Function(f As Form, s As String) f.Controls.Find(s, True)(0)
                ' Controls(0) is the SplitContainer, the only control added directly to the form.
                CType(oForm.Controls(0), SplitContainer).SplitterDistance = 120
                Ctl(oForm, "txtName").Text = "Zhang" : CType(Ctl(oForm, "chkVip"), CheckBox).Checked = True
                Ctl(oForm, "cboKind").Text = "Gold" : CType(Ctl(oForm, "edtNote"), lbDataAccessHelper.lbnDataAccess.CtlTextEditor).EditorValue = "memo"
                oForm.Close()  ' closing stores the values

                Dim oForm2 = NewSettingForm(oApp, oSet)
                oForm2.Show()
                ' ReadlastValues runs after Show and brings back 120 for the splitter and each
                ' editor's value.
                oSet.ReadlastValues()
                Assert.Equal({"120", "Zhang", "True", "Gold", "memo"},
                             {CStr(CType(oForm2.Controls(0), SplitContainer).SplitterDistance), Ctl(oForm2, "txtName").Text,
                              CStr(CType(Ctl(oForm2, "chkVip"), CheckBox).Checked), Ctl(oForm2, "cboKind").Text,
                              CStr(CType(Ctl(oForm2, "edtNote"), lbDataAccessHelper.lbnDataAccess.CtlTextEditor).EditorValue)})
                ' Values stored explicitly are not stored again on close.
                Ctl(oForm2, "txtName").Text = "Li"
                oSet.StoreLastValues()
                Ctl(oForm2, "txtName").Text = "Wang"
                oForm2.Close()
                ' The stored key is the control name, under a section named after the form.
                Assert.Equal("Li", oApp.FileManager.Ini.ReadValue("frmI6Setting", "txtName", ""))
            End Sub)
    End Sub

    <Fact>
    Public Sub EscapeAsksBeforeClosing()
        Dim oApp = NewApp()
        Dim oForm As New KeyFormI6
        Dim oOp As New TFormCommonOp(oApp, oForm)
        oForm.Show()
        ' Creating TFormCommonOp turns on KeyPreview, so key presses reach the form before its
        ' controls.
        Assert.True(oForm.KeyPreview)
        ' F10 raises no message box, while Escape below raises one question.
        Assert.Empty(AnswerMessageBoxes(Sub() oForm.Press(Keys.F10)))
        ' Closing the question answers No: the form stays.
        Assert.Single(AnswerMessageBoxes(Sub() oForm.Press(Keys.Escape)))
        Assert.False(oForm.IsDisposed)
        ' Answering Yes closes the form.
        Dim oTimer As New Timer With {.Interval = 50}
        AddHandler oTimer.Tick, Sub()
                                    For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.GetType().Name.Contains("MessageBox")).ToList()
                                        f.Controls.OfType(Of Button)().First(Function(b) b.Text.Contains("Yes")).PerformClick()
                                    Next
                                End Sub
        oTimer.Start()
        oForm.Press(Keys.Escape)
        oTimer.Dispose()
        Assert.True(oForm.IsDisposed)
    End Sub

    <Fact>
    Public Sub SettingsPerUserFormTabAndControl()
        Dim oApp = NewLoggedOnApp()
        Dim oTbl As New Sales.CSettingTbl(oApp)
        ' Stores one setting row keyed by form, tab and control.
        Dim Store = Function(sForm As String, nTab As Integer, sControl As String, sValue As String) As Boolean
                        Dim r = CType(oTbl.NewRecord(lbeRecordState.NewAdd), Sales.CSettingTbl.CSettingRecord)
                        r.FormName = sForm : r.TabID = nTab : r.ControlName = sControl : r.ControlValue = sValue
                        Return r.SubmitExtend(False)
                    End Function
        ' Another tab or another form makes a distinct key, but repeating frmMember, tab 0,
        ' txtCard is refused.
        Assert.True(Store("frmMember", 0, "txtCard", "8001"))
        Assert.True(Store("frmMember", 1, "txtCard", "8002"))
        Assert.True(Store("frmOrder", 0, "txtCard", "8003"))
        Assert.False(Store("frmMember", 0, "txtCard", "9999"))
        ' Another user's row is neither loaded nor emptied.
        oApp.DB.ExecSql("insert into Sys_Setting (RegisterID, OpUserID, SettingID, FormName, ControlName, ControlValue) values (11, 999, 99, 'frmMember', 'txtCard', 'x')")
        ' LoadFromTable returns only the three rows the test stored, not the row of user 999, and
        ' the first of them holds 8001.
        Assert.Equal(3, oTbl.LoadFromTable())
        Assert.Equal("8001", CType(oTbl.Rows(0), Sales.CSettingTbl.CSettingRecord).ControlValue)
        ' EmptyByOwner removes those three rows, so the only value left in Sys_Setting is the
        ' other user's "x".
        oTbl.EmptyByOwner()
        Assert.Equal("x", CStr(oApp.DB.GetDataTable("select ControlValue from Sys_Setting").Rows.Cast(Of DataRow)().Single()(0)))
    End Sub

    ''' <summary>Units joined to the recycle counts, which carry RegisterID and DeleteFlag of their own.</summary>
    Private Class UnitBinEnquiryI6
        Inherits TVIPMultiTblEnquiry
        Public Sub New(ByVal oTbl As CUnitTbl)
            MyBase.New(oTbl, lbeEnquiryFieldGetOption.SelectAll)
        End Sub
        ''' <summary>
        ''' The segment names Prod_Unit as u. Setting TableAlias to u lets the enquiry below return
        ''' box alone with no database error, even though Sys_Recycle has columns of the same names.
        ''' </summary>
        Protected Overrides Function OnGetConnectSegment() As String
            Return "Prod_Unit u left join Sys_Recycle r on r.RegisterID=u.RegisterID and r.TableName='Prod_Unit'"
        End Function
    End Class

    <Fact>
    Public Sub EnquiriesAndUniquenessPerMerchant()
        Dim oApp = NewLoggedOnApp()
        Dim oTbl As New CUnitTbl(oApp), oOther As New CUnitTbl(oApp)
        oOther.ChangeRegisterID(12)
        ' kg is recycled at once, so only box is live for merchant 11, and pcs belongs to merchant
        ' 12.
        AddUnit(oTbl, "box") : AddUnit(oTbl, "kg").PutToRecycle() : AddUnit(oOther, "pcs")
        Dim Names = Function(dt As DataTable) String.Join(",", dt.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("UnitName"))))
        ' The plain enquiry leaves out both the recycled kg and merchant 12's pcs.
        Assert.Equal("box", Names(New TVIPEnquiry(oTbl, True).GetDataTable()))
        oTbl.TableAlias = "u"
        Assert.Equal("box", Names(New UnitBinEnquiryI6(oTbl).GetDataTable()))
        Assert.False(oApp.DB.HasError())

        ' The same name is refused twice in one merchant (the recycled row counts), accepted in another.
        Dim oDup = CType(oTbl.NewRecord(lbeRecordState.NewAdd), CUnitTbl.CUnitRecord)
        oDup.UnitName = "kg"
        ' The recycled kg still blocks a new kg in merchant 11. The error message carries the
        ' bracketed description of the unique key.
        Assert.False(oDup.SubmitExtend(False))
        Assert.Contains("[店面拥有者 + 单位名称]", oApp.DB.Errors(0).Message)
        AddUnit(oOther, "kg")
        ' Merchant 12 may hold a kg next to merchant 11's recycled one.
        Assert.Equal("11box,11kg*,12kg,12pcs", Units(oApp))
    End Sub

    ''' <summary>
    ''' Adds one field definition, with a data length of 20, to the user table that oTbl was built
    ''' for. The width mode and the search flag decide the editor layout checked later.
    ''' </summary>
    Private Shared Sub AddDefinedField(ByVal oTbl As Sys.CSysFieldTbl, ByVal eType As MyDataTEnum, ByVal sText As String, ByVal eWidth As Sys.lbeEditorWidthMode, ByVal eSearch As Enums.lbeYesNo)
        Dim r = CType(oTbl.NewRecord(lbeRecordState.NewAdd), Sys.CSysFieldTbl.CSysFieldRecord)
        r.FieldType = eType : r.FieldText = sText : r.DataLength = 20 : r.EditorWidthMode = eWidth : r.IsSearchField = eSearch
        Assert.True(r.SubmitExtend(False), sText)
    End Sub

    <Fact>
    Public Sub UserDefinedFieldsMakeTableAndEditors()
        Dim oApp = NewLoggedOnApp()
        Dim oSys As New Sys.CSysTableTbl(oApp)
        Dim oDef = CType(oSys.NewRecord(lbeRecordState.NewAdd), Sys.CSysTableTbl.CSysTableRecord)
        ' A member-type table definition for the current shop, stored but not yet created.
        oDef.TableType = Enums.lbeTableType.etMemberTbl : oDef.TableName = "会员扩展" : oDef.ShopID = oApp.OpShopID
        Assert.True(oDef.SubmitExtend(False))
        Dim oFieldTbl As New Sys.CSysFieldTbl(oApp, oDef)
        AddDefinedField(oFieldTbl, MyDataTEnum.tString, "颜色", Sys.lbeEditorWidthMode.Occupy1Col, Enums.lbeYesNo.是)
        AddDefinedField(oFieldTbl, MyDataTEnum.Real, "体重", Sys.lbeEditorWidthMode.Occupy1Col, Enums.lbeYesNo.否)
        AddDefinedField(oFieldTbl, MyDataTEnum.DateTime, "入会日", Sys.lbeEditorWidthMode.Occupy2Col, Enums.lbeYesNo.否)
        Assert.True(oSys.Exists("会员扩展"))
        ' FindByTableType gives 1 for the member type and -1 for a type with no definition.
        Assert.Equal({1, -1}, {oSys.FindByTableType(Enums.lbeTableType.etMemberTbl), oSys.FindByTableType(Enums.lbeTableType.etGiftTbl)})
        ' The actual table name stays empty while the definition is not marked created.
        Assert.Equal("", oSys.GetActualTableName(Enums.lbeTableType.etMemberTbl))

        ' The table is created from the definition, then marked created.
        Dim oCreator As New Sys.CCreateTableSql(oApp, Enums.lbeTableType.etMemberTbl, oDef.TableID)
        Dim oExpand As New Sales.CMemberTbl.CMemberExpandTbl(oApp, oCreator.TableName, Nothing)
        Assert.True(oCreator.CreateTable(oExpand))
        oDef.TableCreated = 1
        Assert.True(oDef.SubmitExtend(False))
        ' Only after TableCreated is saved does GetActualTableName return the name.
        Assert.Equal("zzz_MemberTbl_11_1", oSys.GetActualTableName(Enums.lbeTableType.etMemberTbl))
        ' CreateTable on a table that already exists returns False.
        Assert.False(oCreator.CreateTable(oExpand))

        ' A member's extra values stored and read back.
        oExpand.Fields("Field1").Value = "red" : oExpand.Fields("Field2").Value = 61.5 : oExpand.Fields("Field3").Value = #2024-03-05#
        Dim oRec = CType(oExpand.NewRecord(lbeRecordState.NewAdd), Sales.CMemberTbl.CMemberExpandTbl.CMemberExpandRecord)
        oRec.MemberID = 5
        Assert.True(oRec.SubmitExtend(False))
        Dim oBack As New Sales.CMemberTbl.CMemberExpandTbl(oApp, "zzz_MemberTbl_11_1", Nothing)
        Dim oRead = CType(oBack.NewRecord(lbeRecordState.Unchanged), Sales.CMemberTbl.CMemberExpandTbl.CMemberExpandRecord)
        oRead.MemberID = 5
        ' GetDetail on a separate table object loads member 5's row into oBack.Fields, where the
        ' values are then read.
        Assert.True(oRead.GetDetail())
        ' Field2 comes back as 61.5, and Field3 is compared by date only.
        Assert.Equal({"red", "61.5", "2024-03-05"}, {CStr(oBack.Fields("Field1").Value), CStr(oBack.Fields("Field2").Value), CDate(oBack.Fields("Field3").Value).ToString("yyyy-MM-dd")})

        ' Editors: two columns, the date spans both; the search layout shows the search field only.
        Dim oPanel As New Panel With {.Size = New Drawing.Size(600, 400)}
        oBack.CreateEditorControls(oPanel)
        ' Controls are keyed by name, so each field must give exactly one control named after it,
        ' since ToDictionary throws on a duplicate.
        Dim oEd = oPanel.Controls.Cast(Of Control)().ToDictionary(Function(c) c.Name)
        Assert.Equal({"Field1", "Field2", "Field3"}, oEd.Keys.OrderBy(Function(s) s))
        ' Field1 and Field2 sit side by side on one row. Field3, at two columns wide, goes below
        ' them and is wider.
        Assert.True(oEd("Field2").Left > oEd("Field1").Left AndAlso oEd("Field2").Top = oEd("Field1").Top)
        Assert.True(oEd("Field3").Top > oEd("Field1").Top AndAlso oEd("Field3").Width > oEd("Field1").Width)
        Dim oSearch As New Panel With {.Size = New Drawing.Size(600, 400)}
        oBack.CreateEditorControls(oSearch, True)
        ' In the search layout only Field1, the one added with IsSearchField set to lbeYesNo.是,
        ' gets an editor.
        Assert.Equal("Field1", oSearch.Controls.Cast(Of Control)().Single().Name)

        ' The shop owner's user tables go with its user.
        oApp.CurrentUser.DropUserTables()
        ' sqlite_master lists the tables of the SQLite database, so a count of 0 means the table
        ' was dropped.
        Assert.Equal(0L, CLng(oApp.DB.GetDataTable("select count(*) from sqlite_master where name='zzz_MemberTbl_11_1'").Rows(0)(0)))
    End Sub

End Class
