' Defines a table of per-order worker lines that hold commission amounts, the commission rule used
' and performance figures, together with its record class. The table is built around one sales
' order header record: that header's OrderID filters select-all queries, limits the owner delete,
' and is reported as every record's OrderID. Records copy values to and from the table's field
' definitions in SyncWithFields, and get their StoredID, dates, year, month and shop in
' GenerateValuesForNewRecord. PutToRecycle soft-deletes a record by setting DeleteFlag.
' SetLineNumbers can number the loaded rows beforehand, and new-record generation keeps those
' preset IDs.
Imports VIPCardLibrary.HumanResources.HumanResourceBase

Imports VIPCardLibrary.COrderProductDetailTbl


Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.SKillConfig
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Enums


Namespace HumanResources
Public Class CWorkerStoredValHistoryTbl
    Inherits TVIPCardTable


    ''' <summary>
    ''' Order header that scopes this table, set once by the constructor and passed on by NewTable.
    ''' OrderID, OnEmptyByOwnerSQL and OnGetWhereSegment_SelectAll read its OrderID without a
    ''' Nothing check, so they need it set; only GenerateValuesForNewRecord allows Nothing.
    ''' </summary>
    Protected m_SalesOrderHeaderRecord As VIPCardLibrary.Sales.Order.CSalesOrderHeaderTbl.CSalesOrderHeaderRecord = Nothing


    Public ReadOnly Property SalesOrderHeaderRecord() As VIPCardLibrary.Sales.Order.CSalesOrderHeaderTbl.CSalesOrderHeaderRecord
        Get
            Return m_SalesOrderHeaderRecord
        End Get
    End Property

   
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oSalesOrderHeaderRecord As VIPCardLibrary.Sales.Order.CSalesOrderHeaderTbl.CSalesOrderHeaderRecord)
        MyBase.New(oApp, "Human_EmployeeStoredValHistory")
        TableText = "储值，储积分记录表"

        m_SalesOrderHeaderRecord = oSalesOrderHeaderRecord

        With Me.Fields

            Dim oField As TField

            ' Paired with OrderID in the key, so StoredID only has to be unique within one order.
            oField = .AddNumericField("StoredID", "StoredID", MyNumericDataType.SmallInt, 0, 0)
            oField.IsPrimaryKey = True
            oField.ShowInGrid = False

            oField = .AddNumericField("WorkerID", "WorkerID", MyNumericDataType.SmallInt, 0, 0) '员工ID
            oField.IsAllowNull = False
            oField.ShowInGrid = False
            ' MinLtd of 1 puts a zero WorkerID below the field's minimum.
            oField.MinLtd.Value = 1

            oField = .AddNumericField("OrderID", "OrderID", MyNumericDataType.Int, 0, 0) '订单ID
            ' Lines are numbered per order: the key is (OrderID, StoredID).
            oField.IsPrimaryKey = True
            oField.IsAllowNull = False
            oField.MinLtd.Value = 1


            oField = .AddNumericField("ShopID", "店面", MyNumericDataType.SmallInt, 0, 0) '店面
            oField.IsAllowNull = False


            oField = .AddDateTimeField("StoredDate", "发生日期", False) '增加的日期
            oField.TextFormat = "yyyy-MM-dd HH:mm"

            oField = .AddNumericField("YearID", "年份", MyNumericDataType.SmallInt, 0, 0)
            oField.ShowInGrid = False

            oField = .AddNumericField("MonthID", "月份", MyNumericDataType.TinyInt, 0, 0)
            oField.ShowInGrid = False

            oField = .AddNumericField("MentionMoney", "提成金额", MyNumericDataType.Money, 0, 0)
            oField.ShowInGrid = False

            oField = .AddNumericField("ReasonID", "ReasonID", MyNumericDataType.TinyInt, 0, 0)

            oField = .AddNumericField("LineAmountDiscount", "业绩", MyNumericDataType.Money, 0, 0)

            oField = .AddNumericField("ProductID", "消费项目", MyNumericDataType.SmallInt, 0, 0) '消费项目ID

            oField = .AddNumericField("CashMentionType", "提成值类型", MyNumericDataType.TinyInt, 0, 0) '提成类别
            ' Stored as 0 for a percentage and 1 for an amount in yuan.
            oField.ComboBoxFillItems.Add(0, "%", "")
            oField.ComboBoxFillItems.Add(1, "元", "")

            oField = .AddNumericField("CashMentionValue", "提成值", MyNumericDataType.Money, 0, 0)

            oField = .AddNumericField("PointedMentionMoney", "指定提成金额", MyNumericDataType.Money, 0, 0)

            oField = .AddNumericField("NonPointedMentionMoney", "非指定提成金额", MyNumericDataType.Money, 0, 0)

            oField = .AddTextField("MentionNote", "提成备注", 35)

            oField = .AddNumericField("SalesWorkerPointed", "是否指定", MyNumericDataType.TinyInt, 0, 0) '销售点钟
            ' Yes/No flag for whether the sales worker was specifically requested.
            oField.ComboBoxFillItems.Add(lbeYesNo.否, "否", "")
            oField.ComboBoxFillItems.Add(lbeYesNo.是, "是", "")
            oField.ShowInGrid = False

            
        End With


    End Sub

#Region "种类调用的方法"

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean

    End Function

    Protected Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase
        ' Factory hook, so rows created by the base table are CWorkerStoredValHistoryRecord
        ' instances bound to this table.
        Return New CWorkerStoredValHistoryRecord(Me)
    End Function

    Public Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
        ' The copy shares the same header record, so it stays limited to the same order.
        Return New CWorkerStoredValHistoryTbl(Me.App, SalesOrderHeaderRecord)

    End Function

    Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String

        ' Deletes only this register's lines for the bound order; RegisterID 5 and OrderID 120
        ' give "... where RegisterID=5 and OrderID=120" after DeleteHead.
        Return oApp.DB.DeleteHead() & Me.TableName & " where RegisterID=" & Me.RegisterID & " and OrderID=" & SalesOrderHeaderRecord.OrderID

    End Function

    Public Overrides Function OnGetWhereSegment_SelectAll() As String

        Dim sSQL As String = "OrderID=" & SalesOrderHeaderRecord.OrderID
        ' ANDs the base filter with the order filter, so loading all rows loads only the lines of
        ' the bound order.
        Return Me.MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), sSQL)

    End Function

    ''' <summary>
    ''' Numbers rows in their current order; three rows get StoredID 1, 2 and 3, which
    ''' GenerateValuesForNewRecord then keeps because they are not below 1.
    ''' </summary>
    Public Sub SetLineNumbers()
        Dim oRec As CWorkerStoredValHistoryRecord
        For i As Integer = 0 To Rows.UBound
            oRec = Rows(i)

            oRec.StoredID = i + 1

        Next
    End Sub


#End Region

#Region "Rec"

    Public Class CWorkerStoredValHistoryRecord
        Inherits TVIPCardRecord

        Public StoredID As Integer
        Public WorkerID As Integer
        ''' <summary>
        ''' Not stored per record; every record reports the owning table's header OrderID, so
        ''' records of one table can't hold different orders.
        ''' </summary>
        Public ReadOnly Property OrderID() As Long
            Get
                Return Me.Table.SalesOrderHeaderRecord.OrderID
            End Get
        End Property

        '2010-10-06
        Public ShopID As Integer

        Public StoredDate As Date = CFormat.ZeroDate() '操作发生的时间
        Public YearID As Integer '年份ID，用冗余，增加ID的可用性
        Public MonthID As Byte  '月份ID,用冗余，增加ID的可用性
        Public MentionMoney As Single '提成金额
        Public ReasonID As Byte '提成原因
        Public LineAmountDiscount As Single   '业绩
        Public ProductID As Integer  '消费项目ID
        Public CashMentionType As lbeMentionValueType = lbeMentionValueType.ByPercent '提成类别(金额或者百分比)
        Public CashMentionValue As Single '提成值


        Public PointedMentionMoney As Single
        Public NonPointedMentionMoney As Single
        Public MentionNote As String = "" '提成备注
        Public SalesWorkerPointed As VIPCardLibrary.Enums.lbeYesNo = VIPCardLibrary.Enums.lbeYesNo.否 '销售是否点钟


        ''' <summary>
        ''' Re-types the base m_Table as this table class so record code can reach
        ''' SalesOrderHeaderRecord.
        ''' </summary>
        Public Shadows ReadOnly Property Table() As CWorkerStoredValHistoryTbl
            Get
                Return m_Table
            End Get
        End Property

        Public Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase)


            MyBase.New(oTable)

        End Sub

        ''' <summary>
        ''' True pushes record values into the table's fields; False pulls them back. OrderID is
        ''' only pushed because it is derived from the header. Enum and Byte members take the field
        ''' Value by implicit conversion, so a stored value outside their range fails here.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)

            With Me.Table.Fields

                If bRecordToField Then
                    .Item("StoredID").Value = Me.StoredID
                    .Item("WorkerID").Value = Me.WorkerID
                    .Item("OrderID").Value = Me.OrderID
                    .Item("ShopID").Value = Me.ShopID
                    .Item("StoredDate").Value = Me.StoredDate

                    .Item("YearID").Value = Me.YearID
                    .Item("MonthID").Value = Me.MonthID
                    .Item("MentionMoney").Value = Me.MentionMoney
                    .Item("ReasonID").Value = Me.ReasonID
                    .Item("LineAmountDiscount").Value = Me.LineAmountDiscount
                    .Item("ProductID").Value = Me.ProductID
                    .Item("CashMentionType").Value = Me.CashMentionType
                    .Item("CashMentionValue").Value = Me.CashMentionValue

                    .Item("PointedMentionMoney").Value = Me.PointedMentionMoney
                    .Item("NonPointedMentionMoney").Value = Me.NonPointedMentionMoney
                    .Item("MentionNote").Value = Me.MentionNote
                    .Item("SalesWorkerPointed").Value = Me.SalesWorkerPointed

                Else


                    Me.StoredID = .Item("StoredID").Value
                    Me.WorkerID = .Item("WorkerID").Value
                    Me.ShopID = .Item("ShopID").Value
                    Me.StoredDate = .Item("StoredDate").Value

                    Me.YearID = .Item("YearID").Value
                    Me.MonthID = .Item("MonthID").Value
                    Me.MentionMoney = .Item("MentionMoney").Value
                    Me.ReasonID = .Item("ReasonID").Value
                    Me.LineAmountDiscount = .Item("LineAmountDiscount").Value
                    Me.ProductID = .Item("ProductID").Value
                    Me.CashMentionType = .Item("CashMentionType").Value
                    Me.CashMentionValue = .Item("CashMentionValue").Value

                    Me.PointedMentionMoney = .Item("PointedMentionMoney").Value
                    Me.NonPointedMentionMoney = .Item("NonPointedMentionMoney").Value
                    Me.MentionNote = .Item("MentionNote").Value
                    Me.SalesWorkerPointed = .Item("SalesWorkerPointed").Value


                End If
            End With

        End Sub


        ''' <summary>
        ''' Runs the base defaults first, then fills the values that depend on this table and its
        ''' order.
        ''' </summary>
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()

            '确定ID

            Select Case DB.ProviderType
                ' Both provider branches do the same thing: an ID below 1 is replaced by
                ' GetMaxIDExtend, while an ID already set, such as one from SetLineNumbers, is
                ' left alone.
                Case lbDataAccessHelper.lbnDB.lbeProviderType.Access, lbDataAccessHelper.lbnDB.lbeProviderType.SQL


                    If Me.StoredID < 1 Then
                        Me.StoredID = Me.Table.GetMaxIDExtend("StoredID")
                    End If

                Case Else

                    If Me.StoredID < 1 Then
                        Me.StoredID = Me.Table.GetMaxIDExtend("StoredID")
                    End If


            End Select

            ' Dates the line by its order when a header exists, otherwise by the current clock
            ' time.
            If Not Table.SalesOrderHeaderRecord Is Nothing Then
                StoredDate = Table.SalesOrderHeaderRecord.OrderDate
            Else
                StoredDate = Now

            End If

            ' YearID and MonthID are copied from StoredDate so they always agree with it; MonthID
            ' holds 1 to 12, which fits the TinyInt field.
            YearID = StoredDate.Year
            MonthID = StoredDate.Month

            Me.ShopID = App.OpShopID

            ' Insert and modify dates follow StoredDate, so with a header they carry the order
            ' date, not the time of saving.
            Me.Insert_Date = Me.StoredDate
            Me.Modify_Date = Me.StoredDate

        End Sub

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub

        ''' <summary>
        ''' Soft delete: the row stays in the table with DeleteFlag=1 and a fresh Modify_Date. True
        ''' means no database errors were left after the update; False also comes back without
        ''' touching the database when CanDelete refuses.
        ''' </summary>
        Public Overrides Function PutToRecycle() As Boolean


            ' Fields must hold this record's values first, because GetWhereSegment builds the
            ' update's where clause from the fields.
            Me.SetValuesToFields()

            If Me.CanDelete Then

                With Me.Table

                    Dim sSQL As String
                    Dim sModifyDateText As String
                    sModifyDateText = DB.AddC(Now)

                    sSQL = .DB.UpdateHead() & " " & Me.Table.TableName & " set DeleteFlag=1,Modify_Date=" & sModifyDateText & TTableBase.ValidatedWhere(Me.Table.GetWhereSegment(""))
                    .DB.ExecSql(sSQL)
                    .DB.DisplayErrorMsgIfExist()
                    Return .DB.Errors.Count < 1
                End With

            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Adds no checks of its own; returning Nothing reports no error from this override.
        ''' </summary>
        Protected Overrides Function OnValidated() As lbDataAccessHelper.lbnDataAccess.CError
            Return Nothing
        End Function

    End Class

#End Region


End Class
End Namespace
