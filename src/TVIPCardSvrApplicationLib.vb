' Forms the base of the server-side application of the card system. The constructor fixes the
' application type as server and its name. IsLogon depends only on whether the subclass's DB
' property returns an object. A lazily built record for this machine's client menu file is cached
' on first use. Connection, database, rights, registration and button images are left to
' subclasses.
Imports lbDataAccessHelper
Imports VIPCardLibrary.VIPServer
Public MustInherit Class TVIPCardSvrApplicationLib
    Inherits TCommonApplicationLib

    ''' <summary>
    ''' Cache for ClientMenuFileRecord; Nothing until the first read, and nothing here resets it.
    ''' </summary>
    Private m_ClientMenuFileRecord As VIPServer.Registry.CClientMenuFileTbl.CClientMenuFileRecord = Nothing

    Sub New()
        MyBase.New(lbnDataAccess.lbeApplicationType.tServerApplication, "VIPCardSystem_Server")
    End Sub
    Public Overridable Function Logon(ByVal sWorkerNo As String, ByVal sPwd As String) As Boolean
        ' The base implementation accepts any worker number and password; a subclass must override
        ' it to check them.
        Return True
    End Function
    Public Overrides Function IsLogon() As Boolean
        ' Being logged on means only that DB is not Nothing, so the answer depends entirely on the
        ' subclass's DB implementation.
        Return Not DB Is Nothing
    End Function
    Public MustOverride Function RequestRegisterID(ByVal sServerIP As String, ByVal sRegAccountID As String) As Integer
    Public MustOverride Overrides ReadOnly Property UR() As lbDataAccessHelper.lbnUserRight.CRightManager

    Public MustOverride Overrides Function ConnectToServer(ByVal sServerIP As String) As Boolean
    Public MustOverride Overrides ReadOnly Property DB() As lbnDB.lbcDBBase
    Public MustOverride Overrides ReadOnly Property GridOP() As lbnDataAccess.IGridOperation

    Public MustOverride Overloads Overrides Sub Init()

    Public ReadOnly Property ClientMenuFileRecord() As VIPServer.Registry.CClientMenuFileTbl.CClientMenuFileRecord
        Get
            ' Built once, keyed by this host's name. If GetDetail finds a stored row, the record
            ' is marked modified so that a later save updates it. Otherwise it is marked added so
            ' that a later save inserts it.
            If m_ClientMenuFileRecord Is Nothing Then
                Dim oTbl As New VIPServer.Registry.CClientMenuFileTbl(Me)
                m_ClientMenuFileRecord = oTbl.NewRecord(lbDataAccessHelper.lbnDataAccess.lbeRecordState.tDetail)
                m_ClientMenuFileRecord.PCName = PCInfo.GetHostHame()
                If m_ClientMenuFileRecord.GetDetail Then
                    m_ClientMenuFileRecord.SetModified()
                Else
                    m_ClientMenuFileRecord.SetAdded()
                End If
            End If
            Return m_ClientMenuFileRecord
        End Get
    End Property

    Public MustOverride Sub Register(ByVal oRegistryRecord As VIPServer.Registry.CRegistryTbl.CRegistryRecord)
    Public MustOverride Overrides Function GetButtonImageList(ByVal e As VIPCardLibrary.Enums.lbeButtonImageSizeType) As Object

End Class
