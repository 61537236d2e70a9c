Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales
''' <summary>
''' 理财投资记录 (Sales_MemberInvestHistory): one deposit of a member, with the terms copied from
''' its rule when it was made, and the closing (date, amount, interest, worker) once it is settled.
''' </summary>
Public Class CMemberInvestHistoryTbl
    Inherits TVIPCardTable

    ''' <summary>
    ''' The ID columns and PeriodOp are hidden from the grid. PeriodOp gets no combo items here. The
    ''' date fields show only the date part. Completed is a 0/1 flag shown as "否"/"是".
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sales_MemberInvestHistory")
        TableText = "理财投资记录"
        With Fields
            Dim oField As TField
            oField = .AddNumericField("InvestID", "InvestID", MyNumericDataType.Integer, 0, 0)
            oField.IsPrimaryKey = True
            oField.ShowInGrid = False
            oField = .AddNumericField("MemberID", "MemberID", MyNumericDataType.Integer, 0, 0)
            oField.ShowInGrid = False
            oField = .AddNumericField("OrderID", "OrderID", MyNumericDataType.Int64, 0, 0)
            oField.ShowInGrid = False
            oField = .AddNumericField("ShopID", "店面", MyNumericDataType.Integer, 0, 0)
            oField = .AddDateTimeField("InvestDate", "投资日期", False)
            oField.TextFormat = "yyyy-MM-dd"
            oField = .AddNumericField("InvestRuleID", "InvestRuleID", MyNumericDataType.Integer, 0, 0)
            oField.ShowInGrid = False
            oField = .AddTextField("RuleName", "投资规则", 50)
            oField = .AddNumericField("InvestPeriod", "期限", MyNumericDataType.Int16, 0, 0)
            oField = .AddNumericField("PeriodType", "期限单位", MyNumericDataType.Byte, 0, 0)
            ' One combo item is added for each value of lbeInvestPeriodType, and its text is the
            ' enum name itself.
            For Each e As lbeInvestPeriodType In [Enum].GetValues(GetType(lbeInvestPeriodType))
                oField.ComboBoxFillItems.Add(e, e.ToString())
            Next
            oField = .AddNumericField("PeriodOp", "计息方式", MyNumericDataType.Byte, 0, 0)
            oField.ShowInGrid = False
            oField = .AddNumericField("InterestRate", "利率(%)", MyNumericDataType.Single, 0, 0)
            oField = .AddNumericField("StoredValueAmount", "投资金额", MyNumericDataType.Money, 0, 0)
            oField = .AddDateTimeField("DueDate", "到期日期", False)
            oField.TextFormat = "yyyy-MM-dd"
            oField = .AddNumericField("Completed", "已结算", MyNumericDataType.Byte, 0, 0)
            oField.ComboBoxFillItems.Add(0, "否")
            oField.ComboBoxFillItems.Add(1, "是")
            oField = .AddNumericField("ClosedOrderID", "ClosedOrderID", MyNumericDataType.Int64, 0, 0)
            oField.ShowInGrid = False
            oField = .AddDateTimeField("ClosedDate", "结算日期", False)
            oField.TextFormat = "yyyy-MM-dd"
            oField = .AddNumericField("ClosedAmount", "结算金额", MyNumericDataType.Money, 0, 0)
            oField = .AddNumericField("InterestAmount", "利息", MyNumericDataType.Money, 0, 0)
            oField = .AddNumericField("ClosedWorkerID", "结算员工", MyNumericDataType.Integer, 0, 0)
            oField.ShowInGrid = False
            oField = .AddTextField("ClosedReasonNote", "结算说明", 100)
        End With
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CMemberInvestHistoryRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CMemberInvestHistoryTbl(App)
    End Function

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
    End Function

    Public Overrides Function GetRecycleFieldList() As String
        ' Unlike the grade table, each added column here carries FdPrefix.
        Return MyBase.GetRecycleFieldList() & "," & FdPrefix & "InvestID," & FdPrefix & "RuleName," & FdPrefix & "StoredValueAmount"
    End Function

    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        ' Newest deposits come first, by descending InvestID.
        Return FdPrefix & "InvestID desc"
    End Function

    Public Class CMemberInvestHistoryRecord
        Inherits TVIPCardRecord

        Public InvestID As Integer = 0
        Public MemberID As Integer = 0
        Public OrderID As Long = 0
        Public ShopID As Integer = 0
        ''' <summary>
        ''' The three dates stay at CFormat.ZeroDate until set. CopyFrom and CalcInterest both
        ''' depend on that value.
        ''' </summary>
        Public InvestDate As Date = CFormat.ZeroDate
        Public InvestRuleID As Integer = 0
        Public RuleName As String = ""
        Public InvestPeriod As Short = 0
        Public PeriodType As lbeInvestPeriodType = lbeInvestPeriodType.天
        Public PeriodOp As lbeInvestPeriodOp = lbeInvestPeriodOp.等于
        Public InterestRate As Single = 0
        Public StoredValueAmount As Single = 0
        Public DueDate As Date = CFormat.ZeroDate
        ''' <summary>
        ''' Completed, the ClosedOrderID and the closing date, amounts and worker all stay at zero
        ''' values until the deposit is settled.
        ''' </summary>
        Public Completed As Byte = 0
        Public ClosedOrderID As Long = 0
        Public ClosedDate As Date = CFormat.ZeroDate
        Public ClosedAmount As Single = 0
        Public InterestAmount As Single = 0
        Public ClosedWorkerID As Integer = 0
        Public ClosedReasonNote As String = ""

        ''' <summary>
        ''' These order records are held only in memory and are never synced. pTakeOrderIDs copies
        ''' their OrderID values when the deposit is saved.
        ''' </summary>
        Private m_OrderHeaderRecord As Order.CSalesOrderHeaderTbl.CSalesOrderHeaderRecord = Nothing
        Private m_ClosedOrderHeaderRecord As Order.CSalesOrderHeaderTbl.CSalesOrderHeaderRecord = Nothing

        Public Sub New(ByVal oTable As CMemberInvestHistoryTbl)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' Ties the deposit to the order that takes the money. The deposit gets its InvestID, date
        ''' and shop at once; the OrderID is taken when the deposit is saved after its order.
        ''' </summary>
        Public Sub AttachOrderHeaderRecord(ByVal oSalesOrderHeaderRecord As Order.CSalesOrderHeaderTbl.CSalesOrderHeaderRecord)
            m_OrderHeaderRecord = oSalesOrderHeaderRecord
            ' The ID is taken at once with GetMaxIDExtend, so the deposit has it before saving.
            ' GenerateValuesForNewRecord then keeps it, because it is already 1 or more.
            If InvestID < 1 Then InvestID = Table.GetMaxIDExtend("InvestID")
            ' The date is reset to Now, time included. Calling this after CopyFrom leaves DueDate
            ' based on the earlier date.
            InvestDate = Now
            ShopID = App.OpShopID
            MemberID = oSalesOrderHeaderRecord.MemberID
        End Sub

        ''' <summary>
        ''' Ties the deposit to the order that pays it out; its OrderID is taken when saved.
        ''' </summary>
        Public Sub AttachClosedOrderHeaderRecord(ByVal oSalesOrderHeaderRecord As Order.CSalesOrderHeaderTbl.CSalesOrderHeaderRecord)
            ' Only the reference is stored. ClosedOrderID is filled in by pTakeOrderIDs at the
            ' next save, whether new or modify.
            m_ClosedOrderHeaderRecord = oSalesOrderHeaderRecord
        End Sub

        ''' <summary>
        ''' Takes the rule's terms; the due date follows from the deposit date.
        ''' </summary>
        Public Overloads Sub CopyFrom(ByVal oRule As CMemberInvestRuleTbl.CMemberInvestRuleRecord)
            ' Copying the terms means later edits to the rule do not change deposits already made.
            InvestRuleID = oRule.InvestRuleID
            RuleName = oRule.RuleName
            InvestPeriod = oRule.InvestPeriod
            PeriodType = oRule.PeriodType
            PeriodOp = oRule.PeriodOp
            InterestRate = oRule.InterestRate
            ' A deposit with no date yet, still at the zero date, is dated Now so that a due date
            ' can be computed.
            If InvestDate <= CFormat.MinValidedDate Then InvestDate = Now
            ' The time part of InvestDate is dropped before the term is added. For example,
            ' InvestPeriod 12 with PeriodType 月 gives the same day a year later. When a month is
            ' added, DateAdd moves a month-end day to the last valid day of the target month.
            DueDate = DateAdd(pInterval(), InvestPeriod, CFormat.FormatDate(InvestDate))
        End Sub

        Private Function pInterval() As DateInterval
            ' 月 maps to months and 年 to years. Any other value, 天 included, counts in days.
            Select Case PeriodType
                Case lbeInvestPeriodType.月 : Return DateInterval.Month
                Case lbeInvestPeriodType.年 : Return DateInterval.Year
                Case Else : Return DateInterval.Day
            End Select
        End Function

        ''' <summary>
        ''' Interest for the time held up to ClosedDate, in whole days/months/years: the full
        ''' InterestRate of StoredValueAmount once the term is reached; before that nothing under
        ''' PeriodOp 等于, the held share of it under 小于. Example: 10000 at 6% for 12 months, closed
        ''' after 6 months under 小于, gives 300.
        ''' </summary>
        Public Sub CalcInterest()
            ' For months and years, DateDiff counts calendar month or year changes and ignores the
            ' day. ClosedDate must be set before this call. If it is still the zero date, nHeld
            ' comes out negative.
            Dim nHeld As Long = DateDiff(pInterval(), CFormat.FormatDate(InvestDate), CFormat.FormatDate(ClosedDate))
            Dim fShare As Double
            ' A term of 0 or less always pays the full rate, however long the deposit was held.
            If InvestPeriod <= 0 OrElse nHeld >= InvestPeriod Then
                fShare = 1
            ElseIf PeriodOp = lbeInvestPeriodOp.小于 AndAlso nHeld > 0 Then
                ' For example, 5000 at 4% for 360 days, closed after 90 days under 小于, gives a
                ' share of 0.25 and interest of 50. A negative nHeld, as with an unset ClosedDate,
                ' falls to the next branch and pays 0.
                fShare = nHeld / InvestPeriod
            Else
                fShare = 0
            End If
            ' Math.Round rounds to 2 decimals. By default it rounds midpoints to the even digit.
            InterestAmount = Math.Round(StoredValueAmount * InterestRate / 100 * fShare, 2)
        End Sub

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            ' Copies all twenty members to their fields when bRecordToField is True, and back when
            ' False. The attached order records are not part of the sync.
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("InvestID").Value = InvestID
                    .Item("MemberID").Value = MemberID
                    .Item("OrderID").Value = OrderID
                    .Item("ShopID").Value = ShopID
                    .Item("InvestDate").Value = InvestDate
                    .Item("InvestRuleID").Value = InvestRuleID
                    .Item("RuleName").Value = RuleName
                    .Item("InvestPeriod").Value = InvestPeriod
                    .Item("PeriodType").Value = PeriodType
                    .Item("PeriodOp").Value = PeriodOp
                    .Item("InterestRate").Value = InterestRate
                    .Item("StoredValueAmount").Value = StoredValueAmount
                    .Item("DueDate").Value = DueDate
                    .Item("Completed").Value = Completed
                    .Item("ClosedOrderID").Value = ClosedOrderID
                    .Item("ClosedDate").Value = ClosedDate
                    .Item("ClosedAmount").Value = ClosedAmount
                    .Item("InterestAmount").Value = InterestAmount
                    .Item("ClosedWorkerID").Value = ClosedWorkerID
                    .Item("ClosedReasonNote").Value = ClosedReasonNote
                Else
                    InvestID = .Item("InvestID").Value
                    MemberID = .Item("MemberID").Value
                    OrderID = .Item("OrderID").Value
                    ShopID = .Item("ShopID").Value
                    InvestDate = .Item("InvestDate").Value
                    InvestRuleID = .Item("InvestRuleID").Value
                    RuleName = .Item("RuleName").Value
                    InvestPeriod = .Item("InvestPeriod").Value
                    PeriodType = .Item("PeriodType").Value
                    PeriodOp = .Item("PeriodOp").Value
                    InterestRate = .Item("InterestRate").Value
                    StoredValueAmount = .Item("StoredValueAmount").Value
                    DueDate = .Item("DueDate").Value
                    Completed = .Item("Completed").Value
                    ClosedOrderID = .Item("ClosedOrderID").Value
                    ClosedDate = .Item("ClosedDate").Value
                    ClosedAmount = .Item("ClosedAmount").Value
                    InterestAmount = .Item("InterestAmount").Value
                    ClosedWorkerID = .Item("ClosedWorkerID").Value
                    ClosedReasonNote = .Item("ClosedReasonNote").Value
                End If
            End With
        End Sub

        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' An ID already taken by AttachOrderHeaderRecord is kept.
            If InvestID < 1 Then InvestID = Table.GetMaxIDExtend("InvestID")
            pTakeOrderIDs()
        End Sub

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
            ' Saving a modify also pulls the order IDs. A deposit closed later and saved as a
            ' change therefore gets its ClosedOrderID.
            pTakeOrderIDs()
        End Sub

        ''' <summary>
        ''' Each ID is overwritten only when its order is attached. Otherwise the loaded value
        ''' stays.
        ''' </summary>
        Private Sub pTakeOrderIDs()
            If Not m_OrderHeaderRecord Is Nothing Then OrderID = m_OrderHeaderRecord.OrderID
            If Not m_ClosedOrderHeaderRecord Is Nothing Then ClosedOrderID = m_ClosedOrderHeaderRecord.OrderID
        End Sub
    End Class
End Class
End Namespace
