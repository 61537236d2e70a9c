Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sys
Imports VIPCardLibrary.Sys.Msg
Imports VIPCardLibrary.VIPServer.Registry
Imports VIPCardExample

''' <summary>
''' Exercises the library's settings-related records and tables end to end against a real database
''' app from NewLoggedOnApp or SettingsAppInFolder. Most tests create a row with NewRecord(Added),
''' write it with SubmitExtend(False), then read it back through a fresh Readonly record's GetDetail
''' or a table's LoadFromTable and compare. The backup tests and the branding test subclass library
''' base classes: SettingsZipTask supplies the zip and unzip steps the backup task delegates, and
''' SettingsAgentInfo leaves most branding values blank so the base class fallbacks can be checked.
''' Each test builds its own app. Each backup test also uses a GUID-named temp folder, so files left
''' over from other runs cannot change its results.
''' </summary>
Public Class SettingsTests

    ''' <summary>The merchant's VIP_CoreParameter row, as the cache sync leaves it: stored with defaults.</summary>
    Private Shared Function SettingsCoreRow(ByVal oApp As TExampleApplication) As CCoreParameterTbl.CCoreParameterRecord
        ' Only the payment name is set before the insert, so every other column keeps the value
        ' the insert gives it; the tests later compare against those values.
        Dim oRec As CCoreParameterTbl.CCoreParameterRecord = New CCoreParameterTbl(oApp, False).NewRecord(lbeRecordState.Added)
        ' Kept as the stored value so a later test can show that an unsubmitted in-memory change
        ' to this column never reaches the row.
        oRec.XF_PaymentName = "现金"
        Assert.True(oRec.SubmitExtend(False))
        Return oRec
    End Function

    ''' <summary>
    ''' No key field is set before GetDetail, so this helper reads back whichever core row the
    ''' lookup finds; the tests call it only where the merchant has one core row.
    ''' </summary>
    Private Shared Function SettingsReadCore(ByVal oApp As TExampleApplication) As CCoreParameterTbl.CCoreParameterRecord
        Dim oRec As CCoreParameterTbl.CCoreParameterRecord = New CCoreParameterTbl(oApp, False).NewRecord(lbeRecordState.Readonly)
        Assert.True(oRec.GetDetail())
        Return oRec
    End Function

    <Fact>
    Public Sub AGroupSubmitsOnlyItsColumnsAndTheFlagBits()
        Dim oApp = NewLoggedOnApp()
        Dim oRec = SettingsCoreRow(oApp)
        ' Read back later as CD_ReserveTimeBeforeFailed (30.0F), so this group property and that
        ' column are the same stored value.
        oRec.PlaceParams.预定过期保留时间 = 30
        ' Changed in memory only: PlaceParams, AuthorizeParams and OtherParams do not write this
        ' column, so the stored value stays the one from SettingsCoreRow.
        oRec.XF_PaymentName = "储值"                       ' another group's column, not submitted
        ' One edit is enough to set the group's Changed marker, which holds 255 cast to lbeYesNo.
        Assert.Equal(CType(255, lbeYesNo), oRec.PlaceParams.Changed)
        oRec.PlaceParams.SubmitExtend()
        oRec.AuthorizeParams.员工提成 = lbeYesNo.是
        ' Not an AuthorizeParams property, but it lives in the same BitArray1 byte as the employee
        ' flag, so submitting that group writes this bit as well.
        oRec.EnableSimplePayMode = True                     ' bit 1 of the same byte goes out with it
        oRec.AuthorizeParams.SubmitExtend()
        oRec.OtherParams.计次消费单位 = "次"
        oRec.OtherParams.SubmitExtend()
        Dim oBack = SettingsReadCore(oApp)
        Assert.Equal("次", oBack.OtherParams.计次消费单位)
        Assert.Equal(30.0F, oBack.CD_ReserveTimeBeforeFailed)
        Assert.Equal("现金", oBack.XF_PaymentName)
        ' The same stored bit read through its other property, which shows that the group flag and
        ' EnableEmployeeMention share storage.
        Assert.True(oBack.EnableEmployeeMention)
        Assert.True(oBack.EnableSimplePayMode)
        Assert.Equal(lbeYesNo.是, oBack.AuthorizeParams.员工提成)
        ' Bit 0 (1) from the employee flag plus bit 1 (2) from simple pay mode gives 1 + 2 = 3 in
        ' the raw column.
        Assert.Equal(3L, CLng(oApp.DB.GetDataTable("select BitArray1 from VIP_CoreParameter").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub FormSavesOnSwitchApplyAndClose()
        Dim oApp = NewLoggedOnApp()
        SettingsCoreRow(oApp)
        Dim nRaised As Integer = 0
        ' Counts CoreParamChanged raises; the check after OK expects exactly one raise in total
        ' across the list switch and the OK click.
        AddHandler oApp.CoreParamChanged, Sub() nRaised += 1
        Dim oForm As New frmCoreParameter(oApp, 0, False)
        oForm.Show()
        ' Lets the form's load processing run so the list and property grid are filled before the
        ' controls are searched.
        Application.DoEvents()
        ' Find searches nested containers (second argument True) and returns every match; the
        ' first one is used.
        Dim lv As ListView = oForm.Controls.Find("lv", True)(0)
        Dim grd As PropertyGrid = oForm.Controls.Find("grdProperty", True)(0)
        ' Nine parameter groups are listed; the group objects tested here are at index 0 (place),
        ' 1 (order) and 8 (outline).
        Assert.Equal(9, lv.Items.Count)
        ' The grid edits the group object of the selected list item; item 0 is selected on load,
        ' so the object is a CPlaceParams.
        CType(grd.SelectedObject, CPlaceParams).预定过期保留时间 = 45
        ' Selecting another item saves the pending group first, so the very next database read
        ' already shows 45.
        lv.Items(1).Selected = True
        Assert.Equal(45.0F, SettingsReadCore(oApp).CD_ReserveTimeBeforeFailed)
        CType(grd.SelectedObject, COrderParams).单据底部自定义内容 = "谢谢惠顾"
        ' OK saves the order group and also refreshes the app's cached CoreParameter, which the
        ' next asserts read without going to the database.
        CType(oForm.Controls.Find("OK_Button", True)(0), Button).PerformClick()
        Assert.Equal("谢谢惠顾", oApp.CoreParameter.DJ_OrderDefinedText)
        Assert.Equal(45.0F, oApp.CoreParameter.CD_ReserveTimeBeforeFailed)
        Assert.Equal(1, nRaised)
        lv.Items(8).Selected = True
        CType(grd.SelectedObject, COutlineParams).数量图表柱颜色 = Drawing.Color.Red
        ' Closing saves the outline group that is still pending; the colour is stored as its ARGB
        ' integer, which is why ToArgb is compared.
        oForm.Close()
        Assert.Equal(Drawing.Color.Red.ToArgb(), SettingsReadCore(oApp).OT_BarItemQtyColor)
        ' Shows that the close save did not overwrite the order text submitted earlier through OK.
        Assert.Equal("谢谢惠顾", SettingsReadCore(oApp).DJ_OrderDefinedText)
    End Sub

    ''' <summary>The host's backup task: zips the database file and unzips it back (BackupMode Zip).</summary>
    Private Class SettingsZipTask
        Inherits TAutoTaskBase
        Public Sub New(ByVal oApp As TCommonApplicationLib)
            MyBase.New(oApp)
        End Sub
        ''' <summary>
        ''' Deletes first because ZipArchiveMode.Create cannot open an existing file; File.Delete
        ''' does nothing when the file is absent, so the first backup also works.
        ''' </summary>
        Public Overrides Function OnMakeZipBackup(ByVal sSourDBFile As String, ByVal sDestZipFile As String) As Boolean
            IO.File.Delete(sDestZipFile)
            Using oZip = IO.Compression.ZipFile.Open(sDestZipFile, IO.Compression.ZipArchiveMode.Create)
                ' The entry gets the library's database file name, so a restore extracts it under
                ' the name the app expects.
                IO.Compression.ZipFileExtensions.CreateEntryFromFile(oZip, sSourDBFile, TVersionInfo.C_FirebirdClientDB)
            End Using
            Return True
        End Function
        Public Overrides Function OnRestoreZipBackup(ByVal sSourZipFile As String, ByVal sDestDBPath As String, ByVal sDestDBFile As String) As Boolean
            IO.Directory.CreateDirectory(sDestDBPath)
            Using oZip = IO.Compression.ZipFile.OpenRead(sSourZipFile)
                ' Takes the first entry, which is the single database file OnMakeZipBackup wrote,
                ' and overwrites any file already at the target.
                IO.Compression.ZipFileExtensions.ExtractToFile(oZip.Entries(0), sDestDBFile, True)
            End Using
            Return True
        End Function
    End Class

    ''' <summary>A merchant on a database file named and placed as the library expects it (DB\VIPCARDMANAGER.FDB).</summary>
    Private Shared Function SettingsAppInFolder(ByVal sDir As String) As TExampleApplication
        ' Both folders must exist before the app opens its database and before backups are
        ' written.
        IO.Directory.CreateDirectory(IO.Path.Combine(sDir, "Bak"))
        IO.Directory.CreateDirectory(IO.Path.Combine(sDir, "DB"))
        Dim oApp As New TExampleApplication(IO.Path.Combine(sDir, "DB", TVersionInfo.C_FirebirdClientDB))
        oApp.Init()
        ' Set after Init so the file manager looks for the database in the DB folder created
        ' above.
        oApp.FileManager.SetDBPath(IO.Path.Combine(sDir, "DB"))
        ' Merchant 11 is the RegisterID the backup tests filter on.
        OpenNewMerchant(oApp, "shop-a", 11)
        ' Set in memory only; the zip test submits it together with BackupDays, while the cleanup
        ' test never writes it.
        oApp.ObjectManager.BackupSetupRecord.BackupPathA = IO.Path.Combine(sDir, "Bak")
        Return oApp
    End Function

    ''' <summary>
    ''' Builds a backup-style file name: the date nDays from today as yyyyMMdd plus the extension;
    ''' for example, nDays -8 and ".zip" give the date eight days back followed by ".zip".
    ''' </summary>
    Private Shared Function SettingsDay(ByVal nDays As Integer, ByVal sExt As String) As String
        Return Now.AddDays(nDays).ToString("yyyyMMdd") & sExt
    End Function

    <Fact>
    Public Sub ZipBackupIsRecordedAndRestores()
        ' A unique folder per run keeps dated backup files from other runs out of the checks.
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "vipcard-bak-" & Guid.NewGuid().ToString("N"))
        Dim oApp = SettingsAppInFolder(sDir)
        Dim sBak As String = IO.Path.Combine(sDir, "Bak")
        With oApp.ObjectManager.BackupSetupRecord
            .BackupDays = 7
            ' Writes BackupDays and the BackupPathA set by SettingsAppInFolder, so the backup
            ' below contains both values.
            Assert.True(.SubmitExtend(False))
        End With
        Dim oTask As New SettingsZipTask(oApp)
        ' The zip is written to BackupPathA and named with today's date, as the next asserts
        ' confirm.
        Assert.True(oTask.MakeBackup())
        Dim sZip As String = IO.Path.Combine(sBak, SettingsDay(0, ".zip"))
        Assert.True(IO.File.Exists(sZip))
        ' Each backup adds one Sys_BackupHistory row holding the full target path and IsOK set to
        ' 255.
        Dim oHis As DataTable = oApp.DB.GetDataTable("select IsOK, DestFileName from Sys_BackupHistory where RegisterID=11")
        Assert.Equal(1, oHis.Rows.Count)
        Assert.Equal(sZip, oHis.Rows(0)("DestFileName"))
        Assert.Equal(255L, CLng(oHis.Rows(0)("IsOK")))
        ' Restores into a new folder; opening an app on the restored file and finding BackupPathA
        ' there proves the zip held the database as submitted before the backup.
        Assert.True(oTask.DoRestoreZipBackup(sZip, IO.Path.Combine(sDir, "Restored")))
        Dim oRestored As New TExampleApplication(IO.Path.Combine(sDir, "Restored", TVersionInfo.C_FirebirdClientDB))
        Assert.Equal(sBak, oRestored.DB.GetDataTable("select BackupPathA from Sys_BackupSetup where RegisterID=11").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub OverdueBackupsOfTheModeAreCleared()
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "vipcard-bak-" & Guid.NewGuid().ToString("N"))
        Dim oApp = SettingsAppInFolder(sDir)
        Dim sBak As String = IO.Path.Combine(sDir, "Bak")
        ' Three zips at -8, -7 and -6 days, two .bak files at -61 and -59 days, and two names
        ' without a date, which the cleanup must leave alone.
        Dim aFiles() As String = {SettingsDay(-8, ".zip"), SettingsDay(-7, ".zip"), SettingsDay(-6, ".zip"), SettingsDay(-61, ".bak"), SettingsDay(-59, ".bak"), "notes.txt", "notes.zip"}
        For Each sFile As String In aFiles
            IO.File.WriteAllText(IO.Path.Combine(sBak, sFile), "x")
        Next
        ' Returns the remaining file names sorted, so each comparison does not depend on directory
        ' order.
        Dim oLeft As Func(Of String()) = Function() IO.Directory.GetFiles(sBak).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
        oApp.ObjectManager.BackupSetupRecord.BackupDays = 7
        Dim oTask As New SettingsZipTask(oApp)
        ' In the default Zip mode with 7 days kept, the -8 and -7 zips (the first two entries) are
        ' removed, -6 is kept, and .bak files and undated names are ignored.
        oTask.ClearOverdueBackup()                              ' a file dated exactly 7 days back goes too
        Assert.Equal(aFiles.Skip(2).OrderBy(Function(f) f).ToArray(), oLeft())
        oTask.BackupMode = TAutoTaskBase.lbeBackupMode.gBak
        ' With the kept days capped at 60, the -61 .bak file goes and the -59 one stays; in this
        ' mode the zips are not touched.
        oApp.ObjectManager.BackupSetupRecord.BackupDays = 100  ' kept days are at most 60
        oTask.ClearOverdueBackup()
        Assert.Equal(aFiles.Skip(2).Where(Function(f) f <> aFiles(3)).OrderBy(Function(f) f).ToArray(), oLeft())
    End Sub

    <Fact>
    Public Sub RightsBackUpAndRestoreInOneTransaction()
        Dim oApp = NewLoggedOnApp()
        ' Two rights rows for merchant 11 and one for merchant 12.
        For Each sRow As String In {"11, 1, 101", "11, 1, 102", "12, 1, 101"}
            oApp.DB.ExecSql("insert into VIP_GroupNavigates (RegisterID, GroupID, FuncID) values (" & sRow & ")")
        Next
        Dim oTask As New SettingsZipTask(oApp)
        ' Copies merchant 11's rows into VIP_GroupNavigates_BAK; the count below checks only that
        ' merchant's two rows.
        oTask.BackupSysRights()
        Assert.Equal(2L, CLng(oApp.DB.GetDataTable("select count(*) from VIP_GroupNavigates_BAK where RegisterID=11").Rows(0)(0)))
        oApp.DB.ExecSql("delete from VIP_GroupNavigates where FuncID=102")
        ' Restoring brings back FuncID 102, so the total is 3 again, counting merchant 12's row.
        oTask.RestoreSysRights()
        Assert.Equal(3L, CLng(oApp.DB.GetDataTable("select count(*) from VIP_GroupNavigates").Rows(0)(0)))
        ' Dropping the copy table makes the restore's insert fail on the next call.
        oApp.DB.ExecSql("drop table VIP_GroupNavigates_BAK")
        oTask.RestoreSysRights()                                ' the insert fails: the delete is rolled back
        Assert.True(oApp.DB.HasError())
        ' Still 3 rows and HasError set: the delete and the failed insert ran in one transaction
        ' that was rolled back.
        Assert.Equal(3L, CLng(oApp.DB.GetDataTable("select count(*) from VIP_GroupNavigates").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub EachLogonIsNumberedAndStamped()
        Dim oApp = NewLoggedOnApp()
        ' A wrong password makes Logon return False.
        Assert.False(oApp.Logon("shop-a", "0001", "wrong"))
        Assert.True(oApp.Logon("shop-a", "0001", "pw-shop-a"))
        ' The login history table hands out the login table's record type.
        Dim oRec As CLoginTbl.CLoginRecord = New CLoginHistoryTbl(oApp).NewRecord(lbeRecordState.NewAdd)
        oRec.LoginID = 10
        oRec.LoginTime = #1/1/2001#                               ' always the time of the insert
        Assert.True(oRec.SubmitExtend(False))
        Dim oRows = oApp.DB.GetDataTable("select LoginID, UserID, LoginTime from Sys_LoginHistory where RegisterID=11 order by LoginID").Rows.Cast(Of DataRow)()
        ' History IDs come back as 1, 2 and 10: consecutive numbers for logons, while a LoginID
        ' set by hand is stored as given.
        Assert.Equal({1L, 2L, 10L}, oRows.Select(Function(r) CLng(r("LoginID"))))
        ' The second history row belongs to the successful logon and records the current user's
        ' ID.
        Assert.Equal(CLng(oApp.CurrentUser.UserID), CLng(oRows(1)("UserID")))
        ' Every LoginTime, including the one submitted as a 2001 date, lies within the last
        ' minute.
        Assert.All(oRows, Sub(r) Assert.InRange(CDate(r("LoginTime")), Now.AddMinutes(-1), Now))
    End Sub

    <Fact>
    Public Sub DocumentsTemplatesAndImagesRoundTrip()
        Dim oApp = NewLoggedOnApp()
        Dim oHelp As CHelpInfoTbl.CHelpInfoRecord = New CHelpInfoTbl(oApp).NewRecord(lbeRecordState.Added)
        ' Help rows are stored with the merchant's profession and the app version.
        oHelp.ProfessionID = oApp.RegistryInfo.ProfessionID
        oHelp.VersionID = oApp.VersionInfo.VersionNumber
        oHelp.FuncID = 5
        oHelp.UserDocText = "会员卡的用法"
        ' An empty text must come back as "" after the round trip.
        oHelp.DevelopDocText = ""
        Assert.True(oHelp.SubmitExtend(False))
        Dim oHelpTbl As New CHelpInfoTbl(oApp)
        oHelpTbl.LoadFromTable()
        Assert.Equal(1, oHelpTbl.Rows.Count)
        Dim oHelpBack As CHelpInfoTbl.CHelpInfoRecord = oHelpTbl.Rows(0)
        ' The row from LoadFromTable is reloaded with GetDetail before its document texts are
        ' compared.
        Assert.True(oHelpBack.GetDetail())
        Assert.Equal("会员卡的用法", oHelpBack.UserDocText)
        Assert.Equal("", oHelpBack.DevelopDocText)

        Dim oTpl As CTemplateFileTbl.CTemplateFileRecord = New CTemplateFileTbl(oApp).NewRecord(lbeRecordState.Added)
        oTpl.FuncID = 7
        oTpl.FileTitle = "小票"
        oTpl.TemplateFileText = "尊敬的{会员姓名}"
        Assert.True(oTpl.SubmitExtend(False))
        Dim oTplBack As CTemplateFileTbl.CTemplateFileRecord = New CTemplateFileTbl(oApp).NewRecord(lbeRecordState.Readonly)
        oTplBack.FuncID = 7
        ' FuncID alone is enough for GetDetail to find the template.
        Assert.True(oTplBack.GetDetail())
        Assert.Equal("尊敬的{会员姓名}", oTplBack.TemplateFileText)
        ' VersionID was never set, yet it reads back as the app's version number, so the submit
        ' fills it in.
        Assert.Equal(oApp.VersionInfo.VersionNumber, oTplBack.VersionID)
        Dim sFile As String = IO.Path.GetTempFileName()
        oTplBack.SaveToFile(sFile)
        ' SaveToFile writes exactly the TemplateFile bytes.
        Assert.Equal(oTplBack.TemplateFile, IO.File.ReadAllBytes(sFile))

        Dim oImage As CFileTbl.CFileRecord = New CFileTbl(oApp).NewRecord(lbeRecordState.Added)
        Using oBmp As New Drawing.Bitmap(4, 3), oStream As New IO.MemoryStream()
            oBmp.Save(oStream, Drawing.Imaging.ImageFormat.Png)
            ' A 4x3 PNG is stored as the raw bytes of the file body.
            oImage.FileBody = oStream.ToArray()
        End Using
        Assert.True(oImage.SubmitExtend(False))
        ' gImageFromFileID loads the file row and decodes its body, keeping the 4x3 size.
        Assert.Equal(New Drawing.Size(4, 3), CFileTbl.gImageFromFileID(oApp, oImage.FileID).Size)
        ' No row has this ID when it is looked up, and the helper returns Nothing instead of
        ' throwing.
        Assert.Null(CFileTbl.gImageFromFileID(oApp, oImage.FileID + 1))
        Dim oIcon As CFileTbl.CFileRecord = New CFileTbl(oApp).NewRecord(lbeRecordState.Added)
        Using oStream As New IO.MemoryStream()
            Drawing.SystemIcons.Application.Save(oStream)
            oIcon.FileBody = oStream.ToArray()
        End Using
        Assert.True(oIcon.SubmitExtend(False))
        ' gIconFromFileID decodes an icon body, as gImageFromFileID does for images.
        Assert.Equal(Drawing.SystemIcons.Application.Width, CFileTbl.gIconFromFileID(oApp, oIcon.FileID).Width)

        Dim oRtf As CFileTbl.CFileRecord = New CFileTbl(oApp).NewRecord(lbeRecordState.Added)
        oRtf.FileBodyFromRichTextBox(New RichTextBox With {.Text = "Member card notes"})
        Assert.True(oRtf.SubmitExtend(False))
        Dim oRtfBack As CFileTbl.CFileRecord = New CFileTbl(oApp).NewRecord(lbeRecordState.Readonly)
        oRtfBack.FileID = oRtf.FileID
        Assert.True(oRtfBack.GetDetail())
        Dim oBox As New RichTextBox With {.Text = "old"}
        oRtfBack.FileBodyToRichTextBox(oBox)
        ' TrimEnd allows for trailing line breaks the rich-text round trip may add.
        Assert.Equal("Member card notes", oBox.Text.TrimEnd())
        oRtfBack.FileBody = Nothing
        ' A Nothing body clears the box, so the text from before this call does not remain.
        oRtfBack.FileBodyToRichTextBox(oBox)
        Assert.Equal("", oBox.Text)
    End Sub

    <Fact>
    Public Sub PrinterAndOwnerSettingsAreKeptPerMerchant()
        Dim oApp = NewLoggedOnApp()
        Dim oPrinter As CPrinterSetupTbl.CPrinterSetupRecord = New CPrinterSetupTbl(oApp).NewRecord(lbeRecordState.Added)
        oPrinter.PrintCategoryID = lbePrinterCateg.SmallTicket
        oPrinter.PageWidth = 58
        oPrinter.TitleText = "示例店"
        Assert.True(oPrinter.SubmitExtend(False))
        Dim oPrinters As New CPrinterSetupTbl(oApp)
        oPrinters.LoadFromTable()
        Assert.Equal(1, oPrinters.Rows.Count)
        With CType(oPrinters.Rows(0), CPrinterSetupTbl.CPrinterSetupRecord)
            Assert.Equal(lbePrinterCateg.SmallTicket, .PrintCategoryID)
            Assert.Equal(58.0F, .PageWidth)
            ' MarginLeft and FooterText were not set; these are the values the insert gives them.
            Assert.Equal(5.0F, .MarginLeft)
            Assert.Equal("示例店", .TitleText)
            Assert.Equal("敬请保留本小票！", .FooterText)
        End With

        Dim oConfig As COwnerConfigTbl.COwnerConfigRecord = New COwnerConfigTbl(oApp).NewRecord(lbeRecordState.Added)
        oConfig.AllowICDevice = 1
        oConfig.ICCardType = COwnerConfigTbl.lbeICCardType.接触式IC卡_4442芯片
        Assert.True(oConfig.SubmitExtend(False))
        ' The owner config row cannot be deleted once stored.
        Assert.False(oConfig.CanDelete())
        Dim oConfigBack As COwnerConfigTbl.COwnerConfigRecord = New COwnerConfigTbl(oApp).NewRecord(lbeRecordState.Readonly)
        Assert.True(oConfigBack.GetDetail())
        Assert.Equal(COwnerConfigTbl.lbeICCardType.接触式IC卡_4442芯片, oConfigBack.ICCardType)
        ' ICDeviceType was not set; this is the value the insert gives it.
        Assert.Equal(COwnerConfigTbl.lbeICDeviceType.明华R330, oConfigBack.ICDeviceType)
        OpenNewMerchant(oApp, "shop-b", 12)
        ' After switching the app to merchant 12, the lookup finds no owner config row, so these
        ' rows are kept per merchant.
        Assert.False(New COwnerConfigTbl(oApp).NewRecord(lbeRecordState.Readonly).GetDetail())
    End Sub

    <Fact>
    Public Sub DeleteAllTasksTakesOwnAndSharedOnly()
        Dim oApp = NewLoggedOnApp()
        ' Three tasks get TaskIDs 1, 2 and 3; only the third is shared with all users.
        For Each nShared As Byte In {0, 0, 1}
            Dim oTask As CProgramTaskTbl.CProgramTaskRecord = New CProgramTaskTbl(oApp).NewRecord(lbeRecordState.Added)
            oTask.TaskName = "任务" & nShared
            oTask.SharedWithAll = nShared
            Assert.True(oTask.SubmitExtend(False))
        Next
        ' Tasks 2 and 3 are handed to another user, so task 1 is the only one the current user
        ' owns.
        oApp.DB.ExecSql("update Sys_ProgramTask set OpUserID=" & (oApp.CurrentUser.UserID + 1) & " where TaskID>1")
        Dim oTasks As New CProgramTaskTbl(oApp)
        Assert.True(oTasks.EmptyTable())
        ' EmptyTable removed task 1 (owned) and task 3 (shared); task 2 stays because it is
        ' neither.
        Assert.Equal({2L}, oApp.DB.GetDataTable("select TaskID from Sys_ProgramTask").Rows.Cast(Of DataRow)().Select(Function(r) CLng(r(0))))
        oTasks.LoadFromTable()
        ' Task 2 was never given a state, so it reads back with the one the insert gives it.
        Assert.Equal(lbeProgramTaskState.新建, CType(oTasks.Rows(0), CProgramTaskTbl.CProgramTaskRecord).TaskState)
    End Sub

    <Fact>
    Public Sub GridLayoutFromEnquiryAppliedAndRestored()
        Dim oApp = NewLoggedOnApp()
        Dim oEnquiry As New CProgramTaskTbl(oApp, False)
        ' Names of the enquiry fields shown in the grid, in field order; this is the reference
        ' layout.
        Dim aShown As List(Of String) = Enumerable.Range(0, oEnquiry.Fields.Count()).Select(Function(i) oEnquiry.Fields(i)).Where(Function(f) f.ShowInGrid).Select(Function(f) f.Name).ToList()
        Dim nRule As Short = oApp.CurrentUser.GridAccessRuleID()
        ' Layout rows are kept per grid ID and access rule, so the same pair must be used to read
        ' them back.
        Dim oGrid As New CGridControlTblBase(oApp, "grdTask", nRule)
        oGrid.LoadFromTable()
        ' Builds one layout row per shown field, in field order, with the field's caption as
        ' FieldText.
        oGrid.SyncFromEnquiry(oEnquiry)
        Assert.Equal(aShown, Enumerable.Range(0, oGrid.Rows.Count()).Select(Function(i) CType(oGrid.Rows(i), CGridControlTblBase.CGrid_ControlRecord).FieldName))
        Assert.Equal("任务名", oGrid.Find("TaskName").FieldText)
        oGrid.Find("TaskName").ShowInGrid = 0                   ' the user hides a column and moves one first
        oGrid.Find("TaskNote").FieldPosition = 0
        For i As Integer = 0 To oGrid.Rows.UBound
            Assert.True(oGrid.Rows(i).SubmitExtend(False))
        Next
        ' A stored row for a field the enquiry lacks, so that applying and restoring must cope
        ' with it.
        oApp.DB.ExecSql("insert into VIP_Grid_Control (RegisterID, UserState, GridID, FieldName, ShowInGrid, FieldPosition) values (11, " & nRule & ", 'grdTask', 'Dropped', 1, 99)")

        Dim oStored As New CGridControlTblBase(oApp, "grdTask", nRule)
        oStored.LoadFromTable()
        oStored.ApplyToEnquiry(oEnquiry)
        Assert.False(oEnquiry.Fields("TaskName").UserShowInGrid)
        ' Applying the stored layout orders fields by FieldPosition, so the field moved to
        ' position 0 comes first.
        Assert.Equal("TaskNote", Enumerable.Range(0, oEnquiry.Fields.Count()).Select(Function(i) oEnquiry.Fields(i)).First(Function(f) f.ShowInGrid).Name)

        ' Rewrites the stored layout from a fresh enquiry: the extra row is gone, and every field
        ' is shown again in its default order.
        oStored.RestoreToDefault(New CProgramTaskTbl(oApp, False))
        Dim oRows = oApp.DB.GetDataTable("select FieldName, ShowInGrid, FieldPosition from VIP_Grid_Control where GridID='grdTask' order by FieldPosition").Rows.Cast(Of DataRow)()
        Assert.Equal(aShown, oRows.Select(Function(r) CStr(r("FieldName"))))
        Assert.All(oRows, Sub(r) Assert.Equal(1L, CLng(r("ShowInGrid"))))
    End Sub

    <Fact>
    Public Sub MessagePriceAndPriceList()
        Dim oApp = NewLoggedOnApp()
        Dim oSetting As CMsgSettingTbl.CMsgSettingRecord = New CMsgSettingTbl(oApp, True).NewRecord(lbeRecordState.Added)
        oSetting.MsgAccountNo = "acc-1"
        oSetting.MsgUnitPrice = 0                                ' not set: 0.1 a message
        Assert.True(oSetting.SubmitExtend(False))
        Dim oBack As CMsgSettingTbl.CMsgSettingRecord = New CMsgSettingTbl(oApp, True).NewRecord(lbeRecordState.Readonly)
        Assert.True(oBack.GetDetail())
        Assert.Equal("acc-1", oBack.MsgAccountNo)
        ' A stored price of 0 means unset, and GetMsgUnitPrice then gives 0.1.
        Assert.Equal(0.1F, oBack.GetMsgUnitPrice())
        oBack.MsgUnitPrice = 0.05F
        Assert.True(oBack.SubmitExtend(False))
        Assert.True(oSetting.GetDetail())
        ' Any nonzero price is returned as stored; oSetting only sees it after its own GetDetail
        ' reloads the row.
        Assert.Equal(0.05F, oSetting.GetMsgUnitPrice())

        For n As Integer = 1 To 2
            Dim oCost As CMsgCostTbl.CMsgCostnRecord = New CMsgCostTbl(oApp).NewRecord(lbeRecordState.Added)
            oCost.LineNbr = n
            oCost.AmountText = CStr(100 * n)
            oCost.MsgCountText = CStr(1000 * n)
            Assert.True(oCost.SubmitExtend(False))
        Next
        Dim oCosts As New CMsgCostTbl(oApp)
        oCosts.LoadFromTable()
        ' Loaded in LineNbr order, so the message counts come back as 1000 then 2000.
        Assert.Equal({"1000", "2000"}, Enumerable.Range(0, oCosts.Rows.Count()).Select(Function(i) CType(oCosts.Rows(i), CMsgCostTbl.CMsgCostnRecord).MsgCountText))
        ' EmptyTable deletes every price-list row, which the count below confirms.
        Assert.True(oCosts.EmptyTable())
        Assert.Equal(0L, CLng(oApp.DB.GetDataTable("select count(*) from Sys_MsgCost").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub TasksRecipientsDetailsAndShopCredit()
        Dim oApp = NewLoggedOnApp()
        Dim oTask As CMsgTaskTbl.CMsgTaskRecord = New CMsgTaskTbl(oApp).NewRecord(lbeRecordState.Added)
        oTask.MsgTemplateID = 1
        oTask.MsgContent = "{会员姓名}您好,生日快乐"
        Assert.True(oTask.SubmitExtend(False))
        ' The first task inserted receives MsgTaskID 1.
        Assert.Equal(1, oTask.MsgTaskID)
        For Each nID As Integer In {7, 8}
            Dim oMember As CMsgMemberTbl.CMsgMemberRecord = New CMsgMemberTbl(oApp).NewRecord(lbeRecordState.Added)
            oMember.MsgTaskID = oTask.MsgTaskID
            oMember.MemberID = nID
            Assert.True(oMember.SubmitExtend(False))
            Dim oWorker As CMsgWorkerTbl.CMsgWorkerRecord = New CMsgWorkerTbl(oApp).NewRecord(lbeRecordState.Added)
            oWorker.MsgTaskID = oTask.MsgTaskID
            ' WorkerNo 5 and 6 come from member IDs 7 and 8.
            oWorker.WorkerNo = nID - 2
            Assert.True(oWorker.SubmitExtend(False))
        Next
        ' Count 4 for two members and two workers: worker records are written to Sys_MsgMember
        ' too.
        Assert.Equal(4L, CLng(oApp.DB.GetDataTable("select count(*) from Sys_MsgMember where MsgTaskID=1").Rows(0)(0)))

        ' Only member 7 exists, so the detail for member 99 has no member row to join.
        oApp.DB.ExecSql("insert into Sales_Member (RegisterID, MemberID, CardNo, MemberName) values (11, 7, 'C007', '张三')")
        For Each nMember As Integer In {7, 99}
            Dim oDetail As CMsgSendDetailTbl.CMsgSendDetailRecord = New CMsgSendDetailTbl(oApp).NewRecord(lbeRecordState.Added)
            oDetail.SendMsgID = 1
            oDetail.LineNbr = nMember
            oDetail.MemberID = nMember
            oDetail.PhoneNo = "1390000" & nMember
            Assert.True(oDetail.SubmitExtend(False))
        Next
        Dim oSent As DataTable = New CMsgSendDetailEnquiry(New CMsgSendDetailTbl(oApp)).GetDataTable()
        Assert.Equal(1, oSent.Rows.Count)                       ' a detail without its member is left out
        Assert.Equal("C007", oSent.Rows(0)("CardNo"))
        Dim oKeyWord As New CMsgKeyWordBase("MemberName", "会员姓名")
        oKeyWord.GetFuncPtr = Function() CStr(oSent.Rows(0)("MemberName"))
        ' The placeholder text from GetKeyWorkText is found in the task content and replaced by
        ' the value GetFuncPtr returns, here the member's name from the send detail.
        Assert.Equal("张三您好,生日快乐", oTask.MsgContent.Replace(oKeyWord.GetKeyWorkText(), oKeyWord.GetFuncPtr.Invoke()))
        Assert.Equal("发送成功", New CMsgReturn().GetReturnText())
        ' The return code 200 (cast) maps to the generic error text.
        Assert.Equal("其它错误", New CMsgReturn(Nothing, CType(200, lbeMsgReturn)).GetReturnText())

        Dim oShop As Sales.CShopDataTbl.CShopDataRecord = New Sales.CShopDataTbl(oApp).NewRecord(lbeRecordState.Added)
        oShop.ShopID = oApp.OpShopID
        oShop.StoredMsgCount = 3
        Assert.True(oShop.SubmitExtend(False))
        ' With three stored messages left, the shop can still send.
        Assert.True(oShop.CanSendPhoneMsg())
        ' Starting from 3, a call with -3 leaves 0 in the stored row, and GetDetail reloads that
        ' value.
        oShop.SubStoredMsgCount(-3)
        Assert.True(oShop.GetDetail())
        Assert.Equal(0, oShop.StoredMsgCount)
        ' No stored messages left, so sending is refused.
        Assert.False(oShop.CanSendPhoneMsg())
    End Sub

    ''' <summary>A reseller's branding as a host gives it: only a name and a title colour of its own.</summary>
    Private Class SettingsAgentInfo
        Inherits CAgentInfoBase
        Public Sub New(ByVal oApp As TCommonApplicationLib)
            MyBase.New(oApp)
        End Sub
        ''' <summary>
        ''' The only icon given; the other icon and image overrides return Nothing.
        ''' </summary>
        Protected Overrides Function OnLtdSmallIcon() As Drawing.Icon
            Return Drawing.SystemIcons.Application
        End Function
        Protected Overrides Function OnLtdMidIcon() As Drawing.Icon
            Return Nothing
        End Function
        Protected Overrides Function OnLtdBigIcon() As Drawing.Icon
            Return Nothing
        End Function
        Protected Overrides Function OnLtdTitleIcon() As Drawing.Icon
            Return Nothing
        End Function
        Protected Overrides Function OnLoginBackImage() As Drawing.Image
            Return Nothing
        End Function
        Protected Overrides Function OnLoginBackInternetImg() As Drawing.Image
            Return Nothing
        End Function
        Protected Overrides Function OnAgentName() As String
            Return "代理甲"
        End Function
        Protected Overrides Function OnAgentPhoneNo() As String
            ' Nothing here comes back as "" from AgentPhoneNo.
            Return Nothing
        End Function
        Protected Overrides Function OnAgentURL() As String
            Return ""
        End Function
        Protected Overrides Function OnAgentMidTitle() As String
            ' Blank here, so AgentMidTitle falls back to the library's own slogan text.
            Return ""
        End Function
        Protected Overrides Function OnRegAccountNo() As String
            ' Blank here, so RegAccountNo falls back to "demoacct1".
            Return ""
        End Function
        Protected Overrides Function OnLtdURLColor() As Drawing.Color
            ' Transparent here makes LtdURLColor fall back to TVersionInfo.gLtdTitleColor; for the
            ' phone colour the fallback is black.
            Return Drawing.Color.Transparent
        End Function
        Protected Overrides Function OnLtdTitleColor() As Drawing.Color
            ' A real colour is passed through unchanged.
            Return Drawing.Color.Red
        End Function
        Protected Overrides Function OnLtdPhoneNoColor() As Drawing.Color
            Return Drawing.Color.Transparent
        End Function
        Protected Overrides Function OnLtdMidTitleColor() As Drawing.Color
            Return Drawing.Color.Transparent
        End Function
        Protected Overrides Function OnVersionName() As String
            Return Nothing
        End Function
        Public Overrides Function AgentID() As Integer
            Return 3
        End Function
        Public Overrides Function AllowChangeAccountNo() As Boolean
            Return False
        End Function
    End Class

    <Fact>
    Public Sub EditionFactsAndBranding()
        Dim oApp = NewLoggedOnApp()
        With oApp.VersionInfo
            Assert.Equal(1, .VersionNumber)
            Assert.True(.TestingVersion)
            Assert.False(.ShowAllFuncsForTest)
            Assert.False(.IsSinglePCVersion())                   ' SQL Server, multi-user
        End With
        ' The main caption combines the product title, the shop name and the trial edition mark.
        Assert.Equal("会员管理系统 - XX旗舰店( 体验版 )", New CCompanyInfo().GetMainFormCaption())

        Dim oAgent As New SettingsAgentInfo(oApp)
        Assert.Equal("代理甲", oAgent.AgentName())
        Assert.Equal("", oAgent.AgentPhoneNo())
        Assert.Equal("挖掘管理您的财富！", oAgent.AgentMidTitle())
        Assert.Equal("demoacct1", oAgent.RegAccountNo())
        Assert.Equal(Drawing.Color.Red, oAgent.LtdTitleColor())
        Assert.Equal(TVersionInfo.gLtdTitleColor, oAgent.LtdURLColor())
        Assert.Equal(Drawing.Color.Black, oAgent.LtdPhoneNoColor())

        Dim aFileIDs(1) As Long
        For i As Integer = 0 To 1
            Dim oFile As CFileTbl.CFileRecord = New CFileTbl(oApp).NewRecord(lbeRecordState.Added)
            Using oStream As New IO.MemoryStream()
                If i = 0 Then
                    ' Call is needed to invoke Save on a New expression used as a statement.
                    Call New Drawing.Bitmap(8, 2).Save(oStream, Drawing.Imaging.ImageFormat.Png)
                Else
                    Drawing.SystemIcons.Application.Save(oStream)
                End If
                oFile.FileBody = oStream.ToArray()
            End Using
            Assert.True(oFile.SubmitExtend(False))
            aFileIDs(i) = oFile.FileID
        Next
        Dim oLtd As CLtdInfoTbl.CLtdInfoRecord = New CLtdInfoTbl(oApp).NewRecord(lbeRecordState.Added)
        oLtd.LtdName = "示例科技"
        ' The logo points at the 8x2 PNG and the small icon at the icon file; GetLogoImage and
        ' GetSmallIcon decode them through those IDs.
        oLtd.LogoFileID = aFileIDs(0)
        oLtd.SmallIconFileID = aFileIDs(1)
        Assert.True(oLtd.SubmitExtend(False))
        Dim oLtdBack As CLtdInfoTbl.CLtdInfoRecord = New CLtdInfoTbl(oApp).NewRecord(lbeRecordState.Readonly)
        Assert.True(oLtdBack.GetDetail())
        Assert.Equal(New Drawing.Size(8, 2), oLtdBack.GetLogoImage().Size)
        Assert.Equal(Drawing.SystemIcons.Application.Width, oLtdBack.GetSmallIcon().Width)

        Dim oCompany As CCompanyInfoTable.CCompanyInfoRecord = New CCompanyInfoTable(oApp).NewRecord(lbeRecordState.Added)
        oCompany.CompanyName = "示例店"
        oCompany.SmallIcon = New Drawing.Bitmap(16, 16)
        Assert.True(oCompany.SubmitExtend(False))
        ' This constructor loads the record by CompanyID straight away, so no GetDetail call is
        ' needed.
        Dim oCompanyBack As New CCompanyInfoTable.CCompanyInfoRecord(New CCompanyInfoTable(oApp), oCompany.CompanyID)
        Assert.Equal("示例店", oCompanyBack.CompanyName)
        Assert.Equal(16, oCompanyBack.SmallIcon.Width)
        ' No big icon was set, so it reads back as Nothing.
        Assert.Null(oCompanyBack.BigIcon)
        Assert.False(oCompanyBack.Delete())
        Assert.False(oCompanyBack.PutToRecycle())
        ' Delete and PutToRecycle both return False, and the row's DeleteFlag is still 0.
        Assert.Equal(0L, CLng(oApp.DB.GetDataTable("select DeleteFlag from VIP_COMPANYINFO").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub JoinedUnionAndProgramObjects()
        Dim oApp = NewLoggedOnApp()
        OpenNewMerchant(oApp, "shop-b", 12)
        Dim oRegTbl As New CRegistryTbl(oApp)
        ' Points the table at merchant 12, which OpenNewMerchant just created.
        oRegTbl.ChangeRegisterID(12)
        Dim oReg As CRegistryTbl.CRegistryRecord = oRegTbl.NewRecord(lbeRecordState.Readonly)
        Assert.True(oReg.GetDetail())
        ' The union object reads and writes its settings on oReg, so submitting oReg stores them.
        Dim oUnion As New CJoinedUnion(oReg)
        oUnion.AllowOtherJoinMe = 1
        oUnion.MustShareStoredScore = True
        oUnion.NoScoreOption = lbeNoScoreOption.积分透支
        Assert.True(oReg.SubmitExtend(False))
        ' NewTable keeps register ID 12, so the fresh record reads back merchant 12.
        Dim oRegBack As CRegistryTbl.CRegistryRecord = oRegTbl.NewTable().NewRecord(lbeRecordState.Readonly)
        Assert.True(oRegBack.GetDetail())
        Assert.Equal(1, CInt(oRegBack.AllowOtherJoinMe))
        Assert.True(New CJoinedUnion(oRegBack).MustShareStoredScore)
        ' Turning on score sharing leaves value sharing off.
        Assert.False(oRegBack.MustShareStoredValue)
        Assert.Equal(lbeNoScoreOption.积分透支, oRegBack.NoScoreOption)
        ' The client's copy keeps the login columns only.
        Dim oClient As New CRegistryClientTbl(oApp)
        oClient.ChangeRegisterID(12)
        Dim oCli As CRegistryTbl.CRegistryRecord = oClient.NewRecord(lbeRecordState.Readonly)
        Assert.True(oCli.GetDetail())
        Assert.Equal("shop-b", oCli.RegAccountID)
        oCli.CompanyName = "B店"
        Assert.True(oCli.SubmitExtend(False))
        Assert.True(oRegBack.GetDetail())
        Assert.Equal("B店", oRegBack.CompanyName)
        ' The client table's submit changed CompanyName but kept the union setting written
        ' earlier.
        Assert.True(New CJoinedUnion(oRegBack).MustShareStoredScore)

        For Each eType As lbeDBObjType In {lbeDBObjType.View, lbeDBObjType.StoreProcedure}
            Dim oObj As CProgramObjectTbl.CProgramObjectRecord = New CProgramObjectTbl(oApp).NewRecord(lbeRecordState.Added)
            oObj.ObjectName = "lbv" & eType.ToString()
            oObj.XType = eType
            ' Both objects get the same SQL text; only the name and XType differ.
            oObj.MSSqlText = "create view lbvX as select 1 as A"
            Assert.True(oObj.SubmitExtend(False))
        Next
        Dim oObjects As New CProgramObjectTbl(oApp)
        oObjects.LoadFromTable()
        Assert.Equal(2, oObjects.Rows.Count())
        Dim oProc As CProgramObjectTbl.CProgramObjectRecord = oObjects.Rows(1)
        ' The second row is the one submitted as StoreProcedure; it compares equal to
        ' lbeDBObjType.Proc.
        Assert.Equal(lbeDBObjType.Proc, oProc.XType)
        ' ObjectIDs are assigned in insert order, so the second object gets 2.
        Assert.Equal(2, oProc.ObjectID)
        Assert.True(oProc.GetDetail())
        ' GetDetail loads the SQL text for the loaded row.
        Assert.Equal("create view lbvX as select 1 as A", oProc.MSSqlText)
    End Sub

End Class
