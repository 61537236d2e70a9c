Imports System
Imports System.Collections
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnDB
Imports lbDataAccessHelper.lbnUtilities
Imports lbDataAccessHelper.lbnDragTree
Imports System.Data.OleDb

Imports VIPCardLibrary.Sales
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.VIPServer
Imports VIPCardLibrary.VIPServer.Registry

Namespace HumanResources
    Public Class CUserTbl
        Inherits TVIPCardTable
        Public Const C_TopWorkerNo As String = "10000"

        Public Class CUserRecord
            Inherits TVIPCardRecord
            Implements ITreeViewMgrTreeNode

            Public UserID As Integer = 0
            Private m_WorkerNo As String = ""
            Public ParentUserID As Integer = 0
            Friend m_IsRegistryUser As lbeYesNo = lbeYesNo.否
            Public ShopOwnerFlag As Byte = 0
            Public Name As String = ""
            Public GroupID As Integer = 0
            Public OpShopID As Integer = 0
            Public Password As String = ""
            Public ConfirmPassword As String = ""
            Public UserType As lbeUserType = lbeUserType.普通用户
            Public State As lbeState = lbeState.Enabled
            Public PhoneNo As String = ""
            Public MobilePhoneNo As String = ""
            Public SetShopRange As Int16 = 0 '设置用户可输入的店铺范围,此功能目前仅在加盟版中有效
            Public StartSafeLogon As Int16 = 0 '是否启用安全登录,若启用,则登录访问时需要再次输入密码
            Public StartCountTimeProduct As Int16 = 0 '是否启用计时项目使用,若启用,则可在点菜时选用计时项目
            Private m_UsersDataTbl As CUsersDataTbl = Nothing
            Private m_UsersDataRecord As CUsersDataTbl.CUsersDataRecord = Nothing
            Private m_CurGroupRecord As CUGroupTbl.CUGroupRecord = Nothing
            Private m_FuncDict As Dictionary(Of Integer, Integer) = Nothing
            Private m_PrefessionRightsDict As Dictionary(Of Integer, Integer) = Nothing
            Public LoginTime As Date = Now
            Private m_WorkerID As Integer = -1
            Private m_OpShopRecord As CShopTbl.CShopRecord = Nothing

            Public Property WorkerNo() As String
                Get
                    Return m_WorkerNo
                End Get
                Set(ByVal Value As String)
                    If m_WorkerNo <> Value Then
                        m_WorkerNo = Value
                        Me.m_WorkerID = -1
                    End If
                End Set
            End Property
            Public ReadOnly Property OpShopRecord() As CShopTbl.CShopRecord
                Get
                    If m_OpShopRecord Is Nothing Then
                        Dim oTable As New CShopTbl(Me.App, Me)
                        m_OpShopRecord = oTable.NewRecord(lbeRecordState.Readonly)
                        m_OpShopRecord.ShopID = OpShopID
                        m_OpShopRecord.GetDetail()
                        m_OpShopRecord.ShopID = OpShopID
                    Else
                        If m_OpShopRecord.ShopID <> OpShopID Then
                            m_OpShopRecord.ShopID = OpShopID
                            m_OpShopRecord.GetDetail()
                        End If
                        m_OpShopRecord.ShopID = OpShopID
                    End If
                    Return m_OpShopRecord
                End Get
            End Property
            Public Function IsRegistryUser() As Boolean
                Return Me.m_IsRegistryUser = lbeYesNo.是
            End Function
            Public Function BelongToRegisterGroup() As Boolean
                If Me.GroupID = 1 Then Return True
                Return False
            End Function
            Public Function GetWorkerID() As Integer
                If Me.m_WorkerID < 0 Then '从未从数据库中检索过(GetDetailExtend)
                    Dim oTable As New CWorkerTbl(Me.App, False, Me, True)
                    Dim oRecord As CWorkerTbl.CWorkerRecord = oTable.NewRecord(lbeRecordState.Readonly)
                    oRecord.GetDetailExtend(Me.WorkerNo)
                    Me.m_WorkerID = oRecord.WorkerID
                End If
                Return Me.m_WorkerID
            End Function
            Public Overrides Sub Refresh()
                Me.UsersDataRecord.Reset()
                Me.UsersDataRecord.GetDetail()
                If Me.m_CurGroupRecord Is Nothing Then
                    Dim oRecord As TRecordBase = Me.CurrentGroup
                Else
                    Me.CurrentGroup.GetDetail()
                    Me.CurrentGroup.GroupID = Me.GroupID
                End If
                Me.m_FuncDict = Me.CurrentGroup.GetFuncDict()
            End Sub
            Public Function UserAccessRule() As lbeUserAccessRule
                If Me.IsRegistryUser Then Return lbeUserAccessRule.企业注册人
                If Me.ShopOwnerFlag > 0 Then Return lbeUserAccessRule.加盟商
                Return lbeUserAccessRule.用户创建组
            End Function
            Public Function GridAccessRuleID() As Integer
                If Me.IsRegistryUser Then Return lbeUserAccessRule.企业注册人
                If Me.ShopOwnerFlag > 0 Then Return lbeUserAccessRule.加盟商
                Return 100 + Me.CurrentGroup.GroupID
            End Function

            Public Function GetDetailExtend(ByVal sWorkerNo As String) As Boolean
                Dim sSql As String = Me.DB.SelectHead & " * from " & Me.Table.TableName & _
                                     " where RegisterID=" & Me.RegisterID & _
                                     " and WorkerNo=" & Me.SelectDB.AddC(sWorkerNo)
                Dim oTbl = Me.SelectDB.GetDataTable(sSql)
                If oTbl.Rows.Count > 0 Then
                    Me.GetValuesFromDataTbl(oTbl, 0)
                    Return True
                Else
                    Me.EmptyValues()
                    Return False
                End If
            End Function
            Public Function GetOperatingShop() As CShopTbl.CShopRecord
                Dim oTable As New CShopTbl(Me.App, Me)
                Dim oRecord As CShopTbl.CShopRecord = oTable.NewRecord(lbeRecordState.Readonly)
                oRecord.ShopID = Me.OpShopID
                oRecord.GetDetail()
                oRecord.ShopID = Me.OpShopID
                Return oRecord
            End Function
            Public Function IsShopOwner() As Boolean
                Return Me.IsRegistryUser OrElse _
                Me.UserType = lbeUserType.店铺拥有者
            End Function
            Public Overrides Function CanDelete() As Boolean
                If Me.IsRegistryUser Then
                    DB.Errors.Add(1001, "错误", "禁止删除注册用户:" & Me.WorkerNo & "!")
                    Return False
                End If
                Dim sSql As String = "select RegisterID from Sales_Shop " & _
                                     " where RegisterID =" & _
                                     Me.RegisterID & _
                                     " and ShopOwnerUserID =" & _
                                     Me.UserID
                If DB.CheckExist(sSql) Then
                    DB.Errors.Add(1001, "错误", "用户:" & Me.WorkerNo & "正在使用，禁止删除!")
                    Return False
                End If
                Return True
            End Function
            Public Overrides Function CanModify() As Boolean
                If Me.IsRegistryUser Then Return False
                Return MyBase.CanModify()
            End Function
            Public Function CanChangeState() As Boolean
                If Me.IsRegistryUser OrElse Me.UserID = Me.App.CurrentUser.UserID Then Return False
                Return True
            End Function

            Protected Overrides Function OnBeforeDelete() As Boolean
                If Not CanDelete() Then Return False
                Return True
            End Function
            Protected Overrides Sub OnAfterDelete()
                Me.UsersDataRecord.Delete()
            End Sub

            Public ReadOnly Property UsersDataRecord() As CUsersDataTbl.CUsersDataRecord
                Get
                    If Me.m_UsersDataRecord Is Nothing Then
                        m_UsersDataRecord = Me.UsersDataTbl.NewRecord(lbeRecordState.Readonly)
                    Else
                        Me.UsersDataTbl.UserID = Me.UserID
                    End If
                    Return Me.m_UsersDataRecord
                End Get
            End Property
            Protected ReadOnly Property UsersDataTbl() As CUsersDataTbl
                Get
                    If Me.m_UsersDataTbl Is Nothing Then
                        Me.m_UsersDataTbl = New CUsersDataTbl(Me.App, Me.UserID, False)
                    End If
                    Me.m_UsersDataTbl.UserID = Me.UserID
                    Return Me.m_UsersDataTbl
                End Get
            End Property
            Public Function LoginUserWhereSegment(ByVal sTableAlias As String) As String
                Dim sHead As String = IIf(Len(sTableAlias) > 0, sTableAlias & ".", "")
                Select Case Me.CurrentGroup.GroupType
                    Case lbeUserGroupType.注册人
                        Return "" '查看所有
                    Case lbeUserGroupType.自营拥有者
                        Return sHead & "ShopOwnerUserID=" & Me.OpShopRecord.ShopOwnerUserID
                    Case lbeUserGroupType.用户创建
                        Return sHead & "ShopID=" & Me.OpShopID
                    Case Else
                        Return sHead & "ShopID=" & Me.OpShopID
                End Select
            End Function
            Public Function CheckShopAccessRight(ByVal nShopID As Integer, _
                                                  ByVal nParentShopID As Integer) As Boolean
                Return True
            End Function
            Public Function GetManagedShopDict() As Dictionary(Of Integer, Integer)
                Me.UsersDataRecord.GetDetail()
                Return Me.UsersDataRecord.GetShopIDDict()
            End Function
            Friend Function GetManagedShopList() As TRecordList
                Dim oTbl As New CShopTbl(Me.App, Me)
                oTbl.LoadFromTable()
                Return oTbl.Rows
            End Function

            Public Function GetManagedShopWhereList() As String
                Dim sShopWhereList As String = ""
                Dim oShopRecord As CShopTbl.CShopRecord
                With Me.GetManagedShopList
                    For j As Integer = 0 To .UBound
                        oShopRecord = .Item(j)
                        If j = 0 Then
                            sShopWhereList = oShopRecord.ShopID
                        Else
                            sShopWhereList &= "," & oShopRecord.ShopID
                        End If
                    Next
                End With
                Return sShopWhereList
            End Function

            Friend Function F_GetManagedShopSortedList() As SortedList(Of Integer, Integer)
                Dim nShopSortedList As New SortedList(Of Integer, Integer)
                Dim nShopDict As Dictionary(Of Integer, Integer) = Me.GetManagedShopDict()
                For Each oKeyValue As KeyValuePair(Of Integer, Integer) In nShopDict
                    nShopSortedList.Add(oKeyValue.Key, oKeyValue.Value)
                Next
                Return nShopSortedList
            End Function
            Friend Function F_GetManagedShopWhereList() As String
                Dim nShopSortedList As SortedList(Of Integer, Integer) = Me.F_GetManagedShopSortedList()
                Dim MngShopWhereList As String = ""
                Dim nFstFlag As Boolean = True, nShopID As Integer = 0
                For j As Integer = 0 To nShopSortedList.Count - 1
                    nShopID = nShopSortedList.Values(j)
                    If nShopID > 0 Then
                        If nFstFlag Then
                            MngShopWhereList = nShopSortedList.Values(j)
                            nFstFlag = False
                        Else
                            MngShopWhereList &= "," & nShopSortedList.Values(j)
                        End If
                    End If
                Next
                Return MngShopWhereList
            End Function

            Public Function GetShopWhereSegment(ByVal sTableAlias As String) As String
                Dim nShopSortedList As SortedList(Of Integer, Integer) = Me.F_GetManagedShopSortedList()
                Dim sHead As String = IIf(Len(sTableAlias) > 0, sTableAlias & ".", "")
                Select Case nShopSortedList.Count
                    Case 1
                        Return sHead & "ShopID=" & nShopSortedList.Values(0)
                    Case 2
                        Return "(" & sHead & "ShopID=" & nShopSortedList.Values(0) & " or " & _
                        sHead & "ShopID=" & nShopSortedList.Values(1) & ")"
                    Case Else
                        Dim MngShopWhereList As String = ""
                        For j As Integer = 0 To nShopSortedList.Count - 1
                            If j = 0 Then
                                MngShopWhereList = nShopSortedList.Values(j)
                            Else
                                MngShopWhereList &= "," & nShopSortedList.Values(j)
                            End If
                        Next
                        Return sHead & "ShopID in (" & MngShopWhereList & ")"
                End Select
            End Function
            Public ReadOnly Property CurrentGroup() As CUGroupTbl.CUGroupRecord
                Get
                    If Me.m_CurGroupRecord Is Nothing Then
                        If TypeOf (Me.App) Is TVIPCardApplicationLib Then
                            Dim oTable As New CUGroupTbl(Me.App, False)
                            Me.m_CurGroupRecord = oTable.NewRecord(lbeRecordState.Readonly)
                            Me.m_CurGroupRecord.GroupID = Me.GroupID
                            Me.m_CurGroupRecord.GetDetail()
                            Me.m_CurGroupRecord.GroupID = Me.GroupID
                        Else
                            Dim oTable As New CUGroupTbl(Me.App, False)
                            Me.m_CurGroupRecord = oTable.NewRecord(lbeRecordState.Readonly)
                            Me.m_CurGroupRecord.GroupID = Me.GroupID
                            Me.m_CurGroupRecord.GetDetail()
                            Me.m_CurGroupRecord.GroupID = Me.GroupID
                        End If
                    Else
                        Me.m_CurGroupRecord.GroupID = Me.GroupID
                    End If
                    Return Me.m_CurGroupRecord
                End Get
            End Property
            Public Function GetFuncDict() As Dictionary(Of Integer, Integer)
                If Me.m_FuncDict Is Nothing Then
                    Me.m_FuncDict = Me.CurrentGroup.GetFuncDict()
                End If
                Return Me.m_FuncDict
            End Function
            Public Function GetPrefessionRightsDict( _
                                                   Optional ByVal bReLoadAgain As Boolean = False) As Dictionary(Of Integer, Integer)
                If Me.m_PrefessionRightsDict Is Nothing OrElse bReLoadAgain Then
                    Dim oApp As TVIPCardApplicationLib = Me.App
                    If bReLoadAgain Then
                        oApp.ClientProfessionRecord.GetDetail()
                    End If
                    Me.m_PrefessionRightsDict = oApp.ClientProfessionRecord.GetFuncDict()
                End If
                Return Me.m_PrefessionRightsDict
            End Function


            Public Function IsBrataviaDeveloping() As Boolean
                Return True
            End Function


            Public Function CheckRight(ByVal nFuncID As Integer) As Boolean
                If Me.BelongToRegisterGroup Then
                    If TVersionInfo.gShowAllFuncsForTest Then Return True
                    Return Me.GetPrefessionRightsDict.ContainsKey(nFuncID)
                Else
                    Return Me.GetFuncDict.ContainsKey(nFuncID) AndAlso Me.GetPrefessionRightsDict.ContainsKey(nFuncID)
                End If
            End Function


            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(CType(oTable, TVIPCardTable))
            End Sub
            Public Sub New(ByVal oTable As TTableBase, ByVal sWorkerNo As String)
                MyBase.New(CType(oTable, TVIPCardTable))
                Me.WorkerNo = sWorkerNo
                Me.GetDetail()
                Me.WorkerNo = sWorkerNo
            End Sub
            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)
                Dim oFields As TFieldList = Me.Table.Fields
                If bRecordToField Then
                    oFields("UserID").Value = Me.UserID
                    oFields("WorkerNo").Value = Me.WorkerNo
                    oFields("ParentUserID").Value = Me.ParentUserID
                    oFields("IsRegistryUser").Value = Me.m_IsRegistryUser
                    oFields("ShopOwnerFlag").Value = Me.ShopOwnerFlag
                    oFields("Name").Value = Me.Name
                    oFields("GroupID").Value = Me.GroupID
                    oFields("OpShopID").Value = Me.OpShopID
                    oFields("Password").Value = Me.Password
                    oFields("UserType").Value = Me.UserType
                    oFields("State").Value = Me.State
                    oFields("PhoneNo").Value = Me.PhoneNo
                    oFields("MobilePhoneNo").Value = Me.MobilePhoneNo
                    oFields("SetShopRange").Value = Me.SetShopRange
                    oFields("StartSafeLogon").Value = Me.StartSafeLogon
                    oFields("StartCountTimeProduct").Value = Me.StartCountTimeProduct
                Else
                    Me.UserID = oFields("UserID").Value
                    Me.WorkerNo = oFields("WorkerNo").Value
                    Me.ParentUserID = oFields("ParentUserID").Value
                    Me.m_IsRegistryUser = oFields("IsRegistryUser").Value
                    Me.ShopOwnerFlag = oFields("ShopOwnerFlag").Value
                    Me.Name = oFields("Name").Value
                    Me.GroupID = oFields("GroupID").Value
                    Me.OpShopID = oFields("OpShopID").Value
                    Me.Password = oFields("Password").Value
                    Me.UserType = oFields("UserType").Value
                    Me.State = oFields("State").Value
                    Me.PhoneNo = oFields("PhoneNo").Value
                    Me.MobilePhoneNo = oFields("MobilePhoneNo").Value
                    Me.SetShopRange = oFields("SetShopRange").Value
                    Me.StartSafeLogon = oFields("StartSafeLogon").Value
                    Me.StartCountTimeProduct = oFields("StartCountTimeProduct").Value
                End If
            End Sub
            Public Overrides Sub GenerateValuesForNewRecord()
                MyBase.GenerateValuesForNewRecord()
                If Me.UserID < 1 Then
                    Me.UserID = Me.Table.GetMaxID("UserID") + 1
                End If
                If Me.IsRegistryUser Then
                    Me.ParentUserID = 0
                Else
                    If Me.App IsNot Nothing AndAlso Me.App.CurrentUser IsNot Nothing Then
                        Me.ParentUserID = Me.App.ShopOwnerUserID
                    End If
                End If
            End Sub
            Public Overrides Sub GenerateValuesForModify()
                MyBase.GenerateValuesForModify()
            End Sub
            Public Function GetAllLevelUsers() As CUserTbl
                Dim oTbl As New CUserTbl(Me.App, False)
                If Me.DB.ProviderType = lbeProviderType.MSSql Then
                    Dim oDataTable = Me.DB.ExecProcReturnDT( _
                    "lbsGetParentUsers", 0, Me.App.RegisterID, Me.UserID)
                    oTbl.Rows.LoadFromTable(oDataTable)
                Else
                    oTbl.LoadFromTable()
                End If
                Return oTbl
            End Function
            Public Function GetAllLevelShops() As CShopTbl
                Dim oTbl As New CShopTbl(Me.App, Me)
                If Me.DB.ProviderType = lbeProviderType.MSSql Then '自己的 + 上级的
                    Dim sSql As String = "select * from " & _
                                         oTbl.TableName & _
                                         " where DeleteFlag=0 and RegisterID=" & _
                                         Me.App.RegisterID & _
                                         " and ShopOwnerUserID=" & _
                                         Me.UserID
                    Dim oDataTable = Me.DB.GetDataTable(sSql)
                    oTbl.Rows.LoadFromTable(oDataTable)
                    Dim oDataTable2 = Me.DB.ExecProcReturnDT("lbsGetParentShops", 0, Me.App.RegisterID, Me.UserID)
                    oTbl.Rows.AppendTable(oDataTable2)
                Else
                    oTbl.LoadFromTable()
                End If
                Return oTbl
            End Function
            Public Function IsLogon() As Boolean
                Return Me.UserID > 0
            End Function
            Public Sub DropUserTables()
                If Me.UserType <> lbeUserType.店铺拥有者 Then Exit Sub
                Dim nUserID As Integer = Me.UserID
                Dim sSql = "select * from Sys_Table where RegisterID=" & _
                                 Me.RegisterID & " and ShopOwnerUserID=" & nUserID
                Dim oDbTbl = Me.DB.GetDataTable(sSql)
                Dim oCreateSql As Sys.CCreateTableSql = Nothing
                For j As Integer = 0 To oDbTbl.Rows.Count - 1
                    With oDbTbl.Rows(j)
                        oCreateSql = New Sys.CCreateTableSql(Me.App, .Item("TableType"), .Item("TableID"))
                        Me.DB.ExecSql("drop table " & oCreateSql.TableName)
                        Me.DB.DisplayErrorMsgIfExist()
                    End With
                Next
            End Sub
            Public Overrides Function GetSysLogText() As String
                Return "工号：" & Me.WorkerNo & "，姓名：" & Me.Name
            End Function

            Public ReadOnly Property NodeForeColor() As System.Drawing.Color Implements ITreeViewMgrTreeNode.NodeForeColor
                Get
                    Return Drawing.Color.Black
                End Get
            End Property

            Public ReadOnly Property NodeHidden() As Boolean Implements ITreeViewMgrTreeNode.NodeHidden
                Get
                    Return False
                End Get
            End Property

            Public ReadOnly Property NodeImgIndex() As Integer Implements ITreeViewMgrTreeNode.NodeImgIndex
                Get
                    Return 1
                End Get
            End Property

            Public ReadOnly Property NodeKey() As String Implements ITreeViewMgrTreeNode.NodeKey
                Get
                    Return Me.WorkerNo
                End Get
            End Property

            Public ReadOnly Property NodeParentKey() As String Implements ITreeViewMgrTreeNode.NodeParentKey
                Get
                    Return Me.ParentUserID & ""
                End Get
            End Property

            Public ReadOnly Property NodeSelectedImgIndex() As Integer Implements ITreeViewMgrTreeNode.NodeSelectedImgIndex
                Get
                    Return 1
                End Get
            End Property

            Public ReadOnly Property NodeText() As String Implements ITreeViewMgrTreeNode.NodeText
                Get
                    Return Me.Name
                End Get
            End Property

            Public ReadOnly Property AutoExpanded() As Boolean Implements ITreeViewMgrTreeNode.AutoExpanded
                Get
                    Return True
                End Get
            End Property
        End Class

        Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal bComboBoxFillItems As Boolean)
            MyBase.New(oApp, "VIP_Users")
            With Me.Fields
                With .AddNumericField("UserID", "用户编号", MyNumericDataType.Long, 0, 0)
                    .IsPrimaryKey = True
                    .ShowInGrid = False
                End With

                With .AddTextField("WorkerNo", "工号", 35)
                    .IsPrimaryKey = False
                    .IsAllowNull = False
                End With

                With .AddNumericField("State", "状态", MyNumericDataType.Integer, 0, 0)
                    .ComboBoxFillItems.Add(0, "正常", "")
                    .ComboBoxFillItems.Add(2, "禁用", "")
                    .IsAllowNull = False
                End With

                With .AddNumericField("ParentUserID", "上级用户", MyNumericDataType.Long, 0, 0)
                    .ShowInGrid = False
                End With
                With .AddNumericField("IsRegistryUser", "是否注册用户", MyNumericDataType.Byte, 0, 0)
                    .ShowInGrid = False
                End With
                With .AddNumericField("ShopOwnerFlag", "是否加盟商", MyNumericDataType.Byte, 0, 0)
                    .ShowInGrid = False
                End With

                With .AddTextField("Name", "姓名", 25)
                    .IsAllowNull = False
                End With
                With .AddNumericField("GroupID", "用户组", MyNumericDataType.Long, 0, 0)
                    .ShowInGrid = True
                    .IsAllowNull = False
                    If bComboBoxFillItems AndAlso oApp.IsLogon Then
                        Dim oVipApp As TVIPCardApplicationLib = oApp
                        .ComboBoxFillItems.AddFrom(oVipApp.AllUserGroupFillItems, True)
                        .EditingFillItems.CopyFrom(oVipApp.CurUserGroupFillItems)
                    End If
                End With

                With .AddNumericField("OpShopID", "操作店面", MyNumericDataType.Long, 0, 0)
                    .IsAllowNull = False
                    If bComboBoxFillItems AndAlso oApp.DB IsNot Nothing Then
                        If TypeOf oApp Is TVIPCardApplicationLib Then
                            Dim oVipApp As TVIPCardApplicationLib = oApp
                            .ComboBoxFillItems.AddFrom(oVipApp.AllShopComboBoxFillItems, True)
                            .EditingFillItems.CopyFrom(oVipApp.UserShopComboBoxFillItems(False))
                        End If
                    End If
                End With
                With .AddNumericField("ParentShopID", "ParentShopID", MyNumericDataType.Long, 0, 0)
                    .FieldCategory = lbeFieldCategory.FldBeParam
                    .ShowInGrid = False
                End With

                With .AddTextField("Password", "密码", 25)
                    .ShowInGrid = False
                End With
                .AddUnUsableField("ConfirmPassword", "密码确认", MyDataCategory.Text)

                With .AddNumericField("UserType", "用户类型", MyNumericDataType.Byte, 0, 0)
                    .IsAllowNull = False
                    .ComboBoxFillItems.Add(0, "普通用户", "")
                    .ComboBoxFillItems.Add(2, "店铺拥有者", "")
                End With
                .AddTextField("MobilePhoneNo", "手机号码", 15)
                .AddTextField("PhoneNo", "固定电话", 15)
                With .AddNumericField("SetShopRange", "限定店面范围(不勾选表示所有店面)", MyNumericDataType.Integer, 0, 0)
                    .ShowInGrid = False
                End With
                With .AddNumericField("StartSafeLogon", "安全登录", MyNumericDataType.Integer, 0, 0)
                    .ComboBoxFillItems.Add(0, "停用", "")
                    .ComboBoxFillItems.Add(1, "启用", "")
                End With
                With .AddNumericField("StartCountTimeProduct", "计时项目", MyNumericDataType.Integer, 0, 0)
                    .ComboBoxFillItems.Add(0, "停用", "")
                    .ComboBoxFillItems.Add(1, "启用", "")
                End With
            End With

            Dim oUniqueConstraint As New TVIPCardUniqueConstraint(Me, "WorkerNo")
            Me.UniqueConstraints.AddObject(oUniqueConstraint, -1)

            With Me.GridOpArgs
                .InsertCheckedColumnAtFirst = True
                .EditableCheckedColumn = True
            End With

            Me.TableAlias = "a"
        End Sub

        Public Overrides Function OnGetConnectSegment() As String
            Return Me.TableName & " a inner join Sales_Shop b on a.RegisterID=b.RegisterID and a.OpShopID=b.ShopID"
        End Function
        Public Sub ReFillUserTypeComboItems(ByVal bIsShopOwner As Boolean)
            With Me.Fields("UserType")
                .ComboBoxFillItems.Clear()
                .ComboBoxFillItems.Add(0, "普通用户", "")
                .ComboBoxFillItems.Add(2, "店铺拥有者", "")
            End With
        End Sub

        Public Sub New(ByVal oApp As TCommonApplicationLib)
            Me.New(oApp, False)
        End Sub
        Protected Overrides Function OnNewRecord() As TRecordBase
            Return New CUserRecord(Me)
        End Function

        Public Overrides Function NewTable() As TTableBase
            Return New CUserTbl(Me.App, False)
        End Function

        '为当前企业创建注册人
        Friend Shared Function gCreateTopUser(ByVal oApp As TCommonApplicationLib) _
                                            As CUserTbl.CUserRecord
            Dim oTable As New CUserTbl(oApp, False)
            Dim oNewUser As CUserTbl.CUserRecord = oTable.NewRecord(lbeRecordState.NewAdd)
            oNewUser.UserID = 1 '不让 CUserRecord.GenerateValuesForNewRecord 产生
            oNewUser.WorkerNo = C_TopWorkerNo
            oNewUser.m_IsRegistryUser = lbeYesNo.是
            oNewUser.Password = "<default-password>"
            oNewUser.Name = oNewUser.WorkerNo
            oNewUser.UserType = lbeUserType.店铺拥有者

            oNewUser.State = lbeState.Enabled
            oNewUser.OpShopID = 1
            oNewUser.GroupID = 1
            If Not oNewUser.GetDetail Then
                oNewUser.SubmitExtend(True)
            End If
            Return oNewUser
        End Function

        '为当前企业创建注册人
        Public Shared Function gCreateTopUser(ByVal oApp As TCommonApplicationLib, _
                                    ByVal oRegistryRecord As CRegistryTbl.CRegistryRecord) _
                                    As CUserTbl.CUserRecord
            Dim oTable As New CUserTbl(oApp, False)
            Dim oNewUser As CUserTbl.CUserRecord = oTable.NewRecord(lbeRecordState.Normal)
            oNewUser.UserID = 0
            If oNewUser.GetDetail() Then
                oNewUser.Delete()
            End If

            oNewUser.UserID = 1 '不让 CUserRecord.GenerateValuesForNewRecord 产生
            If Not oNewUser.GetDetail() Then
                oNewUser.Password = oRegistryRecord.RegPassword
                oNewUser.PhoneNo = oRegistryRecord.ContactPhoneNo
                oNewUser.Name = oRegistryRecord.ContactPerson
            End If
            oNewUser.UserID = 1 '不让 CUserRecord.GenerateValuesForNewRecord 产生
            oNewUser.WorkerNo = oRegistryRecord.RegWorkNo
            oNewUser.m_IsRegistryUser = lbeYesNo.是
            oNewUser.OpShopID = 1
            oNewUser.State = lbeState.Enabled
            oNewUser.UserType = lbeUserType.店铺拥有者

            oNewUser.GroupID = 1

            If Len(oNewUser.Name) < 1 Then
                oNewUser.Name = oNewUser.WorkerNo
            End If
            oNewUser.SubmitExtend(True)
            CUGroupTbl.gCreateRegisterGroup(oApp)
            CShopTbl.gCreateTopShop(oApp, oRegistryRecord, oNewUser.UserID)
            Return oNewUser
        End Function

        Public Overrides Function OnGetWhereSegment_SelectAll() As String
            Dim sHead As String = ""
            If Me.App.RegistryInfo.AllowOtherJoinMe > 0 AndAlso _
               Me.App.CurrentUser IsNot Nothing Then
                sHead = Me.App.CurrentUser.LoginUserWhereSegment("b")
            End If
            If Len(Me.UserFilterWhere) > 0 Then sHead = MyBase.MergeWhere_And(sHead, Me.UserFilterWhere)
            Return MyBase.MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), sHead)
        End Function

        Public Function GetJoinedShopOwnerCount() As Integer
            Me.UserFilterWhere = "UserType=" & lbeUserType.店铺拥有者
            Dim nCount As Integer = Me.GetEnquiryRecordCount()
            Me.UserFilterWhere = ""
            Return nCount
        End Function
        Public Function UserIDComboBoxFillItems() As TIntKeyValueList
            Dim sFields As String = FdPrefix & "UserID," & _
                                    FdPrefix & "Name," & _
                                    FdPrefix & "WorkerNo"
            Dim sSql As String = Me.GetSelectAllSql(sFields)
            Dim oTbl As DataTable = DB.GetDataTable(sSql)
            DB.DisplayErrorMsgIfExist()
            Dim onChoices As New TIntKeyValueList(TIntKeyValueList.SortByMode.None, False)
            Dim sName As String = ""
            For j As Integer = 0 To oTbl.Rows.Count - 1
                With oTbl.Rows(j)
                    sName = NZZ(.Item("Name"))
                    If Len(sName) > 0 Then
                        onChoices.Add(.Item("UserID"), sName, NZZ(.Item("WorkerNo")))
                    End If
                End With
            Next
            Return onChoices
        End Function

        Public Function AllUserIDComboBoxFillItems() As TIntKeyValueList
            Dim sSql As String = Me.GetSelectAllSql("UserID,Name,WorkerNo")
            Dim oTbl As DataTable = DB.GetDataTable(sSql)
            DB.DisplayErrorMsgIfExist()
            Dim onChoices As New TIntKeyValueList(TIntKeyValueList.SortByMode.None, False)
            Dim sName As String = ""
            For j As Integer = 0 To oTbl.Rows.Count - 1
                With oTbl.Rows(j)
                    sName = NZZ(.Item("Name"))
                    If Len(sName) > 0 Then
                        onChoices.Add(.Item("UserID"), sName, NZZ(.Item("WorkerNo")))
                    End If
                End With
            Next
            Return onChoices
        End Function

        Public Function GridAccessRuleFillItems() As TIntKeyValueList
            Dim onChoices As New TIntKeyValueList(TIntKeyValueList.SortByMode.None, False)
            onChoices.Add(lbeUserAccessRule.企业注册人, "企业注册人", "")
            onChoices.Add(lbeUserAccessRule.加盟商, "加盟商", "")

            Dim oGroupRecord As CUGroupTbl.CUGroupRecord
            Dim oGroupTable As New CUGroupTbl(Me.App, False)
            oGroupTable.LoadFromTable()
            For j As Integer = 0 To oGroupTable.Rows.UBound
                oGroupRecord = oGroupTable.Rows(j)
                onChoices.Add(100 + oGroupRecord.GroupID, oGroupRecord.GroupName, "")
            Next
            Return onChoices
        End Function

        Public Shared Function gCheckExistOfShopID(ByVal oApp As TCommonApplicationLib, _
                                                   ByVal nShopID As Integer) As Boolean
            Dim sSql As String = ""
            Select Case oApp.DB.ProviderType
                Case lbeProviderType.Firebird
                    sSql = "select * from VIP_Users" & vbNewLine & _
                            " where RegisterID=" & oApp.RegisterID & _
                            " and DeleteFlag=0 and OpShopID=" & nShopID & vbNewLine & _
                            " rows 1 to 1"
                Case Else
                    sSql = "select top 1 * from VIP_Users where RegisterID=" & oApp.RegisterID & " and DeleteFlag=0 and OpShopID=" & nShopID
            End Select
            Return oApp.DB.CheckExist(sSql)
        End Function
    End Class
End Namespace
