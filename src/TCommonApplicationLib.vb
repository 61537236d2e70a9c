Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.HumanResources
Imports VIPCardLibrary.VIPServer.Registry

''' <summary>
''' The application object the client and the server share: the merchant logged on (RegisterID and
''' its registry row), the user, the shop the user operates and that shop's owner, and the services
''' every table reaches through App. The connection, rights, grid service, images and Init come from
''' the host (TApplicationBase's MustOverride members, GetButtonImageList and AppService).
''' </summary>
Public MustInherit Class TCommonApplicationLib
    Inherits TApplicationBase

    Protected m_RegisterID As Integer = 0
    Protected m_CurrentUser As CUserTbl.CUserRecord = Nothing
    Protected m_RegistryInfo As CRegistryTbl.CRegistryRecord = Nothing
    Protected m_OpShopID As Integer = 0
    Protected m_OpParentShopID As Integer = 0
    Protected m_ShopOwnerUserID As Integer = 0
    Private m_FileManager As CFileManager = Nothing
    Private m_VersionInfo As TVersionInfo = Nothing
    Private m_RecycleTbl As Sys.CRecycleTbl = Nothing
    Private m_ObjectManager As TObjectManager = Nothing

    ''' <summary>Raised by OnCoreParamChanged, after the core parameters were saved.</summary>
    Public Event CoreParamChanged As EventHandler

    Public Sub New(ByVal eAppType As lbnDataAccess.lbeApplicationType, ByVal sAppName As String)
        MyBase.New(eAppType, sAppName)
    End Sub

    Public MustOverride Function GetButtonImageList(ByVal e As Enums.lbeButtonImageSizeType) As Object
    ''' <summary>The host's images and global values.</summary>
    Public MustOverride ReadOnly Property AppService() As TAppServiceBase

    ''' <summary>The merchant logged on; 0 before a logon.</summary>
    Public ReadOnly Property RegisterID() As Integer
        Get
            Return m_RegisterID
        End Get
    End Property
    ''' <summary>The user logged on, or Nothing.</summary>
    Public ReadOnly Property CurrentUser() As CUserTbl.CUserRecord
        Get
            Return m_CurrentUser
        End Get
    End Property
    ''' <summary>The merchant's VIP_Registry row, or Nothing before a logon.</summary>
    Public ReadOnly Property RegistryInfo() As CRegistryTbl.CRegistryRecord
        Get
            Return m_RegistryInfo
        End Get
    End Property
    ''' <summary>The shop the current user operates.</summary>
    Public ReadOnly Property OpShopID() As Integer
        Get
            Return m_OpShopID
        End Get
    End Property
    ''' <summary>The parent shop of OpShopID (0 for a top shop).</summary>
    Public ReadOnly Property OpParentShopID() As Integer
        Get
            Return m_OpParentShopID
        End Get
    End Property
    ''' <summary>The owner (a UserID) of OpShopID; owner-kept tables are scoped by it.</summary>
    Public ReadOnly Property ShopOwnerUserID() As Integer
        Get
            Return m_ShopOwnerUserID
        End Get
    End Property
    Public Overridable ReadOnly Property MsgBoxTitle() As String
        Get
            Return AppName
        End Get
    End Property

    Public ReadOnly Property FileManager() As CFileManager
        Get
            If m_FileManager Is Nothing Then m_FileManager = New CFileManager()
            Return m_FileManager
        End Get
    End Property
    Public ReadOnly Property VersionInfo() As TVersionInfo
        Get
            If m_VersionInfo Is Nothing Then m_VersionInfo = New TVersionInfo()
            Return m_VersionInfo
        End Get
    End Property
    ''' <summary>The recycle-bin counts that records update when they are recycled or restored.</summary>
    Public ReadOnly Property RecycleTbl() As Sys.CRecycleTbl
        Get
            If m_RecycleTbl Is Nothing Then m_RecycleTbl = New Sys.CRecycleTbl(Me)
            Return m_RecycleTbl
        End Get
    End Property
    Public ReadOnly Property ObjectManager() As TObjectManager
        Get
            If m_ObjectManager Is Nothing Then m_ObjectManager = New TObjectManager(Me)
            Return m_ObjectManager
        End Get
    End Property

    ''' <summary>Logged on means a user has logged on through the application.</summary>
    Public Overrides Function IsLogon() As Boolean
        Return m_CurrentUser IsNot Nothing AndAlso m_CurrentUser.IsLogon()
    End Function

    Public Overridable Sub OnCoreParamChanged()
        RaiseEvent CoreParamChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The shops the current user may work in (all shops for the registrant, the owner's shops for an
    ''' owner, else the operating shop), as ShopID/ShopName items; with bAll an item 0 "全部" first.
    ''' </summary>
    Public Function UserShopComboBoxFillItems(ByVal bAll As Boolean) As TIntKeyValueList
        If m_CurrentUser Is Nothing Then Return ShopFillItems("", bAll)
        Return ShopFillItems(m_CurrentUser.LoginUserWhereSegment("a"), bAll)
    End Function

    ''' <summary>The register's shops meeting sWhere (alias "a" is Sales_Shop), by parent and name.</summary>
    Protected Function ShopFillItems(ByVal sWhere As String, ByVal bAll As Boolean) As TIntKeyValueList
        Dim oList As New TIntKeyValueList(TIntKeyValueList.SortByMode.None, False)
        If bAll Then oList.Add(0, "全部", "")
        Dim oTbl As New Sales.CShopDataView(Me)
        oTbl.UserFilterWhere = sWhere
        oTbl.LoadFromTable()
        For i As Integer = 0 To oTbl.Rows.UBound
            With CType(oTbl.Rows(i), Sales.CShopDataView.CShopDataViewRecord)
                oList.Add(.ShopID, .ShopName, "")
            End With
        Next
        Return oList
    End Function
End Class
