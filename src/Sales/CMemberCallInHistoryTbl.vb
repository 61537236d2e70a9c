' Models member call-in records stored in Sales_MemberCallInHistory through two table classes: an
' editable table that can be limited to one member, and a query view that joins Sales_Member to
' add the card number and member name. Each class declares its columns in its constructor and
' creates its matching nested record type in OnNewRecord. Each also supplies WHERE, JOIN and ORDER
' BY fragments that the inherited query building combines. Records copy values between their
' public fields and the table's field list in SyncWithFields, in both directions.
Imports VIPCardLibrary.CMemberTbl
Imports VIPCardLibrary.Enums
Imports lbDataAccessHelper.lbnDataAccess
Namespace Sales
Public Class CMemberCallInHistoryTbl
    Inherits TWithShopTbl
    ''' <summary>
    ''' The member whose calls are listed; when it is Nothing, OnGetWhereSegment_SelectAll adds no
    ''' member condition and all rows are selected.
    ''' </summary>
    Private m_MemberRecord As CMemberTbl.CMemberRecord = Nothing
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oMemberRecord As CMemberTbl.CMemberRecord, ByVal bFillComboBoxItems As Boolean)
        MyBase.New(oApp, "Sales_MemberCallInHistory", bFillComboBoxItems)
        TableText = "会员来电记录 "
        m_MemberRecord = oMemberRecord

        With Fields
            ' MemberID and CallInID together form a composite primary key, and both are hidden
            ' from the grid.
            With .AddNumericField("MemberID", "会员编号", MyNumericDataType.Int32, 0, 0)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
            With .AddNumericField("CallInID", "CallInID", MyNumericDataType.Int64, 0, 0)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
            ' Integer form of the call date, derived from CallInDateTime when a new record is
            ' generated.
            .AddNumericField("CallInLDate", "CallInLDate", MyNumericDataType.Int32, 0, 0).ShowInGrid = False
            .AddDateTimeField("CallInDateTime", "来电时间", False).TextFormat = "yyyy-MM-dd HH:mm"
            .AddTextField("CallInPhoneNo", "来电号码", 20)
            .AddTextField("ShopPhoneNo", "接听电话", 20)
            ' Stored as a byte, but shown as a yes/no choice whose item values are the lbeYesNo
            ' members.
            With .AddNumericField("UserReceived", "是否接听", MyNumericDataType.Byte, 0, 0)
                .ComboBoxFillItems.Add(lbeYesNo.是, "是", "")
                .ComboBoxFillItems.Add(lbeYesNo.否, "否", "")
            End With
            ' OpUserID is not added here; it already exists in the inherited field list, so this
            ' moves it after UserReceived and makes it visible in the grid.
            .MoveFieldTo("OpUserID", "UserReceived") : .Item("OpUserID").ShowInGrid = True : .Item("OpUserID").Hidden = False
        End With
    End Sub
    Public ReadOnly Property MemberRecord() As CMemberTbl.CMemberRecord
        Get
            Return m_MemberRecord
        End Get
    End Property
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CMemberCallInHistoryRecord(Me)
    End Function
    Public Overrides Function NewTable() As TTableBase
        ' The copy keeps the same member scope but passes False, so it does not fill combo box
        ' items.
        Return New CMemberCallInHistoryTbl(App, m_MemberRecord, False)
    End Function
    '<summary>
    '会员来电记录;
    '</summary>
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim sSegmentWhere As String = ""
        If m_MemberRecord IsNot Nothing Then
            ' For example, MemberID 1024 gives FdPrefix & "MemberID=1024", which is then joined
            ' with AND to the base conditions.
            sSegmentWhere = FdPrefix & "MemberID=" & m_MemberRecord.MemberID
        End If
        Return MyBase.MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), sSegmentWhere)
    End Function
    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        ' Both arguments are ignored, and the newest calls always come first.
        Return FdPrefix & "CallInDateTime desc"
    End Function

    Public Class CMemberCallInHistoryRecord
        Inherits TWithShopRecord
        Public MemberID As Int32 = 0
        Public CallInID As Int64 = 0
        Public CallInLDate As Int32 = 0
        Public CallInDateTime As Date = CFormat.ZeroDate
        Public CallInPhoneNo As String = "" '来电号码;
        Public ShopPhoneNo As String = "" '接听电话;
        Public UserReceived As lbeYesNo = lbeYesNo.否 '是否接听;
        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
            ' New records default to the current time.
            CallInDateTime = Now
        End Sub

        ''' <summary>
        ''' The field names used here must match the ones declared in the table constructor.
        ''' UpdateParentShopID runs after the copy in both directions.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("MemberID").Value = MemberID
                    .Item("CallInID").Value = CallInID
                    .Item("CallInLDate").Value = CallInLDate
                    .Item("CallInDateTime").Value = CallInDateTime
                    .Item("CallInPhoneNo").Value = CallInPhoneNo
                    .Item("ShopPhoneNo").Value = ShopPhoneNo
                    .Item("UserReceived").Value = UserReceived
                Else
                    MemberID = .Item("MemberID").Value
                    CallInID = .Item("CallInID").Value
                    CallInLDate = .Item("CallInLDate").Value
                    CallInDateTime = .Item("CallInDateTime").Value
                    CallInPhoneNo = .Item("CallInPhoneNo").Value
                    ShopPhoneNo = .Item("ShopPhoneNo").Value
                    UserReceived = .Item("UserReceived").Value
                End If
            End With
            UpdateParentShopID()
        End Sub
        Protected Overrides Function OnBeforeDelete() As Boolean
            Return MyBase.OnBeforeDelete
        End Function
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' Any date before the cutoff is replaced with Now, so CallInLDate below is never
            ' derived from an unset date.
            If Me.CallInDateTime < "01/30/2000" Then Me.CallInDateTime = Now
            ' Each new record gets a freshly generated CallInID. This makes it unique within the
            ' composite key even when the same member calls several times.
            CallInID = TUniqueIDGenerator.gGenerateLongID
            ' This must run after the date fix above, so the integer date matches the final
            ' CallInDateTime.
            CallInLDate = mdlFuncs.DateToLng(Me.CallInDateTime)
        End Sub
        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub
    End Class
End Class


''' <summary>
''' Lists call-in records for all members, joined to member data, and sorted newest first.
''' </summary>
Public Class CMemberCallInHistoryView
    Inherits TWithShopTbl
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal bFillComboBoxItems As Boolean)
        MyBase.New(oApp, "Sales_MemberCallInHistory", bFillComboBoxItems)
        TableText = "会员来电记录查询"

        With Fields
            With .AddNumericField("MemberID", "会员编号", MyNumericDataType.Int32, 0, 0)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
            With .AddNumericField("CallInID", "CallInID", MyNumericDataType.Int64, 0, 0)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
            .AddNumericField("CallInLDate", "CallInLDate", MyNumericDataType.Int32, 0, 0).ShowInGrid = False
            ' CardNo and MemberName are marked External and are filled from the Sales_Member join
            ' built in OnGetConnectSegment.
            .AddTextField("CardNo", "会员卡号", 35).FieldCategory = lbeFieldCategory.External
            .AddTextField("MemberName", "会员姓名", 20).FieldCategory = lbeFieldCategory.External
            .AddDateTimeField("CallInDateTime", "来电时间", False).TextFormat = "yyyy-MM-dd HH:mm"
            .AddTextField("CallInPhoneNo", "来电号码", 20)
            .AddTextField("ShopPhoneNo", "接听电话", 20)
            With .AddNumericField("UserReceived", "是否接听", MyNumericDataType.Byte, 0, 0)
                .ComboBoxFillItems.Add(lbeYesNo.是, "是", "")
                .ComboBoxFillItems.Add(lbeYesNo.否, "否", "")
            End With
            .MoveFieldTo("OpUserID", "UserReceived") : .Item("OpUserID").ShowInGrid = True : .Item("OpUserID").Hidden = False
            ' The alias "a" must match the alias used for this table in OnGetConnectSegment, so
            ' that its columns resolve against the call-in table and not against Sales_Member.
            TableAlias = "a"
        End With
    End Sub
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CMemberCallInHistoryViewRecord(Me)
    End Function
    Public Overrides Function NewTable() As TTableBase
        Return New CMemberCallInHistoryView(App, False)
    End Function
    '<summary>
    '会员来电记录;
    '</summary>
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        ' Unlike the editable table, this view adds no member condition, so only the inherited
        ' conditions apply.
        Dim sSegmentWhere As String = ""
        Return MyBase.MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), sSegmentWhere)
    End Function
    '<summary>
    '需要设置MemeberID.RegisterID不要重复;
    '</summary>
    Public Overrides Function OnGetConnectSegment() As String
        ' Because this is an inner join on both RegisterID and MemberID, call-in rows with no
        ' matching member row do not appear in the view.
        Return TableName & " a inner join Sales_Member b on a.RegisterID=b.RegisterID and a.MemberID=b.MemberID"
    End Function
    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        ' Both arguments are ignored, and rows are sorted newest first.
        Return FdPrefix & "CallInDateTime desc"
    End Function

    Public Class CMemberCallInHistoryViewRecord
        Inherits TWithShopRecord
        Public MemberID As Int32 = 0
        Public CallInID As Int64 = 0
        Public CallInLDate As Int32 = 0
        Public CardNo As String = ""
        Public MemberName As String = ""
        Public CallInDateTime As Date = CFormat.ZeroDate
        Public CallInPhoneNo As String = "" '来电号码;
        Public ShopPhoneNo As String = "" '接听电话;
        Public UserReceived As lbeYesNo = lbeYesNo.否 '是否接听;
        ''' <summary>
        ''' Defaults to the current time, the same as the editable record.
        ''' </summary>
        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
            CallInDateTime = Now
        End Sub

        ''' <summary>
        ''' Copies the two joined columns along with the stored ones, then updates the parent shop
        ''' ID in both directions.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("MemberID").Value = MemberID
                    .Item("CallInID").Value = CallInID
                    .Item("CallInLDate").Value = CallInLDate
                    .Item("CardNo").Value = CardNo
                    .Item("MemberName").Value = MemberName
                    .Item("CallInDateTime").Value = CallInDateTime
                    .Item("CallInPhoneNo").Value = CallInPhoneNo
                    .Item("ShopPhoneNo").Value = ShopPhoneNo
                    .Item("UserReceived").Value = UserReceived
                Else
                    MemberID = .Item("MemberID").Value
                    CallInID = .Item("CallInID").Value
                    CallInLDate = .Item("CallInLDate").Value
                    CardNo = .Item("CardNo").Value
                    MemberName = .Item("MemberName").Value
                    CallInDateTime = .Item("CallInDateTime").Value
                    CallInPhoneNo = .Item("CallInPhoneNo").Value
                    ShopPhoneNo = .Item("ShopPhoneNo").Value
                    UserReceived = .Item("UserReceived").Value
                End If
            End With
            UpdateParentShopID()
        End Sub
    End Class
End Class
End Namespace
