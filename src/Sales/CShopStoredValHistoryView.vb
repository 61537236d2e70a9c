' Describes a read view over the shop stored-value history table, split by the kind of stored
' balance it shows: money value, score points or message count. The constructor builds the field
' list and, based on the kind passed in, hides the grid columns that belong to the other kinds.
' OnGetWhereSegment_SelectAll reads the same kind to keep only rows where that kind's quantity is
' non-zero. NewTable and OnNewRecord create a sibling table and nested
' CShopStoredValHistoryViewRecord objects. The record's SyncWithFields copies values between its
' public members and the table's field list in either direction.
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess
Namespace Sales
Public Class CShopStoredValHistoryView
    Inherits TWithShopTbl

    ''' <summary>
    ''' Defaults to StoredValue, but the only constructor always replaces it with the caller's
    ''' value; both the hidden-column choice and the row filter depend on it.
    ''' </summary>
    Dim m_ShopDataType As Enums.lbeShopDataType = Enums.lbeShopDataType.StoredValue
    Public ReadOnly Property ShopDataType() As Enums.lbeShopDataType
        Get
            Return m_ShopDataType
        End Get
    End Property
    ''' <summary>
    ''' Columns are added in the order shown, and then a second pass hides some of them according to
    ''' eShopDataType. bFillComboBoxItems is handed to the base constructor unchanged.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal eShopDataType As Enums.lbeShopDataType _
        , Optional ByVal bFillComboBoxItems As Boolean = False)
        MyBase.New(oApp, "Sales_ShopStoredValHistory", bFillComboBoxItems)
        m_ShopDataType = eShopDataType
        With Me.Fields
            Dim oFd As TField
            Dim iTmp As Byte
            ' ShopStoredID is the key and stays out of the grid; fields marked ShowInGrid = False
            ' are still defined, so the record class can read and write them like any visible
            ' column.
            oFd = .AddNumericField("ShopStoredID", "ShopStoredID", MyNumericDataType.IntignerDt, 0, 0)
            oFd.IsPrimaryKey = True
            oFd.ShowInGrid = False
            ' StoredDate is shown to minute precision; seconds are not displayed.
            oFd = .AddDateTimeField("StoredDate", "发生时间", False) : oFd.TextFormat = "yyyy-MM-dd HH:mm"
            oFd = .AddNumericField("StoredLDate", "StoredLDate", MyNumericDataType.LongIntDt, 0, 0) : oFd.ShowInGrid = False
            oFd = .AddNumericField("RefOrderID", "RefOrderID", MyNumericDataType.IntignerDt, 0, 0) : oFd.ShowInGrid = False
            oFd = .AddNumericField("RefOrderNumber", "订单编号", MyNumericDataType.IntignerDt, 0, 0)
            oFd = .AddNumericField("RefStoredID", "RefStoredID", MyNumericDataType.LongIntDt, 0, 0) : oFd.ShowInGrid = False
            oFd = .AddNumericField("RefReasonID", "原因", MyNumericDataType.ShortIntDt, 0, 0) : oFd.ShowInGrid = False

            oFd = .AddNumericField("YearID", "YearID", MyNumericDataType.SmallIntDt, 0, 0) : oFd.ShowInGrid = False
            oFd = .AddNumericField("MonthID", "MonthID", MyNumericDataType.ShortIntDt, 0, 0) : oFd.ShowInGrid = False
            oFd = .AddNumericField("StoredValueAmount", "储值数量", MyNumericDataType.FloatDt, 0, 0)
            oFd = .AddNumericField("StoredScoreQty", "积分数量", MyNumericDataType.FloatDt, 0, 0)
            oFd = .AddNumericField("StoredSysScoreQty", "StoredSysScoreQty", MyNumericDataType.FloatDt, 0, 0) : oFd.ShowInGrid = False
            oFd = .AddNumericField("StoredMsgCount", "短信数量", MyNumericDataType.LongIntDt, 0, 0)
            oFd = .AddNumericField("ConsumedCount", "ConsumedCount", MyNumericDataType.LongIntDt, 0, 0) : oFd.ShowInGrid = False
            oFd = .AddNumericField("ConsumedAmount", "ConsumedAmount", MyNumericDataType.FloatDt, 0, 0) : oFd.ShowInGrid = False
            oFd = .AddNumericField("StoredValueReasonID", "储值变动原因", MyNumericDataType.ShortIntDt, 0, 0)
            ' Lists reason codes 0 through 8 in the combo, each labelled by its
            ' lbeShopStoredValueReason name. A Byte is assigned to the enum by implicit
            ' conversion. A code with no matching member would be labelled with its number,
            ' because Enum.ToString falls back to the value.
            For iTmp = 0 To 8
                Dim eType As Enums.lbeShopStoredValueReason = iTmp
                oFd.ComboBoxFillItems.Add(iTmp, eType.ToString, "")
            Next
            oFd = .AddNumericField("StoredScoreReasonID", "积分变动原因", MyNumericDataType.ShortIntDt, 0, 0)
            ' Score reasons use the same 0 to 8 range, but their labels come from
            ' lbeShopStoredScoreReason.
            For iTmp = 0 To 8
                Dim eType As Enums.lbeShopStoredScoreReason = iTmp
                oFd.ComboBoxFillItems.Add(iTmp, eType.ToString, "")
            Next
            oFd = .AddNumericField("StoredMsgReasonID", "短信变动原因", MyNumericDataType.ShortIntDt, 0, 0)
            ' Message reasons only cover codes 0 through 6.
            For iTmp = 0 To 6
                Dim eType As Enums.lbeShopStoredMsgReason = iTmp
                oFd.ComboBoxFillItems.Add(iTmp, eType.ToString, "")
            Next
            oFd = .AddNumericField("OpShopID", "操作店面", MyNumericDataType.LongIntDt, 0, 0)

            oFd = .AddTextField("Note", "备注", 50)
            ' OpUserID is not added in this constructor, so it must already be in the inherited
            ' field list. Here it is made visible in the grid and placed relative to OpShopID.
            oFd = .Item("OpUserID") : oFd.ShowInGrid = True : oFd.Hidden = False
            .MoveFieldTo("OpUserID", "OpShopID")

            ' Example: with StoredScore, the value and message quantities and reasons are hidden,
            ' leaving StoredScoreQty and StoredScoreReasonID. StoredRecharge matches no case, so
            ' all four quantity columns and all three reason columns stay visible.
            Select Case m_ShopDataType
                Case Enums.lbeShopDataType.StoredValue
                    .Item("StoredScoreReasonID").ShowInGrid = False
                    .Item("StoredMsgReasonID").ShowInGrid = False
                    .Item("StoredScoreQty").ShowInGrid = False
                    .Item("StoredMsgCount").ShowInGrid = False
                Case Enums.lbeShopDataType.StoredScore
                    .Item("StoredValueReasonID").ShowInGrid = False
                    .Item("StoredMsgReasonID").ShowInGrid = False
                    .Item("StoredValueAmount").ShowInGrid = False
                    .Item("StoredMsgCount").ShowInGrid = False
                Case Enums.lbeShopDataType.StoredMsg
                    .Item("StoredValueReasonID").ShowInGrid = False
                    .Item("StoredScoreReasonID").ShowInGrid = False
                    .Item("StoredValueAmount").ShowInGrid = False
                    .Item("StoredScoreQty").ShowInGrid = False
            End Select

        End With
    End Sub
    ''' <summary>
    ''' Builds the WHERE clause for loading all rows. The clause restricts rows to the data type
    ''' chosen at construction.
    ''' </summary>
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim sCondition As String = ""
        Select Case m_ShopDataType
            Case Enums.lbeShopDataType.StoredValue
                ' Example: StoredValue produces FdPrefix followed by StoredValueAmount<>0, so rows
                ' that only change score or message counts are excluded.
                sCondition = Me.FdPrefix & "StoredValueAmount<>0"
            Case Enums.lbeShopDataType.StoredScore
                sCondition = Me.FdPrefix & "StoredScoreQty<>0"
            Case Enums.lbeShopDataType.StoredMsg
                sCondition = Me.FdPrefix & "StoredMsgCount<>0"
            ' StoredRecharge sets no condition of its own; any other enum value also leaves
            ' sCondition empty.
            Case Enums.lbeShopDataType.StoredRecharge
                sCondition = ""
        End Select
        ' The type condition is joined with AND to whatever the base class returns, so the base
        ' filter still applies.
        Return Me.MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, sCondition)
    End Function
    Public Overrides Function GenValuesForRecAddModify( _
        ByVal sender As Object, ByVal e As lbnDataAccess.CUserFuncArgs) As Boolean
    End Function
    Protected Overrides Function OnNewRecord() As lbnDataAccess.TRecordBase
        Return New CShopStoredValHistoryViewRecord(Me)
    End Function
    ''' <summary>
    ''' The new table keeps App and the data type, but bFillComboBoxItems falls back to False.
    ''' </summary>
    Public Overrides Function NewTable() As lbnDataAccess.TTableBase
        Return New CShopStoredValHistoryView(App, m_ShopDataType)
    End Function
    ''' <summary>
    ''' Ignores both parameters; rows are grouped by ShopID and, within a shop, listed newest
    ''' StoredDate first.
    ''' </summary>
    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        Return FdPrefix & "ShopID," & FdPrefix & "StoredDate desc"
    End Function
    ''' <summary>
    ''' Holds one history row as typed public members. Their names match the field names added in
    ''' the outer constructor.
    ''' </summary>
    Public Class CShopStoredValHistoryViewRecord
        Inherits TWithShopRecord
        Public ShopStoredID As Long = 0
        ''' <summary>
        ''' Starts at CFormat.ZeroDate rather than the Date default, so an unfilled record carries
        ''' that value into StoredDate.
        ''' </summary>
        Public StoredDate As Date = CFormat.ZeroDate()
        Public StoredLDate As Int32 = 0
        Public RefOrderID As Long = 0
        Public RefOrderNumber As Long = 0
        Public RefStoredID As Integer = 0
        Public RefReasonID As Byte = 0

        Public YearID As Short = 0
        Public MonthID As Byte = 0
        Public StoredValueAmount As Single = 0
        Public StoredScoreQty As Single = 0
        Public StoredSysScoreQty As Single = 0
        Public StoredMsgCount As Integer = 0
        Public ConsumedCount As Integer = 0
        Public ConsumedAmount As Single = 0
        ''' <summary>
        ''' The three reason members are enums, but the table stores them as ShortIntDt numbers; the
        ''' enum values map directly to the combo codes listed in the constructor.
        ''' </summary>
        Public StoredValueReasonID As Enums.lbeShopStoredValueReason = Enums.lbeShopStoredValueReason.None
        Public StoredScoreReasonID As Enums.lbeShopStoredScoreReason = Enums.lbeShopStoredScoreReason.None
        Public StoredMsgReasonID As Enums.lbeShopStoredMsgReason = Enums.lbeShopStoredMsgReason.None
        Public Note As String = ""
        Public OpShopID As Integer = 0

        Public Sub New(ByVal oTable As TTableBase)
            ' The table must be a TWithShopTbl, since CType throws an InvalidCastException for any
            ' other TTableBase.
            MyBase.New(CType(oTable, TWithShopTbl))
        End Sub

        ''' <summary>
        ''' The base sync runs first so inherited fields such as the shop columns are handled before
        ''' this class's own fields. Every field added by the outer constructor must have a matching
        ''' line in both branches, or that column silently stops syncing.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Me.Table.Fields
                ' True writes the record into the table's fields; False reads the current field
                ' values back into the record.
                If bRecordToField Then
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
                    .Item("Note").Value = Note
                    .Item("OpShopID").Value = OpShopID
                Else
                    ' Reading relies on implicit conversion of each field Value to the member's
                    ' type, including the three reason enums and the narrower Byte and Short
                    ' members.
                    ShopStoredID = .Item("ShopStoredID").Value
                    StoredDate = .Item("StoredDate").Value
                    StoredLDate = .Item("StoredLDate").Value
                    RefOrderID = .Item("RefOrderID").Value
                    RefOrderNumber = .Item("RefOrderNumber").Value
                    RefStoredID = .Item("RefStoredID").Value
                    RefReasonID = .Item("RefReasonID").Value
                    YearID = .Item("YearID").Value
                    MonthID = .Item("MonthID").Value
                    StoredValueAmount = .Item("StoredValueAmount").Value
                    StoredScoreQty = .Item("StoredScoreQty").Value
                    StoredSysScoreQty = .Item("StoredSysScoreQty").Value
                    StoredMsgCount = .Item("StoredMsgCount").Value
                    ConsumedCount = .Item("ConsumedCount").Value
                    ConsumedAmount = .Item("ConsumedAmount").Value
                    StoredValueReasonID = .Item("StoredValueReasonID").Value
                    StoredScoreReasonID = .Item("StoredScoreReasonID").Value
                    StoredMsgReasonID = .Item("StoredMsgReasonID").Value
                    Note = .Item("Note").Value
                    OpShopID = .Item("OpShopID").Value
                End If
            End With
        End Sub
    End Class

End Class
End Namespace
