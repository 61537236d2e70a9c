' Replacement of the maker's framework (lbDataAccessHelper), written from the library's callers.
' The framework part of an application object: its kind, its connection and its services.
Namespace lbDataAccessHelper

    Public MustInherit Class TApplicationBase
        Private m_AppType As lbnDataAccess.lbeApplicationType
        Private m_AppName As String

        ''' <summary>Raised after a record or a table was changed (caches and other sub-apps listen).</summary>
        Public Event RecordSubmitted(ByVal sender As Object, ByVal e As lbnDataAccess.CRecordSubmittedArgs)

        Public Sub New(ByVal eAppType As lbnDataAccess.lbeApplicationType, ByVal sAppName As String)
            m_AppType = eAppType
            m_AppName = sAppName
        End Sub

        Public ReadOnly Property AppType() As lbnDataAccess.lbeApplicationType
            Get
                Return m_AppType
            End Get
        End Property
        Public ReadOnly Property AppName() As String
            Get
                Return m_AppName
            End Get
        End Property

        Public MustOverride ReadOnly Property DB() As lbnDB.lbcDBBase
        Public MustOverride ReadOnly Property UR() As lbnUserRight.CRightManager
        ''' <summary>The host's grid service, used by TTableBase.FillGrid.</summary>
        Public MustOverride ReadOnly Property GridOP() As lbnDataAccess.IGridOperation
        Public MustOverride Function ConnectToServer(ByVal sServerIP As String) As Boolean
        Public MustOverride Sub Init()

        Public Overridable Function IsLogon() As Boolean
            Return DB IsNot Nothing
        End Function
        ''' <summary>A cache application keeps local copies of the server's tables.</summary>
        Public Overridable Function IsCacheApp() As Boolean
            Return m_AppType = lbnDataAccess.lbeApplicationType.tCacheApplication
        End Function
        Public Overridable Sub OnRecordSubmitted(ByVal sender As Object, ByVal e As lbnDataAccess.CRecordSubmittedArgs)
            RaiseEvent RecordSubmitted(sender, e)
        End Sub
    End Class

End Namespace
