' Stores the shop-side history of stored value, score and message-count changes. The outer table's
' constructor registers the column fields and their combo items. The nested record class holds one
' row, copies it to and from those fields, fills defaults for a new row and writes it through a
' stored procedure. When the table is built around a member stored-value history record, every new
' row mirrors that member entry with its value and score signs flipped. Submitting always
' generates new-row values first. Recycling soft-deletes the row and then reverses its amounts in
' the shop totals.
Imports lbDataAccessHelper.lbnDB
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Enums

Namespace Sales

''' <summary>
''' Table wrapper over Sales_ShopStoredValHistory whose records are CShopStoredValHistoryRecord
''' instances; it may carry one member history record that new rows copy from.
''' </summary>
Public Class CShopStoredValHistoryTbl
    Inherits TWithShopTbl
    ''' <summary>
    ''' Source for mirrored rows; when Nothing, new records are standalone entries stamped with the
    ''' current time.
    ''' </summary>
    Private m_MemberStoredValHistoryRecord As CMemberStoredValHistoryTbl.CMemberStoredValHistoryRecord = Nothing
    Public ReadOnly Property MemberStoredValHistoryRecord() As CMemberStoredValHistoryTbl.CMemberStoredValHistoryRecord
        Get
            Return m_MemberStoredValHistoryRecord
        End Get
    End Property
    ''' <summary>
    ''' Registers the fields in column order; the names given here must match the ones
    ''' SyncWithFields uses with Fields.Item. bFillComboBoxItems only controls the RefReasonID and
    ''' StoredType combo lists; the three reason fields further down get their items in every case.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, Optional ByVal bFillComboBoxItems As Boolean = False)
        MyBase.New(oApp, "Sales_ShopStoredValHistory", bFillComboBoxItems)
        m_MemberStoredValHistoryRecord = Nothing
        ' Serves only as the loop counter for the reason enums below, so its starting value is
        ' overwritten by each For.
        Dim nIndex As Byte = 0
        With Fields
            Dim oField As TField
            ' Key column, hidden from the grid; its value comes from TUniqueIDGenerator in
            ' GenerateValuesForNewRecord.
            oField = .AddNumericField("ShopStoredID", "ShopStoredID", MyNumericDataType.Long, 0, 0)
            oField.IsPrimaryKey = True
            oField.ShowInGrid = False
            oField = .AddDateTimeField("StoredDate", "发生时间", False)
            ' Integer form of StoredDate, filled by DateToLng when a new record is generated.
            oField = .AddNumericField("StoredLDate", "StoredLDate", MyNumericDataType.Integer, 0, 0)
            oField.ShowInGrid = False
            oField = .AddNumericField("RefOrderID", "RefOrderID", MyNumericDataType.Long, 0, 0)
            oField.ShowInGrid = False
            oField = .AddNumericField("RefOrderNumber", "订单编号", MyNumericDataType.Long, 0, 0)
            oField = .AddNumericField("RefStoredID", "RefStoredID", MyNumericDataType.Integer, 0, 0)
            oField.ShowInGrid = False
            oField = .AddNumericField("RefReasonID", "原因", MyNumericDataType.Tiny, 0, 0)
            oField.ShowInGrid = False
            ' Reason items for RefReasonID come from the application's shared enum combo list, and
            ' only when combos are requested.
            If bFillComboBoxItems Then oField.ComboBoxFillItems.AddFrom(oApp.ObjectManager.EnumComboItems.StoredValReasonIDItems, True)
            oField = .AddNumericField("YearID", "YearID", MyNumericDataType.Short, 0, 0)
            oField.ShowInGrid = False
            oField = .AddNumericField("MonthID", "MonthID", MyNumericDataType.Tiny, 0, 0)
            oField.ShowInGrid = False
            oField = .AddNumericField("StoredValueAmount", "储值数量", MyNumericDataType.Single, 0, 0)
            oField = .AddNumericField("StoredScoreQty", "积分数量", MyNumericDataType.Single, 0, 0)
            oField = .AddNumericField("StoredSysScoreQty", "StoredSysScoreQty", MyNumericDataType.Single, 0, 0)
            oField.ShowInGrid = False
            oField = .AddNumericField("StoredMsgCount", "短术数量", MyNumericDataType.Integer, 0, 0)
            oField = .AddNumericField("ConsumedCount", "ConsumedCount", MyNumericDataType.Integer, 0, 0)
            oField.ShowInGrid = False
            oField = .AddNumericField("ConsumedAmount", "ConsumedAmount", MyNumericDataType.Single, 0, 0)
            oField.ShowInGrid = False

            Dim nReason As lbeShopStoredValueReason
            oField = .AddNumericField("StoredValueReasonID", "储值变动原因", MyNumericDataType.Tiny, 0, 0)
            ' Adds the values 0 through 8 cast to the enum, each labelled with its ToString; a
            ' value with no matching enum member would show as its number.
            For nIndex = 0 To 8
                nReason = CType(nIndex, lbeShopStoredValueReason)
                oField.ComboBoxFillItems.Add(nReason, nReason.ToString, "")
            Next
            Dim nScoreReason As lbeShopStoredScoreReason
            oField = .AddNumericField("StoredScoreReasonID", "积分变动原因", MyNumericDataType.Tiny, 0, 0)
            ' Same scheme for score reasons, again covering values 0 through 8.
            For nIndex = 0 To 8
                nScoreReason = CType(nIndex, lbeShopStoredScoreReason)
                oField.ComboBoxFillItems.Add(nScoreReason, nScoreReason.ToString, "")
            Next
            Dim nMsgReason As lbeShopStoredMsgReason
            oField = .AddNumericField("StoredMsgReasonID", "短信变动原因", MyNumericDataType.Tiny, 0, 0)
            ' Message reasons only cover values 0 through 6.
            For nIndex = 0 To 6
                nMsgReason = CType(nIndex, lbeShopStoredMsgReason)
                oField.ComboBoxFillItems.Add(nMsgReason, nMsgReason.ToString, "")
            Next
            oField = .AddNumericField("StoredType", "存贮类型", MyNumericDataType.Tiny, 0, 0)
            oField.ShowInGrid = False
            ' Only these three StoredType values get labels, and only when combos are requested.
            If bFillComboBoxItems Then
                oField.ComboBoxFillItems.Add(lbeShopStoredType.OpUserStoredValueChanged, "运营商增减", "")
                oField.ComboBoxFillItems.Add(lbeShopStoredType.TransferedFromSuperior, "上级店面转帐", "")
                oField.ComboBoxFillItems.Add(lbeShopStoredType.MemberStored, "会员消费增减", "")
            End If
            oField = .AddNumericField("OpShopID", "操作店面", MyNumericDataType.Integer, 0, 0)
            oField = .AddTextField("Note", "备注", 50)
        End With
    End Sub
    ''' <summary>
    ''' Builds the table without combo items and keeps the member record, so every record generated
    ''' from this table mirrors that member entry.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oMemberStoredValHistoryRecord As CMemberStoredValHistoryTbl.CMemberStoredValHistoryRecord)
        Me.New(oApp, False)
        m_MemberStoredValHistoryRecord = oMemberStoredValHistoryRecord
    End Sub
    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
    End Function
    ''' <summary>
    ''' Records made here receive this table, which lets the record's typed Table property cast back
    ''' and read MemberStoredValHistoryRecord.
    ''' </summary>
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CShopStoredValHistoryRecord(Me)
    End Function
    ''' <summary>
    ''' Produces a fresh instance of the same kind, keeping the member record link when there is
    ''' one; neither branch fills combo items.
    ''' </summary>
    Public Overrides Function NewTable() As TTableBase
        If m_MemberStoredValHistoryRecord IsNot Nothing Then
            Return New CShopStoredValHistoryTbl(App, MemberStoredValHistoryRecord)
        Else
            Return New CShopStoredValHistoryTbl(App, False)
        End If
    End Function
    ''' <summary>
    ''' Newest entries first; with alias "h" the segment becomes "h.StoredDate desc", and with no
    ''' alias it is just "StoredDate desc".
    ''' </summary>
    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        If Len(sTableAlias) > 0 Then
            Return sTableAlias & ".StoredDate desc"
        Else
            Return "StoredDate desc"
        End If
    End Function
    ''' <summary>
    ''' One history row; its public fields mirror the registered columns, and ShopID, ParentShopID
    ''' and ShopOwnerUserID come from TWithShopRecord.
    ''' </summary>
    Public Class CShopStoredValHistoryRecord
        Inherits TWithShopRecord

        Public ShopStoredID As Long = 0
        Public StoredDate As Date = CFormat.ZeroDate
        Public StoredLDate As Integer = 0

        Public RefOrderID As Long = 0
        Public RefOrderNumber As Long = 0 '-- 用于描述，关联到订单的编号
        Public RefStoredID As Integer = 0 '-- StoredHistoryTbl引用了本表的MemberStoredID
        Public RefReasonID As lbeStoredValReasonID = lbeStoredValReasonID.Unknown

        Public YearID As Short = 0
        Public MonthID As Byte = 0

        Public StoredValueAmount As Single = 0
        Public StoredScoreQty As Single = 0
        Public StoredSysScoreQty As Single = 0
        Public StoredMsgCount As Integer = 0

        Public ConsumedCount As Integer = 0
        Public ConsumedAmount As Single = 0

        Public StoredValueReasonID As lbeShopStoredValueReason = lbeShopStoredValueReason.None
        Public StoredScoreReasonID As lbeShopStoredScoreReason = lbeShopStoredScoreReason.None
        Public StoredMsgReasonID As lbeShopStoredMsgReason = lbeShopStoredMsgReason.None
        ''' <summary>
        ''' Defaults to DirectStored; mirrored rows switch it to MemberStored.
        ''' </summary>
        Public StoredType As lbeShopStoredType = lbeShopStoredType.DirectStored
        Public Note As String = ""

        Public OpShopID As Integer = 0
        ''' <summary>
        ''' Zeroes only the quantity and consumption fields; the reasons, type, dates and keys keep
        ''' their values.
        ''' </summary>
        Public Sub EmptyCalcValues()
            StoredValueAmount = 0
            StoredScoreQty = 0
            StoredSysScoreQty = 0

            StoredMsgCount = 0
            ConsumedCount = 0
            ConsumedAmount = 0
        End Sub
        ''' <summary>
        ''' Typed view of the owning table; CType throws InvalidCastException if the record was
        ''' attached to a table of a different class.
        ''' </summary>
        Public Shadows ReadOnly Property Table() As CShopStoredValHistoryTbl
            Get
                Return CType(MyBase.Table, CShopStoredValHistoryTbl)
            End Get
        End Property
        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' The base class syncs its own columns first; then the direction flag decides whether
        ''' record values are pushed into the field list or read back from it.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField = True Then
                    .Item("ShopStoredID").Value = ShopStoredID
                    .Item("StoredDate").Value = StoredDate
                    .Item("StoredLDate").Value = StoredLDate
                    .Item("RefOrderID").Value = RefOrderID
                    .Item("RefOrderNumber").Value = RefOrderNumber
                    .Item("RefStoredID").Value = RefStoredID
                    .Item("RefReasonID").Value = RefReasonID

                    .Item("YearID").Value = YearID
                    .Item("MonthID").Value = MonthID
                    .Item("StoredValueAmount").Value = StoredValueAmount
                    .Item("StoredScoreQty").Value = StoredScoreQty
                    .Item("StoredSysScoreQty").Value = StoredSysScoreQty
                    .Item("StoredMsgCount").Value = StoredMsgCount
                    .Item("ConsumedCount").Value = ConsumedCount
                    .Item("ConsumedAmount").Value = ConsumedAmount

                    .Item("StoredValueReasonID").Value = StoredValueReasonID
                    .Item("StoredScoreReasonID").Value = StoredScoreReasonID
                    .Item("StoredMsgReasonID").Value = StoredMsgReasonID
                    .Item("StoredType").Value = StoredType
                    .Item("Note").Value = Note
                    .Item("OpShopID").Value = OpShopID

                    .Item("ShopOwnerUserID").Value = Me.ShopOwnerUserID
                Else
                    ' Each read uses CType to the field's declared type, so a field value that
                    ' cannot convert raises an exception instead of being skipped.
                    ShopStoredID = CType(.Item("ShopStoredID").Value, Long)
                    StoredDate = CType(.Item("StoredDate").Value, Date)
                    StoredLDate = CType(.Item("StoredLDate").Value, Integer)
                    RefOrderID = CType(.Item("RefOrderID").Value, Long)
                    RefOrderNumber = CType(.Item("RefOrderNumber").Value, Long)
                    RefStoredID = CType(.Item("RefStoredID").Value, Integer)
                    RefReasonID = CType(.Item("RefReasonID").Value, lbeStoredValReasonID)

                    YearID = CType(.Item("YearID").Value, Short)
                    MonthID = CType(.Item("MonthID").Value, Byte)
                    '-- 下列数据从商家角度来看是相反的，但最终更新到数据库时，是减去（包括增加负值）这些数量的
                    StoredValueAmount = CType(.Item("StoredValueAmount").Value, Single)
                    StoredScoreQty = CType(.Item("StoredScoreQty").Value, Single)
                    StoredSysScoreQty = CType(.Item("StoredSysScoreQty").Value, Single)
                    StoredMsgCount = CType(.Item("StoredMsgCount").Value, Integer)

                    ConsumedCount = CType(.Item("ConsumedCount").Value, Integer)
                    ConsumedAmount = CType(.Item("ConsumedAmount").Value, Single)

                    StoredValueReasonID = CType(.Item("StoredValueReasonID").Value, lbeShopStoredValueReason)
                    StoredScoreReasonID = CType(.Item("StoredScoreReasonID").Value, lbeShopStoredScoreReason)
                    StoredMsgReasonID = CType(.Item("StoredMsgReasonID").Value, lbeShopStoredMsgReason)
                    StoredType = CType(.Item("StoredType").Value, lbeShopStoredType)
                    Note = CType(.Item("Note").Value, String)
                    OpShopID = CType(.Item("OpShopID").Value, Integer)
                    ShopOwnerUserID = CType(.Item("ShopOwnerUserID").Value, Integer)
                End If
            End With
        End Sub
        ''' <summary>
        ''' Runs only while ShopStoredID is below 1, so the repeated call from SubmitExtend never
        ''' replaces an ID or date that is already set.
        ''' </summary>
        Public Overrides Sub GenerateValuesForNewRecord()
            If ShopStoredID < 1 Then
                Dim oMemberStoredValHistoryRecord As CMemberStoredValHistoryTbl.CMemberStoredValHistoryRecord

                ' The ShopID set here is the default for standalone rows; the mirrored branch
                ' below overwrites it with the member record's shop.
                ShopStoredID = TUniqueIDGenerator.gGenerateLongID()
                ShopID = App.OpShopID
                ' Mirrored case: the date, shop, order references and reason all come from the
                ' member entry, so both histories line up.
                If Table.MemberStoredValHistoryRecord IsNot Nothing Then
                    oMemberStoredValHistoryRecord = Table.MemberStoredValHistoryRecord
                    StoredDate = oMemberStoredValHistoryRecord.StoredDate
                    ShopID = oMemberStoredValHistoryRecord.ShopID

                    RefOrderID = oMemberStoredValHistoryRecord.OrderID
                    RefOrderNumber = oMemberStoredValHistoryRecord.OrderNumber
                    RefStoredID = oMemberStoredValHistoryRecord.StoredID
                    RefReasonID = oMemberStoredValHistoryRecord.ReasonID

                    ' The reason follows the member's sign: a member amount of +50 gives the
                    ' member-increase/shop-decrease reason, −50 gives the opposite, and 0 gives
                    ' None.
                    If oMemberStoredValHistoryRecord.StoredValueAmount > 0 Then
                        StoredValueReasonID = lbeShopStoredValueReason.会员储值增加_本店储值减少
                    ElseIf oMemberStoredValHistoryRecord.StoredValueAmount < 0 Then
                        StoredValueReasonID = lbeShopStoredValueReason.会员储值扣除_本店储值增加
                    Else
                        StoredValueReasonID = lbeShopStoredValueReason.None
                    End If
                    ' The shop records the opposite change, so a member +50 is stored here as −50.
                    StoredValueAmount = -oMemberStoredValHistoryRecord.StoredValueAmount

                    If oMemberStoredValHistoryRecord.StoredScoreQty > 0 Then
                        StoredScoreReasonID = lbeShopStoredScoreReason.会员积分增加_本店积分减少
                    ElseIf oMemberStoredValHistoryRecord.StoredScoreQty < 0 Then
                        StoredScoreReasonID = lbeShopStoredScoreReason.会员积分扣除_本店积分增加
                    Else
                        StoredScoreReasonID = lbeShopStoredScoreReason.None
                    End If
                    ' Score is negated in the same way as the value amount above, while
                    ' StoredSysScoreQty is copied with its sign unchanged.
                    StoredScoreQty = -oMemberStoredValHistoryRecord.StoredScoreQty
                    StoredSysScoreQty = oMemberStoredValHistoryRecord.StoredSysScoreQty

                    '-- 会员消费时，没有消息条目
                    StoredMsgCount = 0
                    ' Marks the row as coming from member activity, matching the "会员消费增减" combo
                    ' label.
                    StoredType = lbeShopStoredType.MemberStored
                Else
                    ' Standalone rows are dated at the moment they are generated.
                    StoredDate = Now()
                End If
                ' The derived date fields all come from the final StoredDate; for example, a date
                ' in March 2024 gives YearID 2024 and MonthID 3.
                StoredLDate = DateToLng(StoredDate)
                YearID = CType(StoredDate.Year, Short)
                MonthID = CType(StoredDate.Month, Byte)
                ' The base call comes first so the two lines after it leave Insert_Date and
                ' Modify_Date equal to StoredDate, whatever the base class assigns.
                MyBase.GenerateValuesForNewRecord()
                Insert_Date = StoredDate
                Modify_Date = StoredDate
            End If
        End Sub
        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub
        ''' <summary>
        ''' Every submit goes through the stored-procedure path in SubmitExtend.
        ''' </summary>
        Public Overrides Function Submit(Optional ByVal bPopupErrMsg As Boolean = True) As Boolean
            Return SubmitExtend(bPopupErrMsg)
        End Function
        Public Overrides Function SubmitExtend(Optional ByVal bPopupErrMsg As Boolean = True) As Boolean
            ' Ensures a new row has its ID, dates and, when mirrored, its copied values before the
            ' parameters are built.
            GenerateValuesForNewRecord()

            ' A row with no positive ShopID is never written and the call returns False.
            If ShopID > 0 Then
                '-- 先更新ParentShopID
                UpdateParentShopID()

                ' This check runs after UpdateParentShopID; on Firebird it logs error 1001 and
                ' returns False without calling the procedure.
                If DB.ProviderType = lbeProviderType.Firebird Then
                    DB.Errors.Add(1001, "SubmitExtend", "商家联盟不支持Firebird数据库！")
                    Return False
                End If

                ' Parameter names and types must match lbsInsertShopStoredValHistory; the numbered
                ' comments count the parameters in order.
                Dim oProcParamList As New CProcParamList
                ' The three Check flags come from the current user's operating shop record, not
                ' from the shop that owns this row.
                Dim oShopRecord As CShopTbl.CShopRecord = App.CurrentUser.OpShopRecord
                With oProcParamList
                    .AddParam("RegisterID", RegisterID, MyDataTEnum.Int, 0)
                    .AddParam("ShopStoredID", ShopStoredID, MyDataTEnum.BigInt, 0)
                    .AddParam("ShopID", ShopID, MyDataTEnum.Int, 0)
                    .AddParam("ParentShopID", ParentShopID, MyDataTEnum.Int, 0)
                    .AddParam("ShopOwnerUserID", ShopOwnerUserID, MyDataTEnum.Int, 0)
                    '-- 5
                    .AddParam("StoredDate", StoredDate, MyDataTEnum.DateTime, 0)
                    .AddParam("StoredLDate", StoredLDate, MyDataTEnum.Int, 0)
                    .AddParam("RefOrderID", RefOrderID, MyDataTEnum.BigInt, 0)
                    .AddParam("RefOrderNumber", RefOrderNumber, MyDataTEnum.BigInt, 0)
                    .AddParam("RefStoredID", RefStoredID, MyDataTEnum.Int, 0)
                    '-- 10
                    .AddParam("RefReasonID", RefReasonID, MyDataTEnum.TinyInt, 0)
                    .AddParam("DeleteFlag", DeleteFlag, MyDataTEnum.TinyInt, 0)

                    .AddParam("YearID", YearID, MyDataTEnum.Int, 0)
                    .AddParam("MonthID", MonthID, MyDataTEnum.Int, 0)

                    .AddParam("StoredValueAmount", StoredValueAmount, MyDataTEnum.Real, 0)
                    '-- 15
                    .AddParam("StoredScoreQty", StoredScoreQty, MyDataTEnum.Real, 0)
                    .AddParam("StoredSysScoreQty", StoredSysScoreQty, MyDataTEnum.Real, 0)

                    .AddParam("StoredMsgCount", StoredMsgCount, MyDataTEnum.Int, 0)

                    .AddParam("ConsumedCount", ConsumedCount, MyDataTEnum.Int, 0)
                    .AddParam("ConsumedAmount", ConsumedAmount, MyDataTEnum.Real, 0)

                    '-- 20
                    .AddParam("StoredValueReasonID", StoredValueReasonID, MyDataTEnum.TinyInt, 0)
                    .AddParam("StoredScoreReasonID", StoredScoreReasonID, MyDataTEnum.TinyInt, 0)
                    .AddParam("StoredMsgReasonID", StoredMsgReasonID, MyDataTEnum.TinyInt, 0)
                    .AddParam("StoredType", StoredType, MyDataTEnum.TinyInt, 0)
                    .AddParam("Note", Note, MyDataTEnum.VarChar, 100)

                    .AddParam("OpUserID", OpUserID, MyDataTEnum.Int, 0)
                    ' Sends App.OpShopID rather than the record's OpShopID field.
                    .AddParam("OpShopID", App.OpShopID, MyDataTEnum.Int, 0)
                    .AddParam("CheckStoredValueAmount", oShopRecord.CheckStoredValueAmount, MyDataTEnum.TinyInt, 0)

                    .AddParam("CheckStoredScoreQty", oShopRecord.CheckStoredScoreQty, MyDataTEnum.TinyInt, 0)
                    '-- 25
                    .AddParam("CheckStoredMsgCount", oShopRecord.CheckStoredMsgCount, MyDataTEnum.TinyInt, 0)

                End With
                ' Success means the procedure added no new errors: 2 errors before and 2 after
                ' gives True, while 3 after gives False. Errors already logged earlier do not
                ' count.
                Dim nErrCountBefore As Integer = DB.Errors.Count
                DB.ExecProcEx("lbsInsertShopStoredValHistory", oProcParamList)
                Return DB.Errors.Count <= nErrCountBefore

            End If

            ' Reached only when ShopID is zero or negative.
            Return False
        End Function
        ''' <summary>
        ''' Soft delete: sets DeleteFlag, then reverses the row's amounts in the shop data. When
        ''' CanDelete is False, the function returns its default False without touching the
        ''' database.
        ''' </summary>
        Public Overrides Function PutToRecycle() As Boolean
            ' Pushes the record's values out before the where clause is built from the table.
            SetValuesToFields()

            If CanDelete() = True Then
                Dim oTable As CShopStoredValHistoryTbl = Table
                Dim sSQL As String, sDateNow As String
                ' The current time is formatted through DB.AddC so it can be embedded in the SQL
                ' text.
                sDateNow = DB.AddC(CStr(Now()))
                ' Only DeleteFlag and Modify_Date change; the where segment from the table picks
                ' the rows, so the row itself stays in place.
                sSQL = oTable.DB.UpdateHead & " " & oTable.TableName & " set DeleteFlag=1,Modify_Date=" & sDateNow & TTableBase.ValidatedWhere(oTable.GetWhereSegment(""))
                oTable.DB.ExecSql(sSQL)
                '-- 需要抵消对应的东西，以免被回收后，数据还在显示
                CShopDataTbl.Undo_UpdateShopData(App, ShopID, StoredValueAmount, StoredScoreQty, StoredMsgCount, ConsumedCount, ConsumedAmount)
                ' Unlike SubmitExtend, this returns True only when the DB error list is empty, so
                ' any earlier error makes it False.
                PutToRecycle = oTable.DB.Errors.Count < 1
            End If

        End Function
        ''' <summary>
        ''' Reports no validation error for any row.
        ''' </summary>
        Protected Overrides Function OnValidated() As CError
            Return Nothing
        End Function
    End Class
End Class

End Namespace
