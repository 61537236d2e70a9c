' Runs database backups for a Firebird database file. It builds gbak command lines, writes dated
' backup files into one or two configured folders and prunes old ones. Outside the single-PC
' edition it logs each outcome to a backup history table. AutoMakeBackup and MakeBackup both call
' ClearOverdueBackup and then DoBackup once per folder, reading paths and retention from the
' shared BackupSetupRecord. BackupMode chooses between gbak and a zip archive, whose creation and
' restoration subclasses supply through OnMakeZipBackup and OnRestoreZipBackup. The class also
' copies the group navigation rights table to and from its backup table.
Option Compare Text
Imports lbDataAccessHelper.lbnUtilities
Imports System
Imports lbDataAccessHelper.lbnDataAccess
Public MustInherit Class TAutoTaskBase
    Private m_App As TCommonApplicationLib
    Public Enum lbeBackupMode As Byte
        gBak = 0
        Zip = 1
    End Enum
    ''' <summary>
    ''' Cached for the object's lifetime. The first read loads the record and marks it modified when
    ''' GetDetail succeeds, or added when it does not, so a later submit updates or inserts
    ''' accordingly.
    ''' </summary>
    Private m_AutoTasksTimeRecord As VIPCardLibrary.AutoTasks.CAutoTasksTimeTbl.CAutoTasksTimeRecord = Nothing
    Public ReadOnly Property AutoTasksTimeRecord As VIPCardLibrary.AutoTasks.CAutoTasksTimeTbl.CAutoTasksTimeRecord
        Get
            If m_AutoTasksTimeRecord Is Nothing Then
                Dim oTable As New VIPCardLibrary.AutoTasks.CAutoTasksTimeTbl(App)
                m_AutoTasksTimeRecord = oTable.NewRecord()
                If m_AutoTasksTimeRecord.GetDetail() Then
                    m_AutoTasksTimeRecord.SetModified()
                Else
                    m_AutoTasksTimeRecord.SetAdded()
                End If
            End If
            Return m_AutoTasksTimeRecord
        End Get
    End Property

    ''' <summary>
    ''' Builds a gbak backup (-B) command from the fixed database file under DBPath to sDestFile,
    ''' with gbak.exe expected in the DB folder under AppPath. Each path goes through AddQ and the
    ''' credentials come from TVersionInfo.
    ''' </summary>
    Public Function GetBackupCmd(sDestFile As String) As String
        Dim sSourFile As String = SafePath(App.FileManager.DBPath) & "VIPCARDMANAGER.FDB"
        Dim sAppPath As String = App.FileManager.AppPath
        Dim sGBakPath As String = SafePath(sAppPath) & "DB\gbak.exe"
        Dim sBakCmd As String
        sBakCmd = AddQ(sGBakPath) & " -B " & AddQ(sSourFile) & " " & AddQ(sDestFile) & " -user " & TVersionInfo.gFirebirdUser & " -password " & TVersionInfo.gFirebirdPwd
        Return sBakCmd
    End Function
    ''' <summary>
    ''' Same layout as GetBackupCmd but with -R -REP, so gbak restores sBakFile over the existing
    ''' database file instead of stopping because it already exists.
    ''' </summary>
    Public Function GetRestoreCmd(sBakFile As String) As String
        Dim sSourFile As String = SafePath(App.FileManager.DBPath) & "VIPCARDMANAGER.FDB"
        Dim sAppPath As String = App.FileManager.AppPath
        Dim sGBakPath As String = SafePath(sAppPath) & "DB\gbak.exe"
        Dim sBakCmd As String
        sBakCmd = AddQ(sGBakPath) & " -R -REP " & AddQ(sBakFile) & " " & AddQ(sSourFile) & " -user " & TVersionInfo.gFirebirdUser & " -password " & TVersionInfo.gFirebirdPwd
        Return sBakCmd
    End Function
    ''' <summary>
    ''' Writes one backup into sDestPath and returns True only when it completed and, outside the
    ''' single-PC edition, its history row was submitted. A folder that does not exist returns False
    ''' with no history row. An exception thrown during the backup is logged as a failed history row
    ''' rather than propagated.
    ''' </summary>
    Private Function DoBackup(sDestPath As String) As Boolean
        ' A blank or whitespace-only path falls back to the default backup folder.
        sDestPath = Trim(sDestPath)
        If Len(sDestPath) < 1 Then
            sDestPath = App.FileManager.DefaultBakPath
        End If

        Dim sBakCmd As String = ""
        Dim dNow As Date = Now
        ' The name is the DateToLng value plus the mode's extension, which is the form
        ' pFileNameToLDate parses back during ClearOverdueBackup.
        Dim sLDateFile As String = pDateToFileName(dNow)
        Dim sSourFile As String = pGetSourDBFile()
        Dim sDestFile As String = SafePath(sDestPath) & sLDateFile
        Try
            If Len(sDestPath) > 0 Then
                If IO.Directory.Exists(sDestPath) Then
                    sDestFile = SafePath(sDestPath) & sLDateFile
                    Select Case BackupMode
                        Case lbeBackupMode.gBak
                            sBakCmd = GetBackupCmd(sDestFile)
                            ' Waits at most 5 * 60 * 1000 = 300000 ms, five minutes. With Wait
                            ' set, Shell returns 0 only if gbak finished within that time,
                            ' otherwise a process ID.
                            Dim nWaitTimeMS As Integer = 5 * 60 * 1000
                            Dim nShellResult As Integer = Shell(sBakCmd, AppWinStyle.MinimizedFocus, True, nWaitTimeMS)
                            ' Success also needs the file to exist with a write time no earlier
                            ' than dNow, which was taken before gbak started, so an older file
                            ' left under the same name does not count as a new backup.
                            If nShellResult <> 0 OrElse Not IO.File.Exists(sDestFile) OrElse IO.File.GetLastWriteTime(sDestFile) < dNow Then
                                Throw New Exception("gbak backup did not complete")
                            End If
                        Case Else
                            If Not OnMakeZipBackup(sSourFile, sDestFile) Then
                                Throw New Exception("zip backup did not complete")
                            End If
                    End Select
                    If IsSinglePCVersion() = False Then
                        Dim oBackupHistoryTbl As New VIPCardLibrary.Sys.CBackupHistoryTbl(App)
                        Dim oBackupHistoryRecord As VIPCardLibrary.Sys.CBackupHistoryTbl.CBackupHistoryRecord
                        oBackupHistoryRecord = oBackupHistoryTbl.NewRecord(lbDataAccessHelper.lbnDataAccess.lbeRecordState.Added)
                        oBackupHistoryRecord.DestFileName = sDestFile
                        ' A successful backup is logged with IsOK left Null.
                        oBackupHistoryRecord.IsOK = VIPCardLibrary.Enums.lbeYesNo.Null
                        Return oBackupHistoryRecord.SubmitExtend()
                    End If
                    Return True
                End If
            End If
        Catch myError As Exception
            If IsSinglePCVersion() = False Then
                Dim oBackupHistoryTbl As New VIPCardLibrary.Sys.CBackupHistoryTbl(App)
                Dim oBackupHistoryRecord As VIPCardLibrary.Sys.CBackupHistoryTbl.CBackupHistoryRecord
                oBackupHistoryRecord = oBackupHistoryTbl.NewRecord(lbDataAccessHelper.lbnDataAccess.lbeRecordState.Added)
                ' The error message is appended to the file name and the result cut to its first
                ' 200 characters.
                oBackupHistoryRecord.DestFileName = Left(sDestFile & "[" & myError.Message & "]", 200)
                oBackupHistoryRecord.IsOK = VIPCardLibrary.Enums.lbeYesNo.否
                oBackupHistoryRecord.SubmitExtend()
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Scheduled entry point that does nothing unless the database is Firebird, this is the server
    ''' build and automatic runs are enabled.
    ''' </summary>
    Public Sub AutoMakeBackup()
        Dim dNow As Date
        If TVersionInfo.gDatabaseType <> lbeDBEngine.FireBird Then
            Exit Sub
        End If
        If TVersionInfo.gSoftwareType <> lbeSoftwareType.Server Then
            Exit Sub
        End If
        Dim oBackupSetupRecord As VIPCardLibrary.Sys.CBackupSetupTbl.CBackupSetupRecord = App.ObjectManager.BackupSetupRecord
        If oBackupSetupRecord.AutoRunFlag < 1 Then
            Exit Sub
        End If
        dNow = Now()
        Dim bCanMakeBackup As Boolean = False
        ' Qualifies only strictly after the configured hour and minute. With BackupTime 02:30,
        ' 02:30 itself does not qualify, but 02:31 and 03:05 do.
        If dNow.Hour > oBackupSetupRecord.BackupTime.Hour Then
            bCanMakeBackup = True
        ElseIf dNow.Hour = oBackupSetupRecord.BackupTime.Hour And dNow.Minute > oBackupSetupRecord.BackupTime.Minute Then
            bCanMakeBackup = True
        End If
        Dim dToday As Date = CFormat.FormatDate(dNow)
        ' Also requires that no backup is flagged as made, or that the stored date is before
        ' today, which limits this to one run per day.
        If bCanMakeBackup AndAlso (oBackupSetupRecord.MadeBackupFlag < 1 OrElse Date.Compare(dToday, oBackupSetupRecord.MadeBackupDate) > 0) Then
            ClearOverdueBackup()
            DoBackup(oBackupSetupRecord.BackupPathA)
            If Len(oBackupSetupRecord.BackupPathB) > 0 Then
                DoBackup(oBackupSetupRecord.BackupPathB)
            End If
            ' The flag and date are stored whatever DoBackup returned, so a failed backup is not
            ' attempted again until the next day. Only these two fields are written back.
            oBackupSetupRecord.MadeBackupFlag = 1
            oBackupSetupRecord.MadeBackupDate = dToday
            oBackupSetupRecord.SubmitExtendFields("MadeBackupDate,MadeBackupFlag")
        End If
        oBackupSetupRecord = Nothing
    End Sub

    ''' <summary>
    ''' Manual backup bracketed by BeginTask and EndTask. It returns False and shows a message box
    ''' only when an exception escapes, since the Boolean results of DoBackup are not checked.
    ''' </summary>
    Public Function MakeBackup(Optional bReConnect As Boolean = False) As Boolean
        App.DB.BeginTask()
        MakeBackup = False
        Try
            Dim oBackupSetupRecord As VIPCardLibrary.Sys.CBackupSetupTbl.CBackupSetupRecord = App.ObjectManager.BackupSetupRecord
            oBackupSetupRecord.GetDetail()
            If IsSinglePCVersion() Then
                ' In the single-PC edition the database resource is released before the backup
                ' runs and, only if bReConnect is set, connected again in Finally.
                App.DB.ReleaseResouce()
            End If
            ClearOverdueBackup()
            If bReConnect Then
                Threading.Thread.Sleep(100)
            Else
                Threading.Thread.Sleep(100)
            End If
            DoBackup(oBackupSetupRecord.BackupPathA)
            If Len(oBackupSetupRecord.BackupPathB) > 0 Then
                DoBackup(oBackupSetupRecord.BackupPathB)
            End If
            MakeBackup = True
            oBackupSetupRecord = Nothing
        Catch myError As Exception
            MakeBackup = False
            MsgBox(myError.Message, vbCritical, App.MsgBoxTitle)
        Finally
            If IsSinglePCVersion() Then
                If bReConnect Then
                    App.DB.Connect()
                End If
            End If
            App.DB.EndTask()
        End Try
    End Function

    ''' <summary>
    ''' Deletes backups older than the retention period from both folders. Only files whose last
    ''' three characters match the current mode's extension, compared case-insensitively, are
    ''' considered, so files made in the other mode are left alone.
    ''' </summary>
    Public Sub ClearOverdueBackup()
        Dim sExt As String
        If BackupMode = lbeBackupMode.gBak Then
            sExt = "bak"
        Else
            sExt = "zip"
        End If
        Dim oBackupSetupRecord As VIPCardLibrary.Sys.CBackupSetupTbl.CBackupSetupRecord = App.ObjectManager.BackupSetupRecord
        Dim dNow As Date = Now()
        Dim nBackupDays As Integer = oBackupSetupRecord.BackupDays
        ' BackupDays is clamped to 1..60, so 0 becomes 1 and 90 becomes 60.
        If nBackupDays < 1 Then
            nBackupDays = 1
        End If
        If nBackupDays > 60 Then
            nBackupDays = 60
        End If
        ' With 7 days kept, a matching file is deleted when its name's number is at or below
        ' DateToLng of now minus 7 days. Names that yield 0 or less are kept.
        Dim dBakDate As Date = DateAdd(DateInterval.Day, -nBackupDays, dNow)
        Dim lBakDate As Integer = DateToLng(dBakDate)
        Dim lFileDate As Integer
        Dim sFileName As String = ""
        Dim aFiles() As String
        Dim i As Integer
        If Len(oBackupSetupRecord.BackupPathA) > 0 Then
            If IO.Directory.Exists(oBackupSetupRecord.BackupPathA) Then
                aFiles = IO.Directory.GetFiles(oBackupSetupRecord.BackupPathA)
                For i = 0 To aFiles.GetUpperBound(0)
                    sFileName = aFiles(i)
                    If StrComp(Right(sFileName, 3), sExt, vbTextCompare) = 0 Then
                        lFileDate = pFileNameToLDate(sFileName)
                        If lFileDate > 0 AndAlso lFileDate <= lBakDate Then
                            Kill(sFileName)
                        End If
                    End If
                Next
            End If
        End If
        If Len(oBackupSetupRecord.BackupPathB) > 0 Then
            If IO.Directory.Exists(oBackupSetupRecord.BackupPathB) Then
                aFiles = IO.Directory.GetFiles(oBackupSetupRecord.BackupPathB)
                For i = 0 To aFiles.GetUpperBound(0)
                    sFileName = aFiles(i)
                    If StrComp(Right(sFileName, 3), sExt, vbTextCompare) = 0 Then
                        lFileDate = pFileNameToLDate(sFileName)
                        If lFileDate > 0 AndAlso lFileDate <= lBakDate Then
                            Kill(sFileName)
                        End If
                    End If
                Next
            End If
        End If
        oBackupSetupRecord = Nothing
    End Sub

    Private Function pDateToFileName(dDate As Date) As String
        Select Case BackupMode
            Case lbeBackupMode.gBak
                Return CStr(DateToLng(dDate)) & ".bak"
            Case Else
                Return CStr(DateToLng(dDate)) & ".zip"
        End Select
    End Function

    ''' <summary>
    ''' Reverses pDateToFileName by reading the file name up to its first dot as a number. CInt
    ''' throws if that number lies outside the Integer range.
    ''' </summary>
    Private Function pFileNameToLDate(sFileName As String) As Integer
        sFileName = IO.Path.GetFileName(sFileName)
        Return CInt(TxtToNum(LeftString(sFileName, ".")))
    End Function

    Public Function IsSinglePCVersion() As Boolean
        Return App.VersionInfo.IsSinglePCVersion()
    End Function

    ''' <summary>
    ''' Selects gbak or zip for file naming, cleanup and the backup step. It defaults to Zip, so set
    ''' it before calling the backup methods.
    ''' </summary>
    Public BackupMode As lbeBackupMode = lbeBackupMode.Zip
    Public Sub New(oApp As TCommonApplicationLib)
        m_App = oApp
    End Sub

    Public ReadOnly Property App As TCommonApplicationLib
        Get
            Return m_App
        End Get
    End Property

    Public Sub BackupSysRights()
        ' Copies the live rights into the table named by gGetBackupTbl, VIP_GroupNavigates_BAK.
        ' RestoreSysRights copies them back the same way.
        pCopyRecords("VIP_GroupNavigates", TblNmMgr.gGetBackupTbl("VIP_GroupNavigates"))
    End Sub
    Public Sub RestoreSysRights()
        pCopyRecords(TblNmMgr.gGetBackupTbl("VIP_GroupNavigates"), "VIP_GroupNavigates")
    End Sub
    ''' <summary>
    ''' Replaces the destination rows for the current RegisterID with the source rows for that
    ''' RegisterID inside one transaction, rolling back if the database reports any error. The
    ''' select * insert needs both tables to have the same columns in the same order.
    ''' </summary>
    Private Sub pCopyRecords(sSourTbl As String, sDestTbl As String)
        Dim sDeleteSql As String
        Dim sInsertSql As String
        sDeleteSql = App.DB.DeleteHead() & " " & sDestTbl & " where RegisterID=" & App.RegisterID
        sInsertSql = App.DB.InsertHead() & " " & sDestTbl & " select * from " & sSourTbl & " where RegisterID=" & App.RegisterID
        App.DB.BeginTransaction()
        App.DB.ExecSql(sDeleteSql)
        App.DB.ExecSql(sInsertSql)
        If App.DB.Errors.Count() > 0 Then
            App.DB.RollbackTransaction()
        Else
            App.DB.CommitTransaction()
        End If
    End Sub
    Private Function pGetSourDBFile() As String
        Dim sSourFile As String = SafePath(App.FileManager.DBPath) & "VIPCARDMANAGER.FDB"
        Return sSourFile
    End Function
    ''' <summary>
    ''' Uses sDestDBPath when given, otherwise the configured database folder, and passes both that
    ''' folder and the full database file path to the subclass restore.
    ''' </summary>
    Public Function DoRestoreZipBackup(sSourZipFile As String, Optional sDestDBPath As String = "") As Boolean
        Dim sTempDBPath As String = IIf(Len(sDestDBPath) > 0, sDestDBPath, App.FileManager.DBPath)
        Dim sDestDBFile As String
        sDestDBFile = SafePath(sTempDBPath) & "VIPCARDMANAGER.FDB"
        Return OnRestoreZipBackup(sSourZipFile, sTempDBPath, sDestDBFile)
    End Function
    Public MustOverride Function OnMakeZipBackup(sSourDBFile As String, sDestZipFile As String) As Boolean
    Public MustOverride Function OnRestoreZipBackup(sSourZipFile As String, sDestDBPath As String, sDestDBFile As String) As Boolean
End Class
