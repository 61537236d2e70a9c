Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales
''' <summary>
''' 会员积分兑换赠品历史 (Sales_MemberExchangeGift): each exchange of points for a gift. Built with a
''' member record it holds that member's exchanges only.
''' </summary>
Public Class CMemberExchangeGiftTbl
    Inherits TVIPCardTable

    ''' <summary>
    ''' Kept so NewTable can build a copy with the same caption setting.
    ''' </summary>
    Protected m_bFillComboBoxItems As Boolean
    ''' <summary>
    ''' The member whose exchanges this table holds. Nothing means the selects cover all members.
    ''' </summary>
    Protected m_MemberRecord As CMemberTbl.CMemberRecord

    ''' <summary>
    ''' With bFillComboBoxItems set, the shop captions come from the user's shops and the gift
    ''' captions from a gift table built just to supply them. Without it, both columns show bare
    ''' IDs.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal bFillComboBoxItems As Boolean, Optional ByVal oMemberRecord As CMemberTbl.CMemberRecord = Nothing)
        MyBase.New(oApp, "Sales_MemberExchangeGift")
        m_bFillComboBoxItems = bFillComboBoxItems
        m_MemberRecord = oMemberRecord
        TableText = "积分兑换礼品"
        With Fields
            Dim oField As TField
            oField = .AddNumericField("ExchangeID", "ExchangeID", MyNumericDataType.Integer, 0, 0)
            oField.IsPrimaryKey = True
            oField.ShowInGrid = False
            oField = .AddNumericField("MemberID", "MemberID", MyNumericDataType.Integer, 0, 0)
            oField.ShowInGrid = False
            ' A 64-bit column, so the record holds it as a Long.
            oField = .AddNumericField("OrderID", "OrderID", MyNumericDataType.Int64, 0, 0)
            oField.ShowInGrid = False
            oField = .AddDateTimeField("ExchangeDate", "兑换时间", False)
            ' Shows the exchange time to the minute.
            oField.TextFormat = "yyyy-MM-dd HH:mm"
            oField = .AddNumericField("ShopID", "店面", MyNumericDataType.Integer, 0, 0)
            If bFillComboBoxItems Then oField.ComboBoxFillItems.AddFrom(oApp.UserShopComboBoxFillItems(False), True)
            oField = .AddNumericField("GiftID", "礼品", MyNumericDataType.Integer, 0, 0)
            If bFillComboBoxItems Then oField.ComboBoxFillItems.AddFrom(New Products.CGiftTbl(oApp, False).GiftIDComboBoxFillItems(), True)
            oField = .AddNumericField("Quantity", "数量", MyNumericDataType.Single, 0, 0)
            ' The points taken from the member for this exchange.
            oField = .AddNumericField("StoredScoreQty", "扣除积分", MyNumericDataType.Single, 0, 0)
            oField = .AddTextField("Note", "备注", 100)
        End With
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CMemberExchangeGiftRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        ' The copy keeps the caption flag and the member, so it selects the same rows.
        Return New CMemberExchangeGiftTbl(App, m_bFillComboBoxItems, m_MemberRecord)
    End Function

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
    End Function

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        If m_MemberRecord Is Nothing Then Return MyBase.OnGetWhereSegment_SelectAll()
        ' Limits selects to one member: for member 42, "MemberID=42" is ANDed onto the base
        ' filter.
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), FdPrefix & "MemberID=" & m_MemberRecord.MemberID)
    End Function

    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        ' The newest exchanges are listed first.
        Return FdPrefix & "ExchangeDate desc"
    End Function

    Public Class CMemberExchangeGiftRecord
        Inherits TVIPCardRecord

        Public ExchangeID As Integer = 0
        Public MemberID As Integer = 0
        Public OrderID As Long = 0
        ''' <summary>
        ''' Starts as the zero date. GenerateValuesForNewRecord replaces it when the exchange is
        ''' created.
        ''' </summary>
        Public ExchangeDate As Date = CFormat.ZeroDate
        Public ShopID As Integer = 0
        Public GiftID As Integer = 0
        Public Quantity As Single = 0
        Public StoredScoreQty As Single = 0
        Public Note As String = ""

        Public Sub New(ByVal oTable As CMemberExchangeGiftTbl)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' True copies all nine values into the fields for writing. False reads them back from a
        ''' loaded row.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("ExchangeID").Value = ExchangeID
                    .Item("MemberID").Value = MemberID
                    .Item("OrderID").Value = OrderID
                    .Item("ExchangeDate").Value = ExchangeDate
                    .Item("ShopID").Value = ShopID
                    .Item("GiftID").Value = GiftID
                    .Item("Quantity").Value = Quantity
                    .Item("StoredScoreQty").Value = StoredScoreQty
                    .Item("Note").Value = Note
                Else
                    ExchangeID = .Item("ExchangeID").Value
                    MemberID = .Item("MemberID").Value
                    OrderID = .Item("OrderID").Value
                    ExchangeDate = .Item("ExchangeDate").Value
                    ShopID = .Item("ShopID").Value
                    GiftID = .Item("GiftID").Value
                    Quantity = .Item("Quantity").Value
                    StoredScoreQty = .Item("StoredScoreQty").Value
                    Note = .Item("Note").Value
                End If
            End With
        End Sub

        ''' <summary>
        ''' A new exchange gets its ID, the time, the operator's shop and the table's member.
        ''' </summary>
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' An ID set beforehand is kept. Otherwise the value from GetMaxIDExtend is used as
            ' returned, with nothing added here.
            If ExchangeID < 1 Then ExchangeID = Table.GetMaxIDExtend("ExchangeID")
            ' Unlike the ID and shop, the date is always overwritten with Insert_Date, even if it
            ' was set before.
            ExchangeDate = Insert_Date
            ' A shop chosen beforehand is kept. Otherwise the operator's shop is used.
            If ShopID < 1 Then ShopID = App.OpShopID
            With CType(Table, CMemberExchangeGiftTbl)
                ' When the table belongs to a member, that member's ID replaces whatever MemberID
                ' the record held. Without a member record, the record keeps its own MemberID.
                If Not .m_MemberRecord Is Nothing Then MemberID = .m_MemberRecord.MemberID
            End With
        End Sub
    End Class
End Class
End Namespace
