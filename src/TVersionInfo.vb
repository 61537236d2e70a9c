Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sys
Imports lbDataAccessHelper.lbnDataAccess
''' <summary>
''' Settings live in Shared fields. Instance properties only read them, so every instance sees the
''' same values.
''' </summary>
Public Class TVersionInfo
    ''' <summary>
    ''' Const values are copied into each assembly that references them at compile time, so a
    ''' changed value reaches callers in other assemblies only after those assemblies are
    ''' recompiled.
    ''' </summary>
    Public Const C_FirebirdClientDB = "VIPCARDMANAGER.FDB"
    Public Const C_FirebirdServerDB = "VIPSystemSvrDB.FDB"
    Public Const C_FirebirdListenPort As Integer = 0
    Public Const C_FdTriggerCallerParam As Byte = 0
    Public Const C_SqlClientDB = "VIPCardManagerDB"
    Public Const C_SqlClientDB_Test = "VIPCardManagerDB_Test"
    Public Const C_SqlServerDB = "VIPSystemSvrDB"
    Public Const C_SqlListenPort As Integer = 27967
    Public Const C_SqlUserID = "sa"
    Public Const C_SqlPwd = "<SQL_PASSWORD>"
    Public Const C_MaxConnPoolSize As Integer = 27900
    Public Const C_SqlTriggerCallerParam As Byte = 0
    'oracle
    Public Const C_OracleClientDB = "VIPCardManagerDB"
    Public Const C_OracleClientDB_Test = "VIPCardManagerDB_Test"
    Public Const C_OracleServerDB = "VIPSystemSvrDB"
    Public Const C_OracleListenPort As Integer = 0
    Public Const C_OracleUserID = "sysdba"
    Public Const C_OraclePwd = "<ORACLE_PASSWORD>"
    ''' <summary>
    ''' Defaults to SQL Server. IsSinglePCVersion depends on this value together with gSupportMode.
    ''' </summary>
    Public Shared gDatabaseType As lbeDBEngine = lbeDBEngine.TSql
    ''' <summary>
    ''' ReadOnly fields are fixed at type initialization.
    ''' </summary>
    Public Shared ReadOnly gVersionNumber As Integer = 1            ' Project Level
    ''' <summary>
    ''' Unlike gVersionNumber, this value has no instance property in this class, so code reads it
    ''' through the shared field.
    ''' </summary>
    Public Shared ReadOnly gSubVersionNbr As Integer = 2            ' Project Level
    ''' <summary>
    ''' This field is Shared but not ReadOnly, so code can reassign it at run time, and
    ''' VersionStartDate then returns the new date on every instance.
    ''' </summary>
    Public Shared gVersionStartDate As Date = CDate("2013-06-16")       ' project Level

    ''' <summary>
    ''' These Shared fields are writable, so each property below returns whatever value was assigned
    ''' last, not necessarily the initializer shown here.
    ''' </summary>
    Public Shared gRunEnvironment As lbeRunEnvironment = lbeRunEnvironment.Internet
    Public Shared gSupportMode As lbeSupportMode = lbeSupportMode.MultiUserSupport
    Public Shared gSoftwareType As lbeSoftwareType = lbeSoftwareType.Client
    Public Shared gTestingVersion As Boolean = True
    Public Shared gShowAllFuncsForTest As Boolean = False
    Public Shared gLtdURL As String = "www.examplesoft.example"         ' Project Level
    Public Shared gLtdTitle As String = "示 例 科 技"               ' Project Level
    ''' <summary>
    ''' FromKnownColor keeps a reference to a system color, so the actual shade comes from the
    ''' current system color settings.
    ''' </summary>
    Public Shared gLtdTitleColor As System.Drawing.Color = Drawing.Color.FromKnownColor(Drawing.KnownColor.HotTrack)
    Public Shared gMiddleTitle As String = "挖掘管理您的财富！"
    Public Shared gAllowFirstNavNotice As Boolean = True
    'For Firebird 2.1
    Public Shared ReadOnly gFirebirdUser As String = "sysdba"
    Public Shared ReadOnly gFirebirdPwd As String = "<FIREBIRD_PASSWORD>"

    'UDisk
    Public Shared ReadOnly gUDisk_AppId As String = "1234567890ABCDEF"

    ''' <summary>
    ''' These three writable shared counts are not exposed through any property in this class and
    ''' are read only through the fields.
    ''' </summary>
    Public Shared gTestVerMemberLtd As Integer = 20
    Public Shared gTestVerProductLtd As Integer = 10
    Public Shared gTestVerShopLtd As Integer = 1

    ''' <summary>
    ''' Each getter reads its shared field on every call rather than caching it, so reassigning a
    ''' field changes the result for instances that already exist.
    ''' </summary>
    Public ReadOnly Property DatabaseType() As lbeDBEngine
        Get
            Return gDatabaseType
        End Get
    End Property

    Public ReadOnly Property VersionNumber() As Integer
        Get
            Return gVersionNumber
        End Get
    End Property
    Public ReadOnly Property VersionStartDate() As Date
        Get
            Return gVersionStartDate
        End Get
    End Property
    Public ReadOnly Property RunEnvironment() As lbeRunEnvironment
        Get
            Return gRunEnvironment
        End Get
    End Property
    Public ReadOnly Property SoftwareType() As lbeSoftwareType
        Get
            Return gSoftwareType
        End Get
    End Property
    Public ReadOnly Property SupportMode() As lbeSupportMode
        Get
            Return gSupportMode
        End Get
    End Property
    Public ReadOnly Property TestingVersion() As Boolean
        Get
            Return gTestingVersion
        End Get
    End Property

    ''' <summary>
    ''' This is the only read-write property here; all the others are ReadOnly views of the shared
    ''' fields.
    ''' </summary>
    Public Property ShowAllFuncsForTest() As Boolean
        Get
            Return gShowAllFuncsForTest
        End Get
        Set(ByVal Value As Boolean)
            ' Changes the shared flag for every instance, not just this one.
            gShowAllFuncsForTest = Value
        End Set
    End Property
    ''' <summary>
    ''' Both fields are read when the method is called, so its result follows any reassignment of
    ''' gDatabaseType or gSupportMode. AndAlso skips the gSupportMode check when the engine is not
    ''' Firebird.
    ''' </summary>
    Public Function IsSinglePCVersion() As Boolean
        ' True only for Firebird with SingleUserOnly; the defaults (TSql, MultiUserSupport) give
        ' False.
        If gDatabaseType = lbeDBEngine.FireBird AndAlso gSupportMode = lbeSupportMode.SingleUserOnly Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
