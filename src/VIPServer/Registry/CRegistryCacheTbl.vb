' Defines the VIP_Registry table schema and the record type that carries one registration row in
' memory. The table constructor declares every column with a display caption, size or numeric
' type, combo-box value lists and grid visibility, then adds a uniqueness rule on RegAccountID.
' The nested record keeps one public member per column and copies values between those members and
' the table's field list through SyncWithFields, in either direction. Listings are ordered by
' RegAccountID. A record can be deleted only while its registration state is new.
Imports VIPCardLibrary.Enums
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.VIPServer.Database.Commands
Imports VIPCardLibrary.VIPServer.Database

Namespace VIPServer.Registry
Public Class CRegistryCacheTbl : Inherits TVIPCardTable
    Public Const C_AdminWorkerNo As Integer = 10000, C_TryUseDays As Integer = 10
    ''' <summary>
    ''' Builds the column list in the order shown, which is also the order the fields are added to
    ''' the field collection. Every column added here needs a matching member in
    ''' CRegistryCacheRecord and a line in both branches of its SyncWithFields, or that value will
    ''' not travel between record and fields.
    ''' </summary>
    Public Sub New(ByVal oApp As lbDataAccessHelper.TApplicationBase)
        MyBase.New(oApp, "VIP_Registry")
        With MyBase.Fields
            Dim fd As TField
            fd = .AddNumericField("RegisterID", "注册编号", MyNumericDataType.Int32, 0, 0)
            fd.IsPrimaryKey = True
            fd = .AddTextField("RegAccountID", "登录帐号", 70)
            fd = .AddTextField("CompanyName", "企业名称", 70)

            fd = .AddNumericField("ProfessionID", "所属行业", MyNumericDataType.Int32, 0, 0)
            ' The profession value list is filled only when the application object is the server
            ' application library. Under any other application type, ProfessionID stays a plain
            ' number with no combo items.
            If TypeOf oApp Is TVIPCardSvrApplicationLib Then
                ' A temporary profession table is created only to supply the id/name pairs and is
                ' released right after its items are copied.
                Dim obj As New CProfessionTbl(CType(oApp, TVIPCardSvrApplicationLib))
                fd.ComboBoxFillItems.AddFrom(obj.ProfessionIDComboBoxFillItems(), True)
                obj = Nothing
            End If

            fd = .AddTextField("AddressLine1", "所在区域1", 35)
            fd = .AddTextField("AddressLine2", "所在区域2", 35)
            fd = .AddTextField("AddressLine3", "所在区域3", 35)
            fd = .AddTextField("AddressLine4", "具体地址", 35)
            fd = .AddTextField("ContactPerson", "联系人", 35)
            ' Stored values 0 and 1 map to the two salutation captions. The record member is Int16
            ' to match this column's numeric type.
            fd = .AddNumericField("ContactSexID", "联系人性别", MyNumericDataType.Int16, 0, 0)
            fd.ComboBoxFillItems.Add(0, "先生", "")
            fd.ComboBoxFillItems.Add(1, "女士", "")
            fd = .AddTextField("ContactPhoneNo", "联系电话", 25)
            fd = .AddTextField("ContactQQ", "QQ", 25)
            fd = .AddTextField("RegWorkNo", "管理工号", 25)
            fd = .AddTextField("RegPassword", "管理密码", 25)
            ' The confirmation column is kept in the schema but marked not visible and left out of
            ' the grid.
            fd = .AddTextField("PasswordConfirm", "密码确认", 25)
            fd.FieldCategory = lbeFieldCategory.NotVisible
            fd.ShowInGrid = False
            fd = .AddDateTimeField("RegDate", "注册日期", False)
            fd = .AddDateTimeField("Cut_Off_Date", "终止日期", False)
            fd = .AddTextField("RegDatabase", "用户数据库", 100)
            ' Values 0, 1 and 2 select the database-engine caption shown. The record holds this
            ' column as lbeDBEngine.
            fd = .AddNumericField("DatabaseType", "数据库类型", MyNumericDataType.UInt8, 0, 0)
            fd.ComboBoxFillItems.Add(0, "MSSql(2005)", "")
            fd.ComboBoxFillItems.Add(1, "Firebird 2.1", "")
            fd.ComboBoxFillItems.Add(2, "Oracle(10g)", "")
            fd = .AddNumericField("IsAuthorized", "是否授权", MyNumericDataType.Int16, 0, 0)
            fd = .AddNumericField("AllowServicePlan", "开通服务计划功能", MyNumericDataType.UInt8, 0, 0)
            fd = .AddNumericField("MemberPwdMode", "会员密码模式", MyNumericDataType.UInt8, 0, 0)
            fd = .AddNumericField("AllowIntroducerFunc", "开通会员推荐功能", MyNumericDataType.UInt8, 0, 0)
            fd = .AddNumericField("AllowOtherJoinMe", "是否允许别人加盟", MyNumericDataType.UInt8, 0, 0)
            fd = .AddNumericField("AllowEmployeeMention", "是否允许员工提成", MyNumericDataType.UInt8, 0, 0)
            fd = .AddNumericField("MaxJoinedMeCount", "最大加盟店数量", MyNumericDataType.Int32, 0, 0)
            fd = .AddNumericField("TotalMaxJoinedCount", "系统总共充许加盟店数量", MyNumericDataType.Int32, 0, 0)
            fd = .AddNumericField("MaxConnectionCount", "最大连接数量", MyNumericDataType.Int32, 0, 0)
            fd = .AddNumericField("MaxLivingUserCount", "最大活跃用户数量", MyNumericDataType.Int32, 0, 0)
            fd = .AddNumericField("MaxShopCount", "最大店铺数量", MyNumericDataType.Int32, 0, 0)
            fd = .AddNumericField("IsTesting", "是否测试用户", MyNumericDataType.UInt8, 0, 0)
            fd = .AddNumericField("StopProductInventory", "禁用产品库存功能", MyNumericDataType.UInt8, 0, 0)
            fd = .AddTextField("ServerIP", "服务器地址", 35)
            fd = .AddNumericField("ListenPort", "数据库端口", MyNumericDataType.Int32, 0, 0)
            ' RegState runs from 0 to 4, with captions new, normal, expired, expired-and-stopped
            ' and disabled. OnBeforeDelete in the record checks this column.
            fd = .AddNumericField("RegState", "注册状态", MyNumericDataType.UInt8, 0, 0)
            fd.ComboBoxFillItems.Add(0, "新建", "")
            fd.ComboBoxFillItems.Add(1, "正常", "")
            fd.ComboBoxFillItems.Add(2, "到期", "")
            fd.ComboBoxFillItems.Add(3, "到期停用", "")
            fd.ComboBoxFillItems.Add(4, "禁用", "")


            fd = .AddTextField("GuidKey", "GuidKey", 36)
            fd = .AddTextField("StateNote", "状态备注", 50)

            ' The base helper adds its insert/modify time columns at this point, so they sit
            ' between the state columns and the bit-array columns.
            MyBase.AddInsertModifyTimeFds()

            ' Each BitArrayN column stores one byte that the record reads and writes through the
            ' ByteValue of its matching MyBitArray member. All five are hidden from the grid.
            fd = .AddNumericField("BitArray1", "BitArray1", MyNumericDataType.UInt8, 0, 0)
            fd.ShowInGrid = False
            fd = .AddNumericField("BitArray2", "BitArray2", MyNumericDataType.UInt8, 0, 0)
            fd.ShowInGrid = False
            fd = .AddNumericField("BitArray3", "BitArray3", MyNumericDataType.UInt8, 0, 0)
            fd.ShowInGrid = False
            fd = .AddNumericField("BitArray4", "BitArray4", MyNumericDataType.UInt8, 0, 0)
            fd.ShowInGrid = False
            fd = .AddNumericField("BitArray5", "BitArray5", MyNumericDataType.UInt8, 0, 0)
            fd.ShowInGrid = False

            fd = .AddNumericField("NoScoreOption", "加盟店无积分时选项", MyNumericDataType.UInt8, 0, 0)
            fd.ShowInGrid = False
        End With
        ' Registers RegAccountID as unique across the table, so no two registrations can share an
        ' account id.
        Dim uni As CUniqueConstraint
        uni = New CUniqueConstraint(Me, "RegAccountID")
        Me.UniqueConstraints.AddObject(uni, -1)
    End Sub


    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
    End Function

    ''' <summary>
    ''' Creates records bound to this table instance, so their SyncWithFields works on this table's
    ''' field list.
    ''' </summary>
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CRegistryCacheRecord(Me)
    End Function

    ''' <summary>
    ''' Returns a new, separate table with the same application object. It goes through the
    ''' constructor again, so the profession list is rebuilt as well.
    ''' </summary>
    Public Overrides Function NewTable() As TTableBase
        Return New CRegistryCacheTbl(App)
    End Function

    ''' <summary>
    ''' Ignores the field list passed in and always sorts by account id. With alias "r" the result
    ''' is "r.RegAccountID"; with an empty or Nothing alias, Len gives 0 and the bare column name is
    ''' returned.
    ''' </summary>
    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        If Len(sTableAlias) > 0 Then
            Return sTableAlias & "." & "RegAccountID"
        End If
        Return "RegAccountID"
    End Function

    ''' <summary>
    ''' Reports success without doing anything to the table's data.
    ''' </summary>
    Public Overrides Function EmptyTable() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Supplies an empty WHERE segment for the delete-all operation.
    ''' </summary>
    Public Overrides Function OnGetWhereSegment_DeleteAll() As String
        Return ""
    End Function


    ''' <summary>
    ''' One in-memory registration row. Its public members mirror the table columns of the same
    ''' names, and SyncWithFields is the only shown place where they meet the table's fields.
    ''' </summary>
    Public Class CRegistryCacheRecord : Inherits TVIPCardRecord


#Region "Fields"
        ''' <summary>
        ''' Member types follow the column types: Int16 columns map to Int16 or Short, UInt8 columns
        ''' to Byte or an enum, and Int32 columns to Integer.
        ''' </summary>
        Public CompanyName As String
        Public ProfessionID As Integer
        Public AddressLine1 As String
        Public AddressLine2 As String
        Public AddressLine3 As String
        Public AddressLine4 As String
        Public ContactPerson As String
        Public ContactSexID As Int16
        Public ContactPhoneNo As String
        Public ContactQQ As String
        Public RegAccountID As String
        Public RegWorkNo As String
        Public RegPassword As String
        Public RegDate As Date
        Public Cut_Off_Date As Date
        Public IsAuthorized As Short
        Public PasswordConfirm As String
        Public RegDatabase As String

        Public DatabaseType As lbeDBEngine
        Public AllowServicePlan As Byte
        Public MemberPwdMode As Byte
        Public AllowIntroducerFunc As Byte
        Public AllowOtherJoinMe As Byte
        Public MaxJoinedMeCount As Integer
        Public TotalMaxJoinedCount As Integer
        Public AllowEmployeeMention As Byte
        Public MaxConnectionCount As Integer
        Public MaxLivingUserCount As Integer
        Public MaxShopCount As Integer
        Public IsTesting As Byte
        Public StopProductInventory As Byte
        Public ServerIP As String
        Public ListenPort As Integer
        Public RegState As lbeRegState


        Public GuidKey As String
        Public StateNote As String


        ''' <summary>
        ''' Hold the flag bytes for columns BitArray1 to BitArray5. SyncWithFields reads and writes
        ''' their ByteValue, so they must be assigned before that call in either direction.
        ''' </summary>
        Protected m_BitArray1 As MyBitArray
        Protected m_BitArray2 As MyBitArray
        Protected m_BitArray3 As MyBitArray
        Protected m_BitArray4 As MyBitArray
        Protected m_BitArray5 As MyBitArray

        Public NoScoreOption As lbeNoScoreOption

        Private m_JoinedUnion As CJoinedUnion

#End Region

        Public Function GetServerIP(ByVal sAppSvr_ServerIP As String) As String
            If Len(ServerIP) > 0 Then
                Return ServerIP
            End If
            Return sAppSvr_ServerIP
        End Function

        ''' <summary>
        ''' Allows deletion only while the registration is still in the new state. Any other state
        ''' adds error 1001 to DB.Errors with a message that the account is already enabled and
        ''' deletion is forbidden, then returns False to refuse the delete.
        ''' </summary>
        Protected Overrides Function OnBeforeDelete() As Boolean
            If RegState = lbeRegState.新建 Then Return True
            DB.Errors.Add(1001, "OnBeforeDelete", "此帐号已经启用，禁止删除！")
            Return False
        End Function


        ''' <summary>
        ''' The base sync runs first, then this record's own columns are copied. The Boolean
        ''' argument picks the direction: True copies record members into the table fields, and
        ''' False copies field values back into the members.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Me.Table.Fields
                If bRecordToField Then
                    'Record->fields
                    .Item("RegisterID").Value = RegisterID
                    .Item("CompanyName").Value = CompanyName
                    .Item("ProfessionID").Value = ProfessionID
                    .Item("AddressLine1").Value = AddressLine1
                    .Item("AddressLine2").Value = AddressLine2
                    .Item("AddressLine3").Value = AddressLine3
                    .Item("AddressLine4").Value = AddressLine4
                    .Item("ContactPerson").Value = ContactPerson
                    .Item("ContactSexID").Value = ContactSexID
                    .Item("ContactPhoneNo").Value = ContactPhoneNo
                    .Item("ContactQQ").Value = ContactQQ
                    .Item("RegAccountID").Value = RegAccountID
                    .Item("RegWorkNo").Value = RegWorkNo
                    .Item("RegPassword").Value = RegPassword
                    .Item("PasswordConfirm").Value = PasswordConfirm
                    .Item("RegDate").Value = RegDate
                    .Item("RegDatabase").Value = RegDatabase
                    .Item("DatabaseType").Value = DatabaseType
                    .Item("Cut_Off_Date").Value = Cut_Off_Date
                    .Item("IsAuthorized").Value = IsAuthorized
                    .Item("AllowServicePlan").Value = AllowServicePlan
                    .Item("MemberPwdMode").Value = MemberPwdMode
                    .Item("AllowIntroducerFunc").Value = AllowIntroducerFunc
                    .Item("AllowOtherJoinMe").Value = AllowOtherJoinMe
                    .Item("AllowEmployeeMention").Value = AllowEmployeeMention
                    .Item("MaxJoinedMeCount").Value = MaxJoinedMeCount
                    .Item("TotalMaxJoinedCount").Value = TotalMaxJoinedCount
                    .Item("MaxConnectionCount").Value = MaxConnectionCount
                    .Item("MaxLivingUserCount").Value = MaxLivingUserCount
                    .Item("MaxShopCount").Value = MaxShopCount
                    .Item("IsTesting").Value = IsTesting
                    .Item("StopProductInventory").Value = StopProductInventory
                    .Item("ServerIP").Value = ServerIP
                    .Item("ListenPort").Value = ListenPort
                    .Item("RegState").Value = RegState

                    .Item("GuidKey").Value = GuidKey
                    .Item("StateNote").Value = StateNote

                    ' The bit arrays go out as single bytes through ByteValue, so each column
                    ' holds the packed flags rather than individual booleans.
                    .Item("BitArray1").Value = m_BitArray1.ByteValue
                    .Item("BitArray2").Value = m_BitArray2.ByteValue
                    .Item("BitArray3").Value = m_BitArray3.ByteValue
                    .Item("BitArray4").Value = m_BitArray4.ByteValue
                    .Item("BitArray5").Value = m_BitArray5.ByteValue

                    .Item("NoScoreOption").Value = NoScoreOption
                Else
                    'Fields->Record
                    CompanyName = .Item("CompanyName").Value
                    ProfessionID = .Item("ProfessionID").Value
                    AddressLine1 = .Item("AddressLine1").Value
                    AddressLine2 = .Item("AddressLine2").Value
                    AddressLine3 = .Item("AddressLine3").Value
                    AddressLine4 = .Item("AddressLine4").Value
                    ContactPerson = .Item("ContactPerson").Value
                    ContactSexID = .Item("ContactSexID").Value
                    ContactPhoneNo = .Item("ContactPhoneNo").Value
                    ContactQQ = .Item("ContactQQ").Value
                    RegAccountID = .Item("RegAccountID").Value
                    RegWorkNo = .Item("RegWorkNo").Value
                    RegPassword = .Item("RegPassword").Value
                    PasswordConfirm = .Item("PasswordConfirm").Value
                    RegDate = .Item("RegDate").Value
                    RegDatabase = .Item("RegDatabase").Value
                    DatabaseType = .Item("DatabaseType").Value
                    Cut_Off_Date = .Item("Cut_Off_Date").Value
                    IsAuthorized = .Item("IsAuthorized").Value
                    AllowServicePlan = .Item("AllowServicePlan").Value
                    MemberPwdMode = .Item("MemberPwdMode").Value
                    AllowIntroducerFunc = .Item("AllowIntroducerFunc").Value
                    AllowOtherJoinMe = .Item("AllowOtherJoinMe").Value
                    AllowEmployeeMention = .Item("AllowEmployeeMention").Value
                    MaxJoinedMeCount = .Item("MaxJoinedMeCount").Value
                    TotalMaxJoinedCount = .Item("TotalMaxJoinedCount").Value
                    MaxConnectionCount = .Item("MaxConnectionCount").Value
                    MaxLivingUserCount = .Item("MaxLivingUserCount").Value
                    MaxShopCount = .Item("MaxShopCount").Value
                    IsTesting = .Item("IsTesting").Value
                    StopProductInventory = .Item("StopProductInventory").Value
                    ServerIP = .Item("ServerIP").Value
                    ListenPort = .Item("ListenPort").Value
                    RegState = .Item("RegState").Value

                    GuidKey = .Item("GuidKey").Value
                    StateNote = .Item("StateNote").Value

                    ' Setting ByteValue unpacks each stored byte back into the existing MyBitArray
                    ' instance.
                    m_BitArray1.ByteValue = .Item("BitArray1").Value
                    m_BitArray2.ByteValue = .Item("BitArray2").Value
                    m_BitArray3.ByteValue = .Item("BitArray3").Value
                    m_BitArray4.ByteValue = .Item("BitArray4").Value
                    m_BitArray5.ByteValue = .Item("BitArray5").Value

                    NoScoreOption = .Item("NoScoreOption").Value
                End If
            End With
        End Sub

        ''' <summary>
        ''' Adds nothing to the base behaviour for new records.
        ''' </summary>
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
        End Sub

        ''' <summary>
        ''' Adds nothing to the base behaviour for modified records.
        ''' </summary>
        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub

    End Class

End Class
End Namespace
