Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.HumanResources
Imports VIPCardLibrary.VIPServer.Registry

''' <summary>
''' Client-side application object: what a host derives from. The host supplies DB, UR, GridOP,
''' ConnectToServer, Init, GetButtonImageList and AppService, then calls Logon; the merchant's core
''' parameters, trade rights, shop cache and the fill-item lists are built here from the tables.
''' </summary>
Public MustInherit Class TVIPCardApplicationLib
    Inherits TCommonApplicationLib

    Private m_CacheContainer As TCacheContainer = Nothing
    Private m_CoreParameter As Sys.CCoreParameterTbl.CCoreParameterRecord = Nothing
    Private m_ClientProfessionRecord As CClientProfessionTbl.CClientProfessionRecord = Nothing

    Sub New()
        Me.New(lbnDataAccess.lbeApplicationType.tClientApplication)
    End Sub
    ''' <summary>A client of the given kind: tCacheApplication for one that keeps a cache of the server's tables (IsCacheApp).</summary>
    Protected Sub New(ByVal eAppType As lbnDataAccess.lbeApplicationType)
        MyBase.New(eAppType, "VIPCardSystem_Client")
    End Sub

    ''' <summary>
    ''' Opens the merchant whose registration (VIP_Registry) has this login account: its RegisterID and
    ''' registry row are then what every table works on. False, with the reason in DB.Errors, when no
    ''' such registration exists.
    ''' </summary>
    Public Function OpenRegistry(ByVal sRegAccountID As String) As Boolean
        Dim oRegTbl As New CRegistryTbl(Me)
        Dim oDataTbl As DataTable = DB.GetDataTable(DB.SelectHead & "* from " & oRegTbl.TableName & _
            " where DeleteFlag=0 and RegAccountID=" & DB.AddC(sRegAccountID))
        If oDataTbl.Rows.Count < 1 Then Return pRefuse("帐号不存在: " & sRegAccountID)
        m_RegistryInfo = oRegTbl.NewRecord(lbeRecordState.Readonly)
        m_RegistryInfo.GetValuesFromDataTbl(oDataTbl, 0)
        m_RegisterID = CInt(oDataTbl.Rows(0).Item("RegisterID"))
        m_CurrentUser = Nothing
        m_CacheContainer = Nothing
        m_CoreParameter = Nothing
        m_ClientProfessionRecord = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Logs a user of a merchant on, as a host does it: the merchant is opened (OpenRegistry), then the
    ''' user (VIP_Users, by work number) must be enabled and give the right password. Then the user,
    ''' operating shop and its owner are set and the logon is written to Sys_LoginHistory. A refusal
    ''' sets no user and leaves the reason in DB.Errors.
    ''' </summary>
    Public Function Logon(ByVal sRegAccountID As String, ByVal sWorkerNo As String, ByVal sPassword As String) As Boolean
        If Not OpenRegistry(sRegAccountID) Then Return False
        Dim oUser As CUserTbl.CUserRecord = New CUserTbl(Me).NewRecord(lbeRecordState.Readonly)
        If Not oUser.GetDetailExtend(sWorkerNo) OrElse oUser.DeleteFlag > 0 OrElse oUser.Password <> sPassword Then
            Return pRefuse("工号或密码错误!")
        End If
        If oUser.State <> Enums.lbeState.Enabled Then Return pRefuse("用户已禁用: " & sWorkerNo)

        m_CurrentUser = oUser
        oUser.LoginTime = Now
        m_OpShopID = oUser.OpShopID
        m_OpParentShopID = CacheContainer.GetShopParentID(m_OpShopID)
        m_ShopOwnerUserID = CacheContainer.GetShopOwnerUserID(m_OpShopID)

        Dim oLogin As Sys.CLoginTbl.CLoginRecord = New Sys.CLoginHistoryTbl(Me).NewRecord(lbeRecordState.NewAdd)
        oLogin.UserID = oUser.UserID
        oLogin.ShopID = m_OpShopID
        oLogin.SubmitExtend(False)
        Return True
    End Function
    Private Function pRefuse(ByVal sMsg As String) As Boolean
        DB.Errors.Add(1001, "Logon", sMsg)
        Return False
    End Function

    ''' <summary>The register's shops, kept for the parent-shop and owner lookups of shop records.</summary>
    Public ReadOnly Property CacheContainer() As TCacheContainer
        Get
            If m_CacheContainer Is Nothing Then m_CacheContainer = New TCacheContainer(Me)
            Return m_CacheContainer
        End Get
    End Property

    ''' <summary>The merchant's core parameters (its VIP_CoreParameter row; defaults when it has none).</summary>
    Public ReadOnly Property CoreParameter() As Sys.CCoreParameterTbl.CCoreParameterRecord
        Get
            If m_CoreParameter Is Nothing Then
                m_CoreParameter = New Sys.CCoreParameterTbl(Me, False).NewRecord(lbeRecordState.Readonly)
                If m_CoreParameter.GetDetail() Then m_CoreParameter.SetModified() Else m_CoreParameter.SetAdded()
            End If
            Return m_CoreParameter
        End Get
    End Property

    ''' <summary>The merchant's trade (RegistryInfo.ProfessionID) with the functions it may use.</summary>
    Public ReadOnly Property ClientProfessionRecord() As CClientProfessionTbl.CClientProfessionRecord
        Get
            If m_ClientProfessionRecord Is Nothing Then
                m_ClientProfessionRecord = New CClientProfessionTbl.CClientProfessionRecord(New CClientProfessionTbl(Me), RegistryInfo.ProfessionID)
            End If
            Return m_ClientProfessionRecord
        End Get
    End Property

    ''' <summary>All shops of the register as ShopID/ShopName items.</summary>
    Public Function AllShopComboBoxFillItems() As TIntKeyValueList
        Return ShopFillItems("", False)
    End Function

    ''' <summary>The member grades as MemberGradeID/GradeName items.</summary>
    Public Function GradeIDComboBoxFillItems() As TIntKeyValueList
        Return New Sales.CMemberGradeTbl(Me).GradeIDComboBoxFillItems(False, False)
    End Function

    ''' <summary>All user groups as GroupID/GroupName items.</summary>
    Public Function AllUserGroupFillItems() As TIntKeyValueList
        Return pUserGroupItems(True)
    End Function
    ''' <summary>
    ''' The groups the current user may give a user: the registrant's group (GroupID 1) only to a
    ''' member of that group.
    ''' </summary>
    Public Function CurUserGroupFillItems() As TIntKeyValueList
        Return pUserGroupItems(CurrentUser IsNot Nothing AndAlso CurrentUser.BelongToRegisterGroup())
    End Function
    Private Function pUserGroupItems(ByVal bWithRegisterGroup As Boolean) As TIntKeyValueList
        Dim oTbl As New CUGroupTbl(Me, False)
        Dim oDataTbl As DataTable = DB.GetDataTable(oTbl.GetSelectAllSql("GroupID,GroupName"))
        Dim oList As New TIntKeyValueList(TIntKeyValueList.SortByMode.ByKey, False)
        For i As Integer = 0 To oDataTbl.Rows.Count - 1
            With oDataTbl.Rows(i)
                If bWithRegisterGroup OrElse CInt(.Item("GroupID")) <> 1 Then oList.Add(.Item("GroupID"), NZZ(.Item("GroupName")), "")
            End With
        Next
        Return oList
    End Function

    ''' <summary>Writes a line to the system log (Sys_Log) for the current user and shop.</summary>
    Public Sub AddSysLog(ByVal e As Enums.lbeLogOpType, ByVal sMsg As String)
        Dim oLog As Sys.CSysLogTbl.CSysLogRecord = New Sys.CSysLogTbl(Me).NewRecord(lbeRecordState.NewAdd)
        oLog.LogOpType = e
        oLog.LogText = sMsg
        oLog.ShopID = OpShopID
        oLog.SubmitExtend(False)
    End Sub
End Class
