' Defines the table of staff shift hand-in rows and the record type that holds one row. Each row
' keeps cash totals and activity counts for a user at a shop on one machine, between StartTime and
' EndTime. The table constructor registers the stored columns, and the record's SyncWithFields
' copies values between its public fields and those columns through the shared *_Field names.
' GetPrevHandInRecord loads the latest non-deleted row for a shop and machine. The record serves
' ISummaryHandInItem by lazily building enquiries filtered to its time window, user and shop, then
' wrapping their data in TChildResultBase results, so StartTime, EndTime, UserID and ShopID must
' be set before the first I_ call.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Stocks.Repertory
Imports VIPCardLibrary.Sales.Order
Imports VIPCardLibrary.Sales
Imports VIPCardLibrary.Summary.Cash
Imports VIPCardLibrary.Enums

Namespace Summary
    ''' <summary>
    ''' Table wrapper over the hand-in rows; the nested CSummaryHandInRecord is the row type it
    ''' creates through OnNewRecord.
    ''' </summary>
    Public Class CSummaryHandInTbl
        Inherits TVIPCardTable
        ''' <summary>
        ''' Takes the table name as a parameter so a derived table can reuse this column layout
        ''' under another name; the public constructor passes a fixed name. Each column is keyed by
        ''' the record's *_Field constant, which is how SyncWithFields finds it later with
        ''' ItemByName.
        ''' </summary>
        Protected Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String)
            MyBase.New(oApp, sTableName)
            TableText = "员工交班记录表"
            With Fields
                ' SummaryID is the primary key and is hidden from grids;
                ' GenerateValuesForNewRecord fills it in when a new row has none.
                With .AddNumericField(CSummaryHandInRecord.SummaryID_Field, "SummaryID", MyNumericDataType.Int) : .IsPrimaryKey = True : .ShowInGrid = False : End With
                .AddNumericField(CSummaryHandInRecord.UserID_Field, "交班员工", MyNumericDataType.Int)
                .AddNumericField(CSummaryHandInRecord.ShopID_Field, "店铺", MyNumericDataType.Int)
                .AddTextField(CSummaryHandInRecord.PCName_Field, "PCName").ShowInGrid = False


                ' Both times are shown only to the minute, but the full stored values are what the
                ' record's enquiry filters compare against.
                With .AddDateTimeField(CSummaryHandInRecord.StartTime_Field, "开始时间", False) : .ShowInGrid = False : .TextFormat = "yyyy-MM-dd HH:mm" : End With
                With .AddDateTimeField(CSummaryHandInRecord.EndTime_Field, "交班时间", False) : .TextFormat = "yyyy-MM-dd HH:mm" : End With
                ' Money columns map to Single fields on the record, which keep about seven
                ' significant digits: 1234567.89 is held as 1234567.875 and shows as 1234567.88.
                .AddNumericField(CSummaryHandInRecord.PreviousCash_Field, "前班结余", MyNumericDataType.Money)
                .AddNumericField(CSummaryHandInRecord.HandInCash_Field, "上交营业款", MyNumericDataType.Money)
                .AddNumericField(CSummaryHandInRecord.NextCash_Field, "交班金额", MyNumericDataType.Money)
                .AddNumericField(CSummaryHandInRecord.SalesTotalCash_Field, "现金销费收入", MyNumericDataType.Money)
                .AddNumericField(CSummaryHandInRecord.StoredValCash_Field, "会员充值收入", MyNumericDataType.Money)
                .AddNumericField(CSummaryHandInRecord.StoredCountCash_Field, "会员充次收入", MyNumericDataType.Money)
                .AddNumericField(CSummaryHandInRecord.SalesCardCash_Field, "售卡收入", MyNumericDataType.Money)
                .AddNumericField(CSummaryHandInRecord.TotalCash_Field, "营业款总额", MyNumericDataType.Money)
                ' Count columns use Int, except the gift-exchange count, which is registered as
                ' Money and held as Single on the record.
                .AddNumericField(CSummaryHandInRecord.OT_NewMemberCount_Field, "新增会员数量", MyNumericDataType.Int)
                .AddNumericField(CSummaryHandInRecord.OT_StoredValAdded_Field, "会员增加储值", MyNumericDataType.Money)
                .AddNumericField(CSummaryHandInRecord.OT_CountConsumedCt_Field, "计次扣除数量", MyNumericDataType.Int)
                .AddNumericField(CSummaryHandInRecord.OT_GiftExchangedCount_Field, "礼品兑换数量", MyNumericDataType.Money)
                .AddNumericField(CSummaryHandInRecord.OT_StoredScoreAdded_Field, "累计产生积分", MyNumericDataType.Money)
                .AddNumericField(CSummaryHandInRecord.OT_StoredScoreDeducted_Field, "累计兑换积分", MyNumericDataType.Money)
                .AddNumericField(CSummaryHandInRecord.OT_StoredValDeducted_Field, "储值收入", MyNumericDataType.Money)
                .AddNumericField(CSummaryHandInRecord.OT_BankIncome_Field, "银行卡收入", MyNumericDataType.Money)
                .AddNumericField(CSummaryHandInRecord.OT_ReplaceMoneyIncome_Field, "代金券收入", MyNumericDataType.Money)
                .AddNumericField(CSummaryHandInRecord.OT_OtherIncome_Field, "其他收入", MyNumericDataType.Money)
                ' The record also has MbrExchangedCash and MbrRejectedCash, but neither is
                ' registered here or copied in SyncWithFields, so those two values exist only on
                ' the record instance.
                .AddNumericField(CSummaryHandInRecord.OT_DeletedOrderCount_Field, "撤消单据数量", MyNumericDataType.Int)
            End With
        End Sub
        ''' <summary>
        ''' Binds the table to the Sales_SummaryHandIn name; MyClass.New routes the call to this
        ''' class's own protected constructor even when a derived type is being built.
        ''' </summary>
        Public Sub New(ByVal oApp As TCommonApplicationLib)
            MyClass.New(oApp, "Sales_SummaryHandIn")
        End Sub

        ''' <summary>
        ''' The empty body returns the Boolean default, False, and performs no value generation of
        ''' its own.
        ''' </summary>
        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

        End Function
        ''' <summary>
        ''' Factory hook the base table uses whenever it needs a row object, so records created
        ''' through NewRecord are CSummaryHandInRecord instances bound to this table.
        ''' </summary>
        Protected Overrides Function OnNewRecord() As TRecordBase
            Return New CSummaryHandInRecord(Me)
        End Function

        ''' <summary>
        ''' Returns a fresh instance on the same application object, always of this class and table
        ''' name even when called on a derived table.
        ''' </summary>
        Public Overrides Function NewTable() As TTableBase
            Return New CSummaryHandInTbl(App)
        End Function
        ''' <summary>
        ''' Adds no condition of its own: sOpWhere stays empty, so the result is whatever
        ''' MergeWhere_And produces from the base where segment alone.
        ''' </summary>
        Public Overrides Function OnGetWhereSegment_SelectAll() As String
            Dim sOpWhere As String
            sOpWhere = ""

            Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, sOpWhere)
        End Function
        ''' <summary>
        ''' Finds the most recent hand-in for a shop on one machine, which callers can treat as the
        ''' previous shift. Returns Nothing when no matching row exists, so callers must handle the
        ''' case where no earlier hand-in has been recorded.
        ''' </summary>
        Public Function GetPrevHandInRecord(ByVal nUserID As Integer, ByVal nShopID As Integer, _
                                            Optional ByVal sPCName As String = "") As CSummaryHandInRecord
            ' An empty or omitted name falls back to this machine's host name, so by default the
            ' lookup is scoped to the current computer.
            If Len(sPCName) < 1 Then sPCName = GetPCName()

            ' Filters on RegisterID, DeleteFlag=0, ShopID and PCName, sorts by EndTime descending
            ' and keeps one row: with rows ending at 18:00 and 22:00, the 22:00 row is returned.
            ' The machine name goes through DB.AddNC before being embedded, while the numeric IDs
            ' are concatenated directly.
            Dim sHandInSummarySql As String = DB.SelectHead() & " " & DB.TopKeyWords(1) & " * from " & TableName & " where RegisterID=" & RegisterID & " and DeleteFlag=0 and ShopID=" & nShopID & " and PCName=" & DB.AddNC(sPCName) & " order by EndTime desc"
            Dim lastSummaryHandInDt As DataTable = DB.GetDataTable(sHandInSummarySql)
            If lastSummaryHandInDt.Rows.Count > 0 Then
                ' Created in the Original_ state so the loaded row counts as an existing record
                ' rather than a new one; its values are then copied from row 0 of the result.
                Dim lastSummaryHandInRecord As CSummaryHandInRecord = NewRecord(lbeRecordState.Original_)
                lastSummaryHandInRecord.GetValuesFromDataTbl(lastSummaryHandInDt, 0)
                Return lastSummaryHandInRecord
            Else
                Return Nothing
            End If


        End Function
        ''' <summary>
        ''' Reads the host name through PCInfo; this is the value GetPrevHandInRecord matches
        ''' against the PCName column.
        ''' </summary>
        Public Function GetPCName() As String
            Return PCInfo.GetHostHame()
        End Function

        ''' <summary>
        ''' Ignores the field list and alias and always sorts by SummaryID descending, so listings
        ''' show the highest IDs first.
        ''' </summary>
        Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
            Return "SummaryID desc"
        End Function

        ''' <summary>
        ''' One hand-in row. The public fields mirror the table columns, the Get* enquiry methods
        ''' build cached queries over sales, members, gift exchanges and stored-value history for
        ''' this row's window, and the I_ methods wrap those queries in result objects for
        ''' ISummaryHandInItem.
        ''' </summary>
        Public Class CSummaryHandInRecord
            Inherits TVIPCardRecord
            Implements ISummaryHandInItem
            Public Const SummaryID_Field As String = "SummaryID"
            Public SummaryID As Integer = 0
            Public Const UserID_Field As String = "UserID"
            Public UserID As Integer = 0
            Public Const ShopID_Field As String = "ShopID"
            Public ShopID As Integer = 0
            Public Const PCName_Field As String = "PCName"
            Public PCName As String = ""
            Public Const StartTime_Field As String = "StartTime"
            ''' <summary>
            ''' Both times start at CFormat.ZeroDate until loaded or assigned; each enquiry reads
            ''' them once, when it is first built, so they must already hold the real shift window
            ''' by then.
            ''' </summary>
            Public StartTime As Date = CFormat.ZeroDate()
            Public Const EndTime_Field As String = "EndTime"
            Public EndTime As Date = CFormat.ZeroDate()
            Public Const PreviousCash_Field As String = "PreviousCash"
            Public PreviousCash As Single = 0
            Public Const HandInCash_Field As String = "HandInCash"
            Public HandInCash As Single = 0
            Public Const NextCash_Field As String = "NextCash"
            Public NextCash As Single = 0
            Public Const SalesTotalCash_Field As String = "SalesTotalCash"
            Public SalesTotalCash As Single = 0
            Public Const StoredValCash_Field As String = "StoredValCash"
            Public StoredValCash As Single = 0
            Public Const StoredCountCash_Field As String = "StoredCountCash"
            Public StoredCountCash As Single = 0
            Public Const SalesCardCash_Field As String = "SalesCardCash"
            Public SalesCardCash As Single = 0
            Public Const MbrExchangedCash_Field As String = "MbrExchangedCash"
            Public MbrExchangedCash As Single = 0
            Public Const MbrRejectedCash_Field As String = "MbrRejectedCash"
            Public MbrRejectedCash As Single = 0
            Public Const TotalCash_Field As String = "TotalCash"
            Public TotalCash As Single = 0
            Public Const OT_NewMemberCount_Field As String = "OT_NewMemberCount"
            Public OT_NewMemberCount As Integer = 0
            Public Const OT_CountConsumedCt_Field As String = "OT_CountConsumedCt"
            Public OT_CountConsumedCt As Integer = 0
            Public Const OT_StoredValAdded_Field As String = "OT_StoredValAdded"
            Public OT_StoredValAdded As Single = 0
            Public Const OT_GiftExchangedCount_Field As String = "OT_GiftExchangedCount"
            Public OT_GiftExchangedCount As Single = 0
            Public Const OT_StoredScoreAdded_Field As String = "OT_StoredScoreAdded"
            Public OT_StoredScoreAdded As Single = 0
            Public Const OT_StoredScoreDeducted_Field As String = "OT_StoredScoreDeducted"
            Public OT_StoredScoreDeducted As Single = 0
            Public Const OT_StoredValDeducted_Field As String = "OT_StoredValDeducted"
            Public OT_StoredValDeducted As Single = 0
            Public Const OT_BankIncome_Field As String = "OT_BankIncome"
            Public OT_BankIncome As Single = 0
            Public Const OT_ReplaceMoneyIncome_Field As String = "OT_ReplaceMoneyIncome"
            Public OT_ReplaceMoneyIncome As Single = 0
            Public Const OT_OtherIncome_Field As String = "OT_OtherIncome"
            Public OT_OtherIncome As Single = 0
            Public Const OT_DeletedOrderCount_Field As String = "OT_DeletedOrderCount"
            Public OT_DeletedOrderCount As Integer = 0
            ''' <summary>
            ''' Extra filter merged into every enquiry below: rows of alias a whose OpUserID and
            ''' ShopID equal this record's values. Overriding it changes all seven enquiries at
            ''' once. It reads UserID and ShopID at the moment each enquiry is first built.
            ''' </summary>
            Protected Overridable Function OnGetOptionalWhere() As String
                Return "a.OpUserID=" & Me.UserID & " and a.ShopID=" & ShopID
            End Function
            ''' <summary>
            ''' Forwards to the sales enquiry, building it on first use; each I_ method that takes
            ''' header data calls this again.
            ''' </summary>
            Public Function GetSalesOrderHeaderDatas() As TSalesOrderHeaderDatas
                Return GetSummaryEnquiry.GetSalesOrderHeaderDatas()
            End Function
            ''' <summary>
            ''' Cached sales-order enquiry; once GetSummaryEnquiry has run, later changes to
            ''' StartTime, EndTime, UserID or ShopID no longer reach it.
            ''' </summary>
            Protected m_SummaryEnquiry As CSummaryEnquiry
            Public Overridable Function GetSummaryEnquiry() As CSummaryEnquiry
                If m_SummaryEnquiry Is Nothing Then
                    ' The sales header table is opened with lbeSalesOrderType.Unknown as its only
                    ' order type, and the enquiry uses no grouping.
                    Dim oOrderTbl As New CSalesOrderHeaderTbl(App, False, New lbeSalesOrderType() {lbeSalesOrderType.Unknown})
                    m_SummaryEnquiry = New CSummaryEnquiry(oOrderTbl, CSummaryEnquiry.lbeGroupByOption.None)
                    With m_SummaryEnquiry
                        Dim sOpWhere As String
                        ' BETWEEN includes both ends, so orders stamped exactly at StartTime or
                        ' exactly at EndTime both fall inside this window.
                        sOpWhere = "(a.OrderDate between " & DB.AddC(StartTime) & " and " & DB.AddC(EndTime) & ")"
                        .UserFilterWhere = Table.MergeWhere_And(sOpWhere, OnGetOptionalWhere())
                        ' Unlike the other enquiries, which are only configured, this one loads
                        ' its header data right after the filter is set, so its query runs on
                        ' creation.
                        .GetSalesOrderHeaderDatas()
                    End With
                End If
                Return m_SummaryEnquiry
            End Function

            ''' <summary>
            ''' Cached count enquiry over member registrations; like the others, it keeps the filter
            ''' it was built with.
            ''' </summary>
            Protected m_MemberCountEnquiry As CMemberCountEnquiry
            Public Overridable Function GetMemberCountEnquiry() As CMemberCountEnquiry
                If m_MemberCountEnquiry Is Nothing Then
                    Dim oMemberTbl As New CMemberTbl(App, False, False)
                    m_MemberCountEnquiry = New CMemberCountEnquiry(oMemberTbl)
                    With m_MemberCountEnquiry
                        Dim sOpWhere As String
                        ' Same window and user/shop filter as the sales enquiry, applied to
                        ' RegisterDate, so it counts members registered during the shift.
                        sOpWhere = "(a.RegisterDate between " & DB.AddC(StartTime) & " and " & DB.AddC(EndTime) & ")"
                        .UserFilterWhere = Table.MergeWhere_And(sOpWhere, OnGetOptionalWhere())
                    End With
                End If
                Return m_MemberCountEnquiry
            End Function
            Protected m_GiftExgGiftCountEnquiry As CGiftExgGiftCountEnquiry
            Public Overridable Function GetGiftExgGiftCountEnquiry() As CGiftExgGiftCountEnquiry
                If m_GiftExgGiftCountEnquiry Is Nothing Then
                    ' Gift exchanges are filtered on ExchangeDate; I_GiftExchangedCount reads the
                    ' count from GetRecordCount.
                    Dim MbrExchangeGiftTbl As New CMemberExchangeGiftTbl(App, False)
                    m_GiftExgGiftCountEnquiry = New CGiftExgGiftCountEnquiry(MbrExchangeGiftTbl)
                    With m_GiftExgGiftCountEnquiry
                        Dim sOpWhere As String
                        sOpWhere = "(a.ExchangeDate between " & DB.AddC(StartTime) & " and " & DB.AddC(EndTime) & ")"
                        .UserFilterWhere = Table.MergeWhere_And(sOpWhere, OnGetOptionalWhere())
                    End With
                End If
                Return m_GiftExgGiftCountEnquiry
            End Function
            Protected m_SalesUndoCountEnquiry As CSalesUndoCountEnquiry
            Public Overridable Function GetSalesUndoCountEnquiry() As CSalesUndoCountEnquiry
                If m_SalesUndoCountEnquiry Is Nothing Then
                    ' A separate sales header table instance from the one in GetSummaryEnquiry,
                    ' with the same OrderDate window; I_DeletedOrderCount reads its record count.
                    Dim oOrderTbl As New CSalesOrderHeaderTbl(App, False, New lbeSalesOrderType() {lbeSalesOrderType.Unknown})
                    m_SalesUndoCountEnquiry = New CSalesUndoCountEnquiry(oOrderTbl)
                    With m_SalesUndoCountEnquiry
                        Dim sOpWhere As String
                        sOpWhere = "(a.OrderDate between " & DB.AddC(StartTime) & " and " & DB.AddC(EndTime) & ")"
                        .UserFilterWhere = Table.MergeWhere_And(sOpWhere, OnGetOptionalWhere())
                    End With
                End If
                Return m_SalesUndoCountEnquiry
            End Function
            Protected m_MemberInvestEnquiry As CMemberInfoEnquiry
            Protected m_MbrScoreAddedAmountEnquiry As CMbrScoreAddedAmountEnquiry
            ''' <summary>
            ''' The four stored-value-history enquiries below each open their own
            ''' CMemberStoredValHistoryTblEx and share the StoredDate window; they differ only in
            ''' the enquiry type that computes the amount.
            ''' </summary>
            Public Overridable Function GetMbrScoreAddedAmountEnquiry() As CMbrScoreAddedAmountEnquiry
                If m_MbrScoreAddedAmountEnquiry Is Nothing Then
                    Dim oStoredHistoToTbl As New CMemberStoredValHistoryTblEx(App)
                    m_MbrScoreAddedAmountEnquiry = New CMbrScoreAddedAmountEnquiry(oStoredHistoToTbl)
                    With m_MbrScoreAddedAmountEnquiry
                        Dim sOpWhere As String
                        sOpWhere = "(a.StoredDate between " & DB.AddC(StartTime) & " and " & DB.AddC(EndTime) & ")"
                        .UserFilterWhere = Table.MergeWhere_And(sOpWhere, OnGetOptionalWhere())
                    End With
                End If
                Return m_MbrScoreAddedAmountEnquiry
            End Function
            Protected m_MbrScoreDeductedAmountEnquiry As CMbrScoreDeductedAmountEnquiry
            Public Overridable Function GetMbrScoreDeductedAmountEnquiry() As CMbrScoreDeductedAmountEnquiry
                If m_MbrScoreDeductedAmountEnquiry Is Nothing Then
                    Dim oStoredHistoToTbl As New CMemberStoredValHistoryTblEx(App)
                    m_MbrScoreDeductedAmountEnquiry = New CMbrScoreDeductedAmountEnquiry(oStoredHistoToTbl)
                    With m_MbrScoreDeductedAmountEnquiry
                        Dim sOpWhere As String
                        sOpWhere = "(a.StoredDate between " & DB.AddC(StartTime) & " and " & DB.AddC(EndTime) & ")"
                        .UserFilterWhere = Table.MergeWhere_And(sOpWhere, OnGetOptionalWhere())
                    End With
                End If
                Return m_MbrScoreDeductedAmountEnquiry
            End Function

            Protected m_MbrStoredValAddedAmountEnq As CMbrStoredValAddedAmountEnq
            ''' <summary>
            ''' Feeds I_StoredValAdded, which reads GetStoredValChangedAmount before wrapping the
            ''' enquiry in its result.
            ''' </summary>
            Public Overridable Function GetMbrStoredValAddedAmountEnq() As CMbrStoredValAddedAmountEnq
                If m_MbrStoredValAddedAmountEnq Is Nothing Then
                    Dim oStoredHistoToTbl As New CMemberStoredValHistoryTblEx(App)
                    m_MbrStoredValAddedAmountEnq = New CMbrStoredValAddedAmountEnq(oStoredHistoToTbl)
                    With m_MbrStoredValAddedAmountEnq
                        Dim sOpWhere As String
                        sOpWhere = "(a.StoredDate between " & DB.AddC(StartTime) & " and " & DB.AddC(EndTime) & ")"
                        .UserFilterWhere = Table.MergeWhere_And(sOpWhere, OnGetOptionalWhere())
                    End With
                End If
                Return m_MbrStoredValAddedAmountEnq
            End Function

            Protected m_MbrStoredValDeductedAmountEnq As CMbrStoredValDeductedAmountEnq
            ''' <summary>
            ''' Feeds I_StoredValDeducted in the same way, through its own table instance.
            ''' </summary>
            Public Overridable Function GetMbrStoredValDeductedAmountEnq() As CMbrStoredValDeductedAmountEnq
                If m_MbrStoredValDeductedAmountEnq Is Nothing Then
                    Dim oStoredHistoToTbl As New CMemberStoredValHistoryTblEx(App)
                    m_MbrStoredValDeductedAmountEnq = New CMbrStoredValDeductedAmountEnq(oStoredHistoToTbl)
                    With m_MbrStoredValDeductedAmountEnq
                        Dim sOpWhere As String
                        sOpWhere = "(a.StoredDate between " & DB.AddC(StartTime) & " and " & DB.AddC(EndTime) & ")"
                        .UserFilterWhere = Table.MergeWhere_And(sOpWhere, OnGetOptionalWhere())
                    End With
                End If
                Return m_MbrStoredValDeductedAmountEnq
            End Function

            ''' <summary>
            ''' Binds the record to its owning table; the Table.Fields, Table.MergeWhere_And and
            ''' Table.GetMaxIDExtend calls below all go through that table.
            ''' </summary>
            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(oTable)
            End Sub
            ''' <summary>
            ''' True pushes the record's fields into the table's field values, and False pulls field
            ''' values back into the record. The base class syncs its own values first, then this
            ''' class handles its columns by name.
            ''' </summary>
            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)
                With Table.Fields
                    If bRecordToField Then
                        ' Each name used here must be one registered in the table constructor; a
                        ' new persisted value needs an entry there and in both branches of this
                        ' method.
                        .ItemByName(SummaryID_Field).Value = SummaryID
                        .ItemByName(UserID_Field).Value = UserID
                        .ItemByName(ShopID_Field).Value = ShopID
                        .ItemByName(PCName_Field).Value = PCName
                        .ItemByName(StartTime_Field).Value = StartTime
                        .ItemByName(EndTime_Field).Value = EndTime
                        .ItemByName(PreviousCash_Field).Value = PreviousCash
                        .ItemByName(HandInCash_Field).Value = HandInCash
                        .ItemByName(NextCash_Field).Value = NextCash
                        .ItemByName(SalesTotalCash_Field).Value = SalesTotalCash
                        .ItemByName(StoredValCash_Field).Value = StoredValCash
                        .ItemByName(StoredCountCash_Field).Value = StoredCountCash
                        .ItemByName(SalesCardCash_Field).Value = SalesCardCash
                        .ItemByName(TotalCash_Field).Value = TotalCash
                        .ItemByName(OT_NewMemberCount_Field).Value = OT_NewMemberCount
                        .ItemByName(OT_CountConsumedCt_Field).Value = OT_CountConsumedCt
                        .ItemByName(OT_StoredValAdded_Field).Value = OT_StoredValAdded
                        .ItemByName(OT_GiftExchangedCount_Field).Value = OT_GiftExchangedCount
                        .ItemByName(OT_StoredScoreAdded_Field).Value = OT_StoredScoreAdded
                        .ItemByName(OT_StoredScoreDeducted_Field).Value = OT_StoredScoreDeducted
                        .ItemByName(OT_StoredValDeducted_Field).Value = OT_StoredValDeducted
                        .ItemByName(OT_BankIncome_Field).Value = OT_BankIncome
                        .ItemByName(OT_ReplaceMoneyIncome_Field).Value = OT_ReplaceMoneyIncome
                        .ItemByName(OT_OtherIncome_Field).Value = OT_OtherIncome
                        .ItemByName(OT_DeletedOrderCount_Field).Value = OT_DeletedOrderCount
                    Else
                        ' CInt, CSng and CDate throw on DBNull or unconvertible values, so each of
                        ' these columns must hold a usable value when a row is loaded.
                        SummaryID = CInt(.ItemByName(SummaryID_Field).Value)
                        UserID = CInt(.ItemByName(UserID_Field).Value)
                        ShopID = CInt(.ItemByName(ShopID_Field).Value)
                        ' PCName is assigned without a conversion call and relies on implicit
                        ' conversion to String.
                        PCName = .ItemByName(PCName_Field).Value
                        StartTime = CDate(.ItemByName(StartTime_Field).Value)
                        EndTime = CDate(.ItemByName(EndTime_Field).Value)
                        PreviousCash = CSng(.ItemByName(PreviousCash_Field).Value)
                        HandInCash = CSng(.ItemByName(HandInCash_Field).Value)
                        NextCash = CSng(.ItemByName(NextCash_Field).Value)
                        SalesTotalCash = CSng(.ItemByName(SalesTotalCash_Field).Value)
                        StoredValCash = CSng(.ItemByName(StoredValCash_Field).Value)
                        StoredCountCash = CSng(.ItemByName(StoredCountCash_Field).Value)
                        SalesCardCash = CSng(.ItemByName(SalesCardCash_Field).Value)
                        TotalCash = CSng(.ItemByName(TotalCash_Field).Value)
                        OT_NewMemberCount = CInt(.ItemByName(OT_NewMemberCount_Field).Value)
                        OT_CountConsumedCt = CInt(.ItemByName(OT_CountConsumedCt_Field).Value)
                        OT_StoredValAdded = CSng(.ItemByName(OT_StoredValAdded_Field).Value)
                        OT_GiftExchangedCount = CSng(.ItemByName(OT_GiftExchangedCount_Field).Value)
                        OT_StoredScoreAdded = CSng(.ItemByName(OT_StoredScoreAdded_Field).Value)
                        OT_StoredScoreDeducted = CSng(.ItemByName(OT_StoredScoreDeducted_Field).Value)
                        OT_StoredValDeducted = CSng(.ItemByName(OT_StoredValDeducted_Field).Value)
                        OT_BankIncome = CSng(.ItemByName(OT_BankIncome_Field).Value)
                        OT_ReplaceMoneyIncome = CSng(.ItemByName(OT_ReplaceMoneyIncome_Field).Value)
                        OT_OtherIncome = CSng(.ItemByName(OT_OtherIncome_Field).Value)
                        OT_DeletedOrderCount = CInt(.ItemByName(OT_DeletedOrderCount_Field).Value)
                    End If
                End With
            End Sub

            ''' <summary>
            ''' Runs the base generation first, then assigns SummaryID from GetMaxIDExtend only when
            ''' it is below 1, so an ID already set by the caller is kept.
            ''' </summary>
            Public Overrides Sub GenerateValuesForNewRecord()
                MyBase.GenerateValuesForNewRecord()
                If SummaryID < 1 Then SummaryID = Table.GetMaxIDExtend(SummaryID_Field)

            End Sub
            ''' <summary>
            ''' Adds nothing to the base behaviour for modifications; SummaryID is left as it is.
            ''' </summary>
            Public Overrides Sub GenerateValuesForModify()
                MyBase.GenerateValuesForModify()
            End Sub

            ''' <summary>
            ''' These four getters expose the window, shop and user to code that works through
            ''' ISummaryHandInItem.
            ''' </summary>
            Public Function GetEndTime() As Date Implements ISummaryHandInItem.GetEndTime
                Return EndTime
            End Function

            Public Function GetShopID() As Integer Implements ISummaryHandInItem.GetShopID
                Return ShopID
            End Function

            Public Function GetStartTime() As Date Implements ISummaryHandInItem.GetStartTime
                Return StartTime
            End Function

            Public Function GetUserID() As Integer Implements ISummaryHandInItem.GetUserID
                Return UserID
            End Function
            ''' <summary>
            ''' The header-based results share the one cached GetSummaryEnquiry instance; each
            ''' passes it together with its header data and leaves the calculation to the result
            ''' type.
            ''' </summary>
            Public Function I_BankIncome() As TChildResultBase Implements ISummaryHandInItem.I_BankIncome
                Dim oTChildResult As New TBankIncomeResult(GetSummaryEnquiry(), GetSalesOrderHeaderDatas())
                Return oTChildResult
            End Function
            Public Function I_CountConsumedCt() As TChildResultBase Implements ISummaryHandInItem.I_CountConsumedCt
                Dim oTChildResult As New TCountConsumedResult(GetSummaryEnquiry(), GetSalesOrderHeaderDatas())
                Return oTChildResult
            End Function
            Public Function I_NewMemberCount() As TChildResultBase Implements ISummaryHandInItem.I_NewMemberCount
                ' The count is taken first, then the same cached enquiry is passed with it, so the
                ' result holds both the number and the query that produced it.
                Dim MbrCount As Integer = GetMemberCountEnquiry.GetRecordCount
                Dim oTChildResult As New TNewMemberCountResult(GetMemberCountEnquiry(), MbrCount)
                Return oTChildResult
            End Function
            Public Function I_OtherIncome() As TChildResultBase Implements ISummaryHandInItem.I_OtherIncome
                Dim oTChildResult As New TOtherIncomeResult(GetSummaryEnquiry(), GetSalesOrderHeaderDatas())
                Return oTChildResult
            End Function
            Public Function I_ReplaceMoneyIncome() As TChildResultBase Implements ISummaryHandInItem.I_ReplaceMoneyIncome
                Dim oTChildResult As New TReplaceMoneyIncomeResult(GetSummaryEnquiry(), GetSalesOrderHeaderDatas())
                Return oTChildResult
            End Function
            Public Function I_SalesTotalCash() As TChildResultBase Implements ISummaryHandInItem.I_SalesTotalCash
                Dim oTChildResult As New TSalesCashTotalResult(GetSummaryEnquiry(), GetSalesOrderHeaderDatas())
                Return oTChildResult
            End Function
            Public Function I_SalesNormalCash() As TChildResultBase Implements ISummaryHandInItem.I_SalesNormalCash
                Dim oTChildResult As New TSalesNormalCashResult(GetSummaryEnquiry(), GetSalesOrderHeaderDatas())
                Return oTChildResult
            End Function
            Public Function I_SalesCardCash() As TChildResultBase Implements ISummaryHandInItem.I_SalesCardCash
                Dim oTChildResult As New TSalesCardCashResult(GetSummaryEnquiry(), GetSalesOrderHeaderDatas())
                Return oTChildResult
            End Function
            Public Function I_StoredCountCash() As TChildResultBase Implements ISummaryHandInItem.I_StoredCountCash
                Dim oTChildResult As New TStoredCountCashResult(GetSummaryEnquiry(), GetSalesOrderHeaderDatas())
                Return oTChildResult
            End Function
            Public Function I_StoredValCash() As TChildResultBase Implements ISummaryHandInItem.I_StoredValCash
                Dim oTChildResult As New TStoredValCashResult(GetSummaryEnquiry(), GetSalesOrderHeaderDatas())
                Return oTChildResult
            End Function
            ''' <summary>
            ''' The rejected and exchanged cash results use the same header data; neither value has
            ''' a column on this record's table.
            ''' </summary>
            Public Function I_MbrRejectedCash() As TChildResultBase Implements ISummaryHandInItem.I_MbrRejectedCash
                Return New TMbrRejectedCashResult(GetSummaryEnquiry(), GetSalesOrderHeaderDatas())
            End Function
            Public Function I_MbrExchangedCash() As TChildResultBase Implements ISummaryHandInItem.I_MbrExchangedCash
                Return New TMbrExchangedCashResult(GetSummaryEnquiry(), GetSalesOrderHeaderDatas())
            End Function
            Public Function I_StoredScoreAdded() As TChildResultBase Implements ISummaryHandInItem.I_StoredScoreAdded
                ' The amount is read as Double from the enquiry before the result is built; this
                ' method does not write it into the record's Single field OT_StoredScoreAdded.
                Dim ChangedAmount As Double = GetMbrScoreAddedAmountEnquiry.GetScoreChangedAmount
                Dim oTChildResult As New TStoredScoreAddedResult(GetMbrScoreAddedAmountEnquiry(), ChangedAmount)
                Return oTChildResult
            End Function
            Public Function I_StoredScoreDeducted() As TChildResultBase Implements ISummaryHandInItem.I_StoredScoreDeducted
                Dim ChangedAmount As Double = GetMbrScoreDeductedAmountEnquiry.GetScoreChangedAmount
                Dim oTChildResult As New TStoredScoreDeductedResult(GetMbrScoreDeductedAmountEnquiry(), ChangedAmount)
                Return oTChildResult
            End Function
            Public Function I_StoredValAdded() As TChildResultBase Implements ISummaryHandInItem.I_StoredValAdded
                Dim StoredValChangedAmount As Double = GetMbrStoredValAddedAmountEnq.GetStoredValChangedAmount
                Dim oTChildResult As New TStoredValAddedResult(GetMbrStoredValAddedAmountEnq(), StoredValChangedAmount)
                Return oTChildResult
            End Function
            Public Function I_StoredValDeducted() As TChildResultBase Implements ISummaryHandInItem.I_StoredValDeducted
                Dim StoredValChangedAmount As Double = GetMbrStoredValDeductedAmountEnq.GetStoredValChangedAmount
                Dim oTChildResult As New TStoredValDeductedResult(GetMbrStoredValDeductedAmountEnq(), StoredValChangedAmount)
                Return oTChildResult
            End Function
            Public Function I_DeletedOrderCount() As TChildResultBase Implements ISummaryHandInItem.I_DeletedOrderCount
                ' Counts rows matched by the sales-undo enquiry within the window, using the user
                ' and shop filter.
                Dim OrderCount As Integer = GetSalesUndoCountEnquiry.GetRecordCount()
                Dim oTChildResult As New TDeletedOrderCountResult(GetSalesUndoCountEnquiry(), OrderCount)
                Return oTChildResult
            End Function
            Public Function I_GiftExchangedCount() As TChildResultBase Implements ISummaryHandInItem.I_GiftExchangedCount
                ' The count comes back as an Integer, while OT_GiftExchangedCount on the record is
                ' Single; here the value only goes into the result object.
                Dim IGiftExchangedCount As Integer = GetGiftExgGiftCountEnquiry.GetRecordCount()
                Dim oTChildResult As New TGiftExchangedCountResult(GetGiftExgGiftCountEnquiry(), IGiftExchangedCount)

                Return oTChildResult
            End Function
        End Class

    End Class
End Namespace
