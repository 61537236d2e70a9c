' Defines three table and record pairs on the data-access layer: backup settings, help documents
' stored as binary columns, and login history built on CLoginTbl. Each table registers its columns
' in its constructor, creates its nested record type through OnNewRecord, and makes a fresh copy
' of itself through NewTable. Records copy values between their public fields and the table's
' Fields collection in SyncWithFields. The boolean argument picks the direction, so every column a
' constructor adds needs a matching line in both branches.
Namespace Sys

Public Class CBackupSetupTbl
    Inherits TVIPCardTable
    ''' <summary>
    ''' Fixes the table name, while the protected overload lets a derived class keep this column set
    ''' under another table name.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        Me.New(oApp, "Sys_BackupSetup")
    End Sub

    Protected Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String)
        MyBase.New(oApp, sTableName)

        ' Column names added below must match the keys used in CBackupSetupRecord.SyncWithFields,
        ' or the Item lookups there will not find them.
        TableText = "备份设置表"
        ' The NInt and NTinyInt columns line up with the Int32 and Byte record fields, which
        ' SyncWithFields converts with CType, so changing a column type here means changing that
        ' conversion too.
        With Fields
            'System.DateTime BackupTime;
            .AddDateTimeField("BackupTime", "每日备份时间", False)

            'System.Int32 BackupDays;
            .AddNumericField("BackupDays", "连续备份天数", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.NInt, 0, 0)

            'System.String BackupPathA;
            .AddTextField("BackupPathA", "备份路径1", 200)

            'System.String BackupPathB;
            .AddTextField("BackupPathB", "备份路径2", 200)

            'System.String BackupPathC;
            .AddTextField("BackupPathC", "备份路径3", 200)

            'System.DateTime MadeBackupDate;
            .AddDateTimeField("MadeBackupDate", "已经备份日期时间", False)

            'System.Byte MadeBackupFlag;
            .AddNumericField("MadeBackupFlag", "备份标记", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.NTinyInt, 0, 0)

            'System.Byte AutoRunFlag;
            .AddNumericField("AutoRunFlag", "自动运行", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.NTinyInt, 0, 0)
        End With
    End Sub

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean
        Return False
    End Function

    Protected Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase
        Return New CBackupSetupRecord(Me)
    End Function

    ''' <summary>
    ''' A class that derives through the protected constructor but does not override this still gets
    ''' a CBackupSetupTbl named Sys_BackupSetup.
    ''' </summary>
    Public Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
        Return New CBackupSetupTbl(App)
    End Function

    ''' <summary>
    ''' Appends five login-related column names to the base list, separated by commas.
    ''' </summary>
    Public Overrides Function GetRecycleFieldList() As String
        Return MyBase.GetRecycleFieldList() & ",LoginID,UserID,ShopID,LoginTime,LogoutTime"
    End Function

    ''' <summary>
    ''' Builds the delete text from the database's DeleteHead, this table's name and the RegisterID;
    ''' for RegisterID 5 it yields DeleteHead followed by "Sys_BackupSetup where RegisterID=5".
    ''' </summary>
    Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
        Dim sRtn As String
        sRtn = oApp.DB.DeleteHead + Me.TableName + " where RegisterID=" + CStr(RegisterID)
        Return sRtn
    End Function

    ''' <summary>
    ''' Field initialisers are the values a new record starts with: 60 backup days, zero dates from
    ''' CFormat.ZeroDate, empty paths and zero flags.
    ''' </summary>
    Public Class CBackupSetupRecord
        Inherits TVIPCardRecord

        'System.DateTime BackupTime;
        Public BackupTime As DateTime = CFormat.ZeroDate()

        'System.Int32 BackupDays;
        Public BackupDays As Int32 = 60

        'System.String BackupPathA;
        Public BackupPathA As String = ""

        'System.String BackupPathB;
        Public BackupPathB As String = ""

        'System.String BackupPathC;
        Public BackupPathC As String = ""

        'System.DateTime MadeBackupDate;
        Public MadeBackupDate As DateTime = CFormat.ZeroDate()

        'System.Byte MadeBackupFlag;
        Public MadeBackupFlag As Byte = 0

        'System.Byte AutoRunFlag;
        Public AutoRunFlag As Byte = 0

        Public Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
        End Sub

        ''' <summary>
        ''' The base columns are synced first, then this table's own; True pushes record values into
        ''' Fields, and False reads them back with CDate and CType, so each column must hold a value
        ''' convertible to its field type.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("BackupTime").Value = BackupTime
                    .Item("BackupDays").Value = BackupDays
                    .Item("BackupPathA").Value = BackupPathA
                    .Item("BackupPathB").Value = BackupPathB
                    .Item("BackupPathC").Value = BackupPathC
                    .Item("MadeBackupDate").Value = MadeBackupDate
                    .Item("MadeBackupFlag").Value = MadeBackupFlag
                    .Item("AutoRunFlag").Value = AutoRunFlag
                Else
                    BackupTime = CDate(.Item("BackupTime").Value)
                    BackupDays = CType(.Item("BackupDays").Value, Int32)
                    BackupPathA = CStr(.Item("BackupPathA").Value)
                    BackupPathB = CStr(.Item("BackupPathB").Value)
                    BackupPathC = CStr(.Item("BackupPathC").Value)
                    MadeBackupDate = CDate(.Item("MadeBackupDate").Value)
                    MadeBackupFlag = CType(.Item("MadeBackupFlag").Value, Byte)
                    AutoRunFlag = CType(.Item("AutoRunFlag").Value, Byte)
                End If
            End With
        End Sub

        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
        End Sub

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub

        ''' <summary>
        ''' Writes the current record values into Fields before CanDelete runs, then deletes only
        ''' when CanDelete allows it; recycling here is a plain delete, and the result is False when
        ''' deletion is refused.
        ''' </summary>
        Public Overrides Function PutToRecycle() As Boolean
            SetValuesToFields()
            If CanDelete() Then
                Return Delete()
            Else
                Return False
            End If
        End Function
    End Class
End Class
    
''' <summary>
''' ProfessionID, VersionID and FuncID together form the primary key, and the two binary document
''' columns are hidden from grids.
''' </summary>
Public Class CHelpInfoTbl
    Inherits TVIPCardTable
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sys_HelpInfo")

        TableText = "系统图片资料"
        With Fields
            'System.Int32 ProfessionID;
            .AddNumericField("ProfessionID", "ProfessionID", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.NInt, 0, 0).IsPrimaryKey = True

            'System.Int32 VersionID;
            .AddNumericField("VersionID", "VersionID", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.NInt, 0, 0).IsPrimaryKey = True

            'System.Int32 FuncID;
            .AddNumericField("FuncID", "FuncID", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.NInt, 0, 0).IsPrimaryKey = True

            'System.Byte ZipMark;
            .AddNumericField("ZipMark", "ZipMark", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.NTinyInt, 0, 0)

            'System.Byte[] DevelopDoc;
            .AddBinaryField("DevelopDoc", "DevelopDoc").ShowInGrid = False

            'System.Byte[] UserDoc;
            .AddBinaryField("UserDoc", "UserDoc").ShowInGrid = False
        End With
    End Sub

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean
        Return False
    End Function

    Protected Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase
        Return New CHelpInfoRecord(Me)
    End Function

    Public Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
        Return New CHelpInfoTbl(App)
    End Function

    ''' <summary>
    ''' Ignores both arguments and returns a fixed list that leaves out DevelopDoc and UserDoc, so
    ''' ordinary queries do not load the binary documents.
    ''' </summary>
    Public Overrides Function OnGetFieldList(ByVal oFields As lbDataAccessHelper.lbnDataAccess.TFieldList, _
                                       ByVal sTableAlias As String) As String
        Return "RegisterID,ProfessionID,VersionID,FuncID,ZipMark"
    End Function

    ''' <summary>
    ''' Limits select-all to RegisterID 0 and the running profession and version; with profession 3
    ''' and version 12 it yields "RegisterID=0 and ProfessionID=3 and VersionID=12".
    ''' </summary>
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Return "RegisterID=0 and ProfessionID=" & CStr(App.RegistryInfo.ProfessionID) & " and VersionID=" & CStr(App.VersionInfo.VersionNumber)
    End Function

    Public Class CHelpInfoRecord
        Inherits TVIPCardRecord

        'System.Int32 ProfessionID;
        Public ProfessionID As Int32 = 0

        'System.Int32 VersionID;
        Public VersionID As Int32 = 0

        'System.Int32 FuncID;
        Public FuncID As Int32 = 0

        'System.Byte ZipMark;
        Public ZipMark As Byte = 1

        'System.Byte[] DevelopDoc;
        Public DevelopDoc As Byte() = Nothing

        'System.Byte[] UserDoc;
        Public UserDoc As Byte() = Nothing

        ''' <summary>
        ''' Declared in this record and synced explicitly in SyncWithFields alongside the table's
        ''' own columns.
        ''' </summary>
        Public RegisterID As Int32 = 0

        Public Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
        End Sub

        ''' <summary>
        ''' Binary columns are read back with CType to Byte(), so a column value must already be a
        ''' byte array.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("RegisterID").Value = RegisterID
                    .Item("ProfessionID").Value = ProfessionID
                    .Item("VersionID").Value = VersionID
                    .Item("FuncID").Value = FuncID
                    .Item("ZipMark").Value = ZipMark
                    .Item("DevelopDoc").Value = DevelopDoc
                    .Item("UserDoc").Value = UserDoc
                Else
                    RegisterID = CInt(.Item("RegisterID").Value)
                    Me.ProfessionID = CInt(.Item("ProfessionID").Value)
                    Me.VersionID = CInt(.Item("VersionID").Value)
                    Me.FuncID = CInt(.Item("FuncID").Value)
                    Me.ZipMark = CByte(.Item("ZipMark").Value)
                    Me.DevelopDoc = CType(.Item("DevelopDoc").Value, Byte())
                    Me.UserDoc = CType(.Item("UserDoc").Value, Byte())
                End If
            End With
        End Sub

        ''' <summary>
        ''' Text is stored as bytes in the system's default encoding, so reading text back is only
        ''' faithful on a machine with the same default code page.
        ''' </summary>
        Public Property DevelopDocText() As String
            Get
                If DevelopDoc Is Nothing Then Return ""
                Return System.Text.Encoding.Default.GetString(Me.DevelopDoc)
            End Get
            Set(ByVal Value As String)
                ' An empty or Nothing value stores Nothing rather than an empty array, and the
                ' getter turns Nothing back into "", so clearing the text round-trips as "".
                If Len(Value) > 0 Then
                    DevelopDoc = System.Text.Encoding.Default.GetBytes(Value)
                Else
                    DevelopDoc = Nothing
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same conversion as DevelopDocText, applied to UserDoc, with the same default encoding
        ''' and empty-string handling.
        ''' </summary>
        Public Property UserDocText() As String
            Get
                If UserDoc Is Nothing Then Return ""
                Return System.Text.Encoding.Default.GetString(Me.UserDoc)
            End Get
            Set(ByVal Value As String)
                If Len(Value) > 0 Then
                    UserDoc = System.Text.Encoding.Default.GetBytes(Value)
                Else
                    UserDoc = Nothing
                End If
            End Set
        End Property

        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
        End Sub

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub

    End Class

End Class

''' <summary>
''' Takes its columns and record behaviour from CLoginTbl and only changes the table name to
''' Sys_LoginHistory.
''' </summary>
Public Class CLoginHistoryTbl
    Inherits CLoginTbl

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sys_LoginHistory")
    End Sub

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean
        Return False
    End Function
    Protected Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase
        Return New CLoginHistoryRecord(Me)
    End Function

    ''' <summary>
    ''' Returns a CLoginHistoryTbl rather than the base type, so copies keep pointing at
    ''' Sys_LoginHistory.
    ''' </summary>
    Public Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
        Return New CLoginHistoryTbl(App)
    End Function

    Public Class CLoginHistoryRecord
        Inherits CLoginTbl.CLoginRecord

        Public Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' Runs the base generation first, then fills in history-specific values.
        ''' </summary>
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' A LoginID already set to 1 or more is kept, so a history row can carry the ID of the
            ' login it records; 0 or a negative value gets a new one from GetMaxIDExtend.
            If LoginID < 1 Then
                LoginID = Table.GetMaxIDExtend("LoginID")
            End If
            ' LoginTime is always replaced with the current local time, even when LoginID was
            ' kept.
            LoginTime = Now()
        End Sub

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()

        End Sub
    End Class
End Class

End Namespace
