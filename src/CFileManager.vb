''' <summary>
''' Resolves the application's working folders and files from one base path, and reads a few Windows
''' locations and the current user name. The constructor stores the base path and creates the Icons,
''' MyDocuments, Bak and FileLog folders under it when they are missing. Every path property is then
''' built on demand by joining mdlFuncs.SafePath of that base with a fixed folder or file name, so
''' all of them follow the base path. SetDBPath can override only the database folder, and the
''' settings file is opened lazily on first use of Ini.
''' </summary>
Public Class CFileManager
    Private m_AppPath As String = ""
    Private m_DBPath As String = ""
    Protected m_Ini As CIni

    Private Declare Function GetTempPath Lib "kernel32" Alias "GetTempPathA" (ByVal nBufferLength As Integer, ByVal lpBuffer As String) As Integer
    Private Declare Function GetSystemDirectory Lib "kernel32" Alias "GetSystemDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Private Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer

    Public Sub New()
        ' Chains to the path constructor with the executable's folder, so the default instance
        ' also creates the working folders.
        Me.New(System.Windows.Forms.Application.StartupPath)
    End Sub

    Public ReadOnly Property Ini() As CIni
        Get
            ' The CIni is created once and cached. Its file sits under the startup folder rather
            ' than under AppPath, so an instance built on another base path still uses this
            ' settings file.
            If m_Ini Is Nothing Then
                Dim sIniFile As String = mdlFuncs.SafePath(System.Windows.Forms.Application.StartupPath) & "MySetting.ini"
                m_Ini = New CIni(sIniFile)
            End If
            Return m_Ini
        End Get
    End Property

    Public Sub New(ByVal sAppPath As String)
        m_AppPath = sAppPath
        ' Any failure while checking or creating a folder is skipped. Construction continues, and
        ' a folder may simply be absent afterwards.
        On Error Resume Next
        If Not System.IO.Directory.Exists(IconsPath) Then
            MkDir(IconsPath)
        End If
        If Not System.IO.Directory.Exists(DocPath) Then
            MkDir(DocPath)
        End If
        If Not System.IO.Directory.Exists(DefaultBakPath) Then
            MkDir(DefaultBakPath)
        End If
        If Not System.IO.Directory.Exists(FileLogPath) Then
            MkDir(FileLogPath)
        End If
    End Sub

    Public Sub SetDBPath(ByVal sDBPath As String)
        m_DBPath = sDBPath
    End Sub

    Public ReadOnly Property AppPath() As String
        Get
            Return m_AppPath
        End Get
    End Property

    Public Function GetTempPath() As String
        Return System.IO.Path.GetTempPath()
    End Function

    Public ReadOnly Property MenuPath() As String
        Get
            Return mdlFuncs.SafePath(m_AppPath) & "Menus"
        End Get
    End Property

    Public ReadOnly Property FileLogPath() As String
        Get
            Return mdlFuncs.SafePath(m_AppPath) & "FileLog"
        End Get
    End Property

    Public ReadOnly Property DefaultBakPath() As String
        Get
            Return mdlFuncs.SafePath(m_AppPath) & "Bak"
        End Get
    End Property

    Public Function GetMenuFile() As String
        Return mdlFuncs.SafePath(MenuPath) & "FuncList.mnu"
    End Function

    Public ReadOnly Property IconsPath() As String
        Get
            Return mdlFuncs.SafePath(m_AppPath) & "Icons"
        End Get
    End Property

    Public ReadOnly Property DBPath() As String
        Get
            ' An empty or unset override falls back to the DB folder under AppPath. Any non-empty
            ' value from SetDBPath is returned exactly as given.
            If Len(m_DBPath) > 0 Then
                Return m_DBPath
            Else
                Return mdlFuncs.SafePath(m_AppPath) & "DB"
            End If
        End Get
    End Property

    Public ReadOnly Property DocPath() As String
        Get
            Return mdlFuncs.SafePath(m_AppPath) & "MyDocuments"
        End Get
    End Property

    Public ReadOnly Property AutoUpgradeExeFile() As String
        Get
            Return mdlFuncs.SafePath(m_AppPath) & "VipCardAutoUpgrade\VIPCardAutoUpgradeEx.exe"
        End Get
    End Property

    Public ReadOnly Property AutoUpgradePath() As String
        Get
            Return mdlFuncs.SafePath(m_AppPath) & "VipCardAutoUpgrade"
        End Get
    End Property

    Public ReadOnly Property HelpUmlFile() As String
        Get
            Return mdlFuncs.SafePath(DocPath) & "VIP卡管理系统.uml"
        End Get
    End Property

    Public Function LbGetTempPath() As String
        Return System.IO.Path.GetTempPath()
    End Function

    Public Function LbGetSystemDirectory() As String
        Dim nLen As Integer
        Dim sBuffer As String = Space(255)
        ' The API reports how many characters it wrote into the space-filled buffer, and Left
        ' trims the padding. A return of 0 on failure yields an empty string.
        nLen = GetSystemDirectory(sBuffer, 255)
        sBuffer = Left(sBuffer, nLen)
        Return sBuffer
    End Function

    Public Function LbGetWindowsDirectory() As String
        Dim nLen As Integer
        Dim sBuffer As String = New String(Chr(0), 150)
        nLen = GetWindowsDirectory(sBuffer, 150)
        Return Left(sBuffer, nLen)
    End Function

    Public Function LBGetNetUser() As String
        Dim sUser As String = System.Security.Principal.WindowsIdentity.GetCurrent().Name
        ' Account names come back as DOMAIN\User, and swapping the backslash gives DOMAIN_User,
        ' which can serve as a single file or folder name.
        sUser = Replace(sUser, "\", "_")
        Return sUser
    End Function
End Class
