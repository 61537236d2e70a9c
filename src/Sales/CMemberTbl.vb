Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums

Namespace Sales
''' <summary>
''' 会员表 (Sales_Member). Each member has one Sales_MemberData row per shop owner with its balance,
''' points and totals (MemberDataTbl), and optionally a row in the merchant's member expand table
''' (MemberExpandTbl). MemberID 0 stands for a walk-in customer (散客) and is never listed.
''' </summary>
Public Class CMemberTbl
    Inherits TVIPCardTable

    Protected m_bFillComboBoxItems As Boolean
    Protected m_bWithExpandTable As Boolean
    Protected m_MemberDataTbl As CMemberDataTbl
    Protected m_MemberExpandTbl As CMemberExpandTbl = Nothing

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal bFillComboBoxItems As Boolean, ByVal bWithExpandTable As Boolean)
        MyBase.New(oApp, "Sales_Member")
        m_bFillComboBoxItems = bFillComboBoxItems
        m_bWithExpandTable = bWithExpandTable
        TableText = "会员资料"
        With Fields
            Dim oField As TField
            oField = .AddNumericField("MemberID", "MemberID", MyNumericDataType.Integer, 0, 0)
            oField.IsPrimaryKey = True
            oField.ShowInGrid = False
            oField = .AddTextField("CardNo", "会员卡号", 35)
            oField.IsAllowNull = False
            oField = .AddTextField("SubCardNo", "副卡号", 20)
            oField = .AddTextField("MemberName", "会员姓名", 20)
            oField.IsAllowNull = False
            oField = .AddNumericField("MemberGradeID", "会员级别", MyNumericDataType.Int16, 0, 0)
            If bFillComboBoxItems Then oField.ComboBoxFillItems.AddFrom(New CMemberGradeTbl(oApp).GradeIDComboBoxFillItems(False, False), True)
            oField = .AddNumericField("Sex", "性别", MyNumericDataType.Byte, 0, 0)
            oField.ComboBoxFillItems.Add(lbeSex.未知, "未知")
            oField.ComboBoxFillItems.Add(lbeSex.男, "男")
            oField.ComboBoxFillItems.Add(lbeSex.女, "女")
            oField = .AddNumericField("BirthdayType", "生日类型", MyNumericDataType.Byte, 0, 0)
            oField.ComboBoxFillItems.Add(0, "公历")
            oField.ComboBoxFillItems.Add(1, "农历")
            oField = .AddDateTimeField("Birthday", "生日", False)
            oField.TextFormat = "yyyy-MM-dd"
            ' Month*100+day of the birthday (5 March is 305), kept for the birthday filters.
            oField = .AddNumericField("BirthdayCalc", "BirthdayCalc", MyNumericDataType.Integer, 0, 0)
            oField.ShowInGrid = False
            oField.Hidden = True
            ' Days from today to the next birthday: next year's once this year's has passed.
            oField = .AddFormulaField("BirthdayDays", "距生日天数", _
                "DateDiff(Day, getdate(), DateAdd(Year, DateDiff(Year, Birthday, getdate()) + case when DateDiff(Day, getdate(), DateAdd(Year, DateDiff(Year, Birthday, getdate()), Birthday)) < 0 then 1 else 0 end, Birthday)) as BirthdayDays", _
                "DateDiff(Day, getdate(), DateAdd(Year, DateDiff(Year, Birthday, getdate()) + case when DateDiff(Day, getdate(), DateAdd(Year, DateDiff(Year, Birthday, getdate()), Birthday)) < 0 then 1 else 0 end, Birthday)) as BirthdayDays")
            oField.ShowInGrid = False
            oField = .AddTextField("MobilePhoneNo", "手机号码", 15)
            oField = .AddDateTimeField("RegisterDate", "登记日期", False)
            oField.TextFormat = "yyyy-MM-dd"
            oField = .AddDateTimeField("Cut_Off_Date", "有效期至", False)
            oField.TextFormat = "yyyy-MM-dd"
            oField = .AddNumericField("State", "状态", MyNumericDataType.Byte, 0, 0)
            oField.ComboBoxFillItems.Add(lbeMemberState.Enabled, "正常")
            oField.ComboBoxFillItems.Add(lbeMemberState.Locked, "锁定")
            oField.ComboBoxFillItems.Add(lbeMemberState.Disabled, "挂失")
            oField = .AddNumericField("ShopID", "店面", MyNumericDataType.Integer, 0, 0)
            If bFillComboBoxItems Then oField.ComboBoxFillItems.AddFrom(oApp.UserShopComboBoxFillItems(False), True)
            oField = .AddNumericField("IntroducerID", "推荐人编号", MyNumericDataType.Integer, 0, 0)
            oField.ShowInGrid = False
            oField = .AddNumericField("SalesPersonWorkerID", "开卡员工", MyNumericDataType.Integer, 0, 0)
            oField.ShowInGrid = False
            oField = .AddNumericField("InUsing", "已使用", MyNumericDataType.Byte, 0, 0)
            oField.ShowInGrid = False
            oField = .AddTextField("Note", "备注", 100)
        End With
        UniqueConstraints.AddObject(New TVIPCardUniqueConstraint(Me, "CardNo"), -1)
        m_MemberDataTbl = New CMemberDataTbl(oApp)
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CMemberRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CMemberTbl(App, m_bFillComboBoxItems, m_bWithExpandTable)
    End Function

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
    End Function

    Public Overrides Function GetRecycleFieldList() As String
        Return MyBase.GetRecycleFieldList() & "," & FdPrefix & "MemberID," & FdPrefix & "CardNo," & FdPrefix & "MemberName"
    End Function

    ''' <summary>
    ''' Walk-in customers (MemberID 0) are never listed. When members are not shared between shops,
    ''' users other than the registry user and shop owners see only members of the shops they manage.
    ''' </summary>
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim sWhere As String = FdPrefix & "MemberID>0"
        If TypeOf App Is TVIPCardApplicationLib AndAlso Not App.CurrentUser Is Nothing AndAlso _
            CType(App, TVIPCardApplicationLib).CoreParameter.ConsumeParams.禁止各店之间会员共享 = lbeYesNo.是 Then
            With App.CurrentUser
                If Not (.IsRegistryUser OrElse .IsShopOwner) Then
                    Dim sShops As String = .GetManagedShopWhereList()
                    sWhere = MergeWhere_And(sWhere, If(Len(sShops) > 0, FdPrefix & "ShopID in (" & sShops & ")", "1=0"))
                End If
            End With
        End If
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), sWhere)
    End Function

    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        Return FdPrefix & "MemberID desc"
    End Function

    ''' <summary>
    ''' Balances, points and totals of the members for the current shop owner.
    ''' </summary>
    Public ReadOnly Property MemberDataTbl() As CMemberDataTbl
        Get
            Return m_MemberDataTbl
        End Get
    End Property

    ''' <summary>
    ''' True when the table was built with its expand table and the merchant has created one.
    ''' </summary>
    Public ReadOnly Property HasExpandTable() As Boolean
        Get
            Return Not MemberExpandTbl Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' The merchant's own member columns (defined in Sys_Table/Sys_TableField), one row per member;
    ''' Nothing when the table was built without it or none has been created.
    ''' </summary>
    Public ReadOnly Property MemberExpandTbl() As CMemberExpandTbl
        Get
            If m_MemberExpandTbl Is Nothing AndAlso m_bWithExpandTable Then
                Dim sName As String = New Sys.CSysTableTbl(App).GetActualTableName(lbeTableType.etMemberTbl)
                If Len(sName) > 0 Then m_MemberExpandTbl = New CMemberExpandTbl(App, sName, Nothing)
            End If
            Return m_MemberExpandTbl
        End Get
    End Property

    ''' <summary>
    ''' Expand table of members: its columns come from the merchant's definition, keyed by MemberID.
    ''' </summary>
    Public Class CMemberExpandTbl
        Inherits TExpandTableTbl

        Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal sExpandTblName As String, ByVal oParentRecord As TVIPCardRecord)
            MyBase.New(oApp, sExpandTblName, lbeTableType.etMemberTbl, oParentRecord)
            If Not Fields.ContainsKey("MemberID") Then
                With Fields.AddNumericField("MemberID", "MemberID", MyNumericDataType.Integer, 0, 0)
                    .ShowInGrid = False
                    .Hidden = True
                End With
            End If
            Fields("MemberID").IsPrimaryKey = True
        End Sub

        Protected Overrides Function OnNewRecord() As TRecordBase
            Return New CMemberExpandRecord(Me)
        End Function

        Public Overrides Function NewTable() As TTableBase
            Return New CMemberExpandTbl(App, TableName, ParentRecord)
        End Function

        Public Overrides Function OnGetWhereSegment_SelectAll() As String
            If ParentRecord Is Nothing Then Return MyBase.OnGetWhereSegment_SelectAll()
            Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), FdPrefix & "MemberID=" & CType(ParentRecord, CMemberRecord).MemberID)
        End Function

        ''' <summary>
        ''' One row per member, so there are no line numbers to set.
        ''' </summary>
        Public Overrides Sub SetLineNumbers()
        End Sub

        ''' <summary>
        ''' The merchant's columns stay in the field buffer (read them with FieldValue); the record
        ''' keeps the key.
        ''' </summary>
        Public Class CMemberExpandRecord
            Inherits TVIPCardRecord
            Public MemberID As Integer = 0

            Public Sub New(ByVal oTable As CMemberExpandTbl)
                MyBase.New(oTable)
            End Sub

            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)
                If bRecordToField Then Table.Fields("MemberID").Value = MemberID Else MemberID = Table.Fields("MemberID").Value
            End Sub
        End Class
    End Class

    Public Class CMemberRecord
        Inherits TVIPCardRecord

        Public MemberID As Integer = 0
        Public CardNo As String = ""
        Public SubCardNo As String = ""
        Public MemberName As String = ""
        Public MemberGradeID As Short = 1
        Public Sex As lbeSex = lbeSex.未知
        Public BirthdayType As Byte = 0
        Public Birthday As Date = CFormat.ZeroDate
        Public BirthdayCalc As Integer = 0
        Public MobilePhoneNo As String = ""
        Public RegisterDate As Date = CFormat.ZeroDate
        Public Cut_Off_Date As Date = CFormat.ZeroDate
        Public State As lbeMemberState = lbeMemberState.Enabled
        Public ShopID As Integer = 0
        Public IntroducerID As Integer = 0
        Public SalesPersonWorkerID As Integer = 0
        Public InUsing As Byte = 0
        Public Note As String = ""

        Private m_MemberDataRecord As CMemberDataTbl.CMemberDataRecord = Nothing
        Private m_GradeRecord As CMemberGradeTbl.CMemberGradeRecord = Nothing
        Private m_MemberStoredValHistoryRecord As CMemberStoredValHistoryTbl.CMemberStoredValHistoryRecord = Nothing

        Public Sub New(ByVal oTable As CMemberTbl)
            MyBase.New(oTable)
        End Sub

        Public ReadOnly Property MemberTbl() As CMemberTbl
            Get
                Return CType(Table, CMemberTbl)
            End Get
        End Property

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("MemberID").Value = MemberID
                    .Item("CardNo").Value = CardNo
                    .Item("SubCardNo").Value = SubCardNo
                    .Item("MemberName").Value = MemberName
                    .Item("MemberGradeID").Value = MemberGradeID
                    .Item("Sex").Value = Sex
                    .Item("BirthdayType").Value = BirthdayType
                    .Item("Birthday").Value = Birthday
                    .Item("BirthdayCalc").Value = BirthdayCalc
                    .Item("MobilePhoneNo").Value = MobilePhoneNo
                    .Item("RegisterDate").Value = RegisterDate
                    .Item("Cut_Off_Date").Value = Cut_Off_Date
                    .Item("State").Value = State
                    .Item("ShopID").Value = ShopID
                    .Item("IntroducerID").Value = IntroducerID
                    .Item("SalesPersonWorkerID").Value = SalesPersonWorkerID
                    .Item("InUsing").Value = InUsing
                    .Item("Note").Value = Note
                Else
                    MemberID = .Item("MemberID").Value
                    CardNo = .Item("CardNo").Value
                    SubCardNo = .Item("SubCardNo").Value
                    MemberName = .Item("MemberName").Value
                    MemberGradeID = .Item("MemberGradeID").Value
                    Sex = .Item("Sex").Value
                    BirthdayType = .Item("BirthdayType").Value
                    Birthday = .Item("Birthday").Value
                    BirthdayCalc = .Item("BirthdayCalc").Value
                    MobilePhoneNo = .Item("MobilePhoneNo").Value
                    RegisterDate = .Item("RegisterDate").Value
                    Cut_Off_Date = .Item("Cut_Off_Date").Value
                    State = .Item("State").Value
                    ShopID = .Item("ShopID").Value
                    IntroducerID = .Item("IntroducerID").Value
                    SalesPersonWorkerID = .Item("SalesPersonWorkerID").Value
                    InUsing = .Item("InUsing").Value
                    Note = .Item("Note").Value
                End If
            End With
        End Sub

        ''' <summary>
        ''' A new member gets the next MemberID, today's register date and the operator's shop;
        ''' BirthdayCalc follows Birthday on every save.
        ''' </summary>
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            If MemberID < 1 Then MemberID = Table.GetMaxIDExtend("MemberID")
            If RegisterDate <= CFormat.MinValidedDate Then RegisterDate = Insert_Date
            If ShopID < 1 Then ShopID = App.OpShopID
            pCalcBirthday()
        End Sub

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
            pCalcBirthday()
        End Sub

        Private Sub pCalcBirthday()
            BirthdayCalc = IIf(Birthday > CFormat.MinValidedDate, Birthday.Month * 100 + Birthday.Day, 0)
        End Sub

        ''' <summary>
        ''' A walk-in customer (散客): no member card, MemberID 0 or less.
        ''' </summary>
        Public Function IsFIT() As Boolean
            Return MemberID <= 0
        End Function

        ''' <summary>
        ''' A member has been chosen (a card read) and is not in the recycle bin.
        ''' </summary>
        Public Function IsValid() As Boolean
            Return MemberID > 0 AndAlso DeleteFlag = 0
        End Function

        ''' <summary>
        ''' The birthday as yyyy-MM-dd, marked (农历) for a lunar birthday; "" when none is set.
        ''' </summary>
        Public Function GetBirthDay() As String
            If Birthday <= CFormat.MinValidedDate Then Return ""
            Return Format(Birthday, "yyyy-MM-dd") & IIf(BirthdayType = 1, "(农历)", "")
        End Function

        ''' <summary>
        ''' True when today's month and day are the birthday's.
        ''' </summary>
        Public Function TodayIsBirthday() As Boolean
            If Birthday <= CFormat.MinValidedDate Then Return False
            Return Birthday.Month = Today.Month AndAlso Birthday.Day = Today.Day
        End Function

        ''' <summary>
        ''' The member's grade; reloaded when MemberGradeID has changed.
        ''' </summary>
        Public Function GetGradeRecord() As CMemberGradeTbl.CMemberGradeRecord
            If m_GradeRecord Is Nothing OrElse m_GradeRecord.MemberGradeID <> MemberGradeID Then
                m_GradeRecord = New CMemberGradeTbl(App).NewRecord(lbeRecordState.Readonly)
                m_GradeRecord.MemberGradeID = MemberGradeID
                m_GradeRecord.GetDetail()
                m_GradeRecord.MemberGradeID = MemberGradeID
            End If
            Return m_GradeRecord
        End Function

        ''' <summary>
        ''' The member's balance, points and totals for the current shop owner, read when first asked
        ''' for (and again when MemberID has changed).
        ''' </summary>
        Public ReadOnly Property MemberDataRecord() As CMemberDataTbl.CMemberDataRecord
            Get
                If m_MemberDataRecord Is Nothing OrElse m_MemberDataRecord.MemberID <> MemberID Then
                    m_MemberDataRecord = MemberTbl.MemberDataTbl.NewRecord(lbeRecordState.Readonly)
                    m_MemberDataRecord.MemberID = MemberID
                    m_MemberDataRecord.GetDetail()
                    m_MemberDataRecord.MemberID = MemberID
                End If
                Return m_MemberDataRecord
            End Get
        End Property

        ''' <summary>
        ''' Makes sure the member has a Sales_MemberData row for the current shop owner.
        ''' </summary>
        Public Sub SafeCreateMemberData()
            MemberDataRecord.SafeCreate()
        End Sub

        ''' <summary>
        ''' The stored-value history entry this member gets with the order being worked out (the
        ''' member's own, or an introducer's reward).
        ''' </summary>
        Public Property MemberStoredValHistoryRecord() As CMemberStoredValHistoryTbl.CMemberStoredValHistoryRecord
            Get
                Return m_MemberStoredValHistoryRecord
            End Get
            Set(ByVal Value As CMemberStoredValHistoryTbl.CMemberStoredValHistoryRecord)
                m_MemberStoredValHistoryRecord = Value
            End Set
        End Property

        ''' <summary>
        ''' Marks the member as used (by a card sale, top-up or consumption) once; a used member can
        ''' no longer be deleted.
        ''' </summary>
        Public Sub SetUsingIfNeed()
            If InUsing < 1 AndAlso MemberID > 0 Then
                DB.NonQuery(DB.UpdateHead & Table.TableName & " set InUsing=1 where RegisterID=" & RegisterID & " and MemberID=" & MemberID)
                InUsing = 1
            End If
        End Sub

        ''' <summary>
        ''' A member that has been used or has orders may not be deleted; the reason goes to DB.Errors.
        ''' </summary>
        Public Overrides Function CanDelete() As Boolean
            If InUsing > 0 OrElse Order.CSalesOrderHeaderTbl.gCheckExistOfMemberID(App, MemberID) Then
                DB.Errors.Add(1001, "CanDelete", CardNo & " : " & MemberName & " 已经使用，禁止删除！")
                Return False
            End If
            Return True
        End Function

        Protected Overrides Function OnBeforeDelete() As Boolean
            Return CanDelete()
        End Function

        ''' <summary>
        ''' The member's data rows go with the member.
        ''' </summary>
        Protected Overrides Sub OnAfterDelete()
            DB.NonQuery(DB.DeleteHead & MemberTbl.MemberDataTbl.TableName & " where RegisterID=" & RegisterID & " and MemberID=" & MemberID)
        End Sub
    End Class
End Class
End Namespace
