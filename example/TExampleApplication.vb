Imports System.IO
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary
Imports VIPCardLibrary.HumanResources
Imports VIPCardLibrary.VIPServer.Registry

''' <summary>
''' The host's concrete application: the library's client application over a SQLite database file,
''' created from the scripts of src/Database when it is missing, with the framework's rights manager
''' and grid service.
''' </summary>
Public Class TExampleApplication
    Inherits TVIPCardApplicationLib

    Private m_DB As lbnDB.lbcDBBase = Nothing
    Private ReadOnly m_UR As New lbnUserRight.CRightManager
    Private ReadOnly m_GridOP As New lbnDataAccess.CDataGridViewOperation
    Private m_AppService As TExampleAppService = Nothing

    ''' <summary>The example's merchant (its login account) and the one function it shows.</summary>
    Public Const C_RegAccountID As String = "example"
    Public Const C_FuncCoreParameter As Integer = 101

    ''' <summary>The client over the database file; eAppType tCacheApplication makes it a cache client.</summary>
    Public Sub New(ByVal sDBFile As String, Optional ByVal eAppType As lbnDataAccess.lbeApplicationType = lbnDataAccess.lbeApplicationType.tClientApplication)
        MyBase.New(eAppType)
        ConnectToServer(sDBFile)
    End Sub

    Public Overrides ReadOnly Property DB() As lbnDB.lbcDBBase
        Get
            Return m_DB
        End Get
    End Property
    Public Overrides ReadOnly Property UR() As lbnUserRight.CRightManager
        Get
            Return m_UR
        End Get
    End Property
    Public Overrides ReadOnly Property GridOP() As lbnDataAccess.IGridOperation
        Get
            Return m_GridOP
        End Get
    End Property
    Public Overrides ReadOnly Property AppService() As TAppServiceBase
        Get
            If m_AppService Is Nothing Then m_AppService = New TExampleAppService(Me)
            Return m_AppService
        End Get
    End Property

    ''' <summary>Opens the database file; a missing file is created and given the schema.</summary>
    Public Overrides Function ConnectToServer(ByVal sDBFile As String) As Boolean
        Dim bNew As Boolean = Not File.Exists(sDBFile)
        m_DB = New lbnDB.lbcDBBase(sDBFile)
        If bNew Then
            Dim aScripts() As String = Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database"), "*.sql")
            Array.Sort(aScripts)
            For Each sScript As String In aScripts
                If Not m_DB.RunScriptFile(sScript) Then Return False
            Next
        End If
        Return m_DB.Connect()
    End Function

    ''' <summary>Registers the functions the example shows: the core parameters.</summary>
    Public Overrides Sub Init()
        m_UR.AddFunc(C_FuncCoreParameter, 0, CFuncTypeList.Normal, "sysCoreParameter", "核心参数")
    End Sub

    ''' <summary>
    ''' Logs the user on to the example's merchant. The first start, with no registration yet, signs the merchant
    ''' up as a sign-up leaves it: its registration with this worker number and password and its registrant user
    ''' (CUserTbl.gCreateTopUser). The trade's licensed functions are not the example's to grant.
    ''' </summary>
    Public Function LogonExample(ByVal sWorkerNo As String, ByVal sPassword As String) As Boolean
        If Not OpenRegistry(C_RegAccountID) Then
            DB.Errors.Clear()
            Dim oRegTbl As New CRegistryTbl(Me)
            oRegTbl.ChangeRegisterID(1)
            Dim oReg As CRegistryTbl.CRegistryRecord = oRegTbl.NewRecord(lbeRecordState.NewAdd)
            oReg.RegAccountID = C_RegAccountID
            oReg.RegWorkNo = sWorkerNo
            oReg.RegPassword = sPassword
            If Not oReg.SubmitExtend(False) OrElse Not OpenRegistry(C_RegAccountID) Then Return False
            CUserTbl.gCreateTopUser(Me, oReg)
        End If
        Return Logon(C_RegAccountID, sWorkerNo, sPassword)
    End Function

    Public Overrides Function GetButtonImageList(ByVal e As Enums.lbeButtonImageSizeType) As Object
        Dim nSize As Integer = Choose(e + 1, 16, 32, 48)
        Return New ImageList With {.ImageSize = New Size(nSize, nSize)}
    End Function

End Class

''' <summary>The host's images and global values: plain image lists and a dictionary.</summary>
Public Class TExampleAppService
    Inherits TAppServiceBase

    Private ReadOnly m_Values As New Dictionary(Of String, Object)
    Private ReadOnly m_ImageLists As New Dictionary(Of Enums.lbeMenuImgList, ImageList)

    Public Sub New(ByVal oApp As TApplicationBase)
        MyBase.New(oApp)
    End Sub

    Public Overrides Function GetImageList(ByVal e As Enums.lbeMenuImgList) As ImageList
        If Not m_ImageLists.ContainsKey(e) Then m_ImageLists.Add(e, New ImageList)
        Return m_ImageLists(e)
    End Function
    Public Overrides Function GetImageKey(ByVal e As Enums.lbeMenuItemIcon) As String
        Return e.ToString()
    End Function
    Public Overrides Function CreateImageList(ByVal ParamArray eArray() As Enums.lbeMenuItemIcon) As ImageList
        Dim oList As New ImageList
        For Each e As Enums.lbeMenuItemIcon In eArray
            oList.Images.Add(GetImageKey(e), New Bitmap(16, 16))
        Next
        Return oList
    End Function
    Default Public Overrides Property GlobalValue(ByVal sKey As String) As Object
        Get
            Return If(m_Values.ContainsKey(sKey), m_Values(sKey), Nothing)
        End Get
        Set(ByVal value As Object)
            m_Values(sKey) = value
        End Set
    End Property
    ''' <summary>The example has no member selected anywhere.</summary>
    Public Overrides Function GetMemberRecord() As Sales.CMemberTbl.CMemberRecord
        Return Nothing
    End Function
    ''' <summary>The image's index in the list, added as a blank image the first time.</summary>
    Public Overrides Function ImgKeyToImageIdx(ByVal eImageList As Enums.lbeMenuImgList, ByVal sImgKey As String) As Integer
        Dim oList As ImageList = GetImageList(eImageList)
        If Not oList.Images.ContainsKey(sImgKey) Then oList.Images.Add(sImgKey, New Bitmap(16, 16))
        Return oList.Images.IndexOfKey(sImgKey)
    End Function
End Class
