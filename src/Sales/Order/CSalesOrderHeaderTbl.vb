' Defines the table object for sales order headers and its nested record type: the constructor
' registers each column with its caption, grid visibility and combo items, and relabels some
' captions by order type, while the record class holds the same columns as fields and copies them
' both ways in SyncWithFields. The order type, or list of types, given at construction shapes the
' WHERE clause built for listings and counts, so one class can show a single kind of ticket or a
' mix. A record reaches its detail lines through OrderDetailTbl, which makes the record the
' table's current record and lazily creates one child detail table; CalcTotal and
' CalcTotalAmountRejected then sum those lines into the header totals. New records get ID, number,
' dates and shop in GenerateValuesForNewRecord, and removal is a soft delete that sets DeleteFlag
' once CanDelete has ruled out protected order types.
Imports System.Data.OleDb

Imports lbDataAccessHelper.lbnDB
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Imports VIPCardLibrary.Enums

Namespace Sales.Order
    Public Class CSalesOrderHeaderTbl
        Inherits TWithShopMainTbl
        '基本数据
        Protected m_OrderType As lbeSalesOrderType = lbeSalesOrderType.销售单
        ''' <summary>
        ''' Typed view of the base CurRecord, so callers get the header record class without
        ''' casting.
        ''' </summary>
        Public Overloads Property CurOrderHeaderRecord() As CSalesOrderHeaderRecord
            Get
                Return Me.CurRecord
            End Get
            Set(ByVal Value As CSalesOrderHeaderRecord)
                Me.CurRecord = Value
            End Set
        End Property

        ''' <summary>
        ''' Child table of detail lines, created on first use by the OrderDetailTbl property and
        ''' then reused for the life of this table.
        ''' </summary>
        Protected m_OrderDetailTbl As CSalesOrderDetailTbl = Nothing

        ''' <summary>
        ''' Full list of types passed to the public constructor; only read when m_HasOrderTypeArray
        ''' is True.
        ''' </summary>
        Private m_OrderTypeArray() As lbeSalesOrderType = Nothing
        ''' <summary>
        ''' True only when the public ParamArray constructor ran; otherwise the WHERE clause falls
        ''' back to the single m_OrderType.
        ''' </summary>
        Private m_HasOrderTypeArray As Boolean = False

        Public ReadOnly Property OrderType() As lbeSalesOrderType
            Get
                Return m_OrderType
            End Get
        End Property
        ''' <summary>
        ''' The ParamArray must hold at least one type, because element 0 is read to pick captions
        ''' and the main type; an empty call fails with an index error before any field exists. The
        ''' whole array is kept afterwards so listings can filter on every listed type.
        ''' </summary>
        Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal bFillComboBoxItems As Boolean, ByVal ParamArray eOrderTypeArray() As lbeSalesOrderType)
            Me.New(oApp, "Sales_SalesOrderHeader", bFillComboBoxItems, eOrderTypeArray(0))
            Me.m_OrderType = eOrderTypeArray(0)
            Me.m_HasOrderTypeArray = True
            Me.m_OrderTypeArray = eOrderTypeArray
        End Sub
        ''' <summary>
        ''' Builds the column list in a fixed order; pFormatSpecialFields and the final NewRecord
        ''' call both need every field to exist, so they run last.
        ''' </summary>
        Protected Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String, ByVal bFillComboBoxItems As Boolean, ByVal eOrderType As lbeSalesOrderType)
            MyBase.New(oApp, sTableName, bFillComboBoxItems)
            Me.m_OrderType = eOrderType
            Me.TableText = "销售订单"
            With Fields
                Dim oField As TField
                '基本数据
                oField = .AddNumericField("OrderID", "OrderID", MyNumericDataType.Integer)
                ' OrderID is the only column marked as primary key.
                oField.IsPrimaryKey = True
                oField.ShowInGrid = False
                oField = .AddNumericField("YearID", "YearID", MyNumericDataType.Integer)
                oField.ShowInGrid = False
                oField = .AddNumericField("MonthID", "MonthID", MyNumericDataType.Tinyint)
                oField.ShowInGrid = False

                oField = .AddNumericField("OrderNumber", "订单号", MyNumericDataType.BigInteger)
                ' Only the stored-times order type gets its own number caption; every other type
                ' shares the sales-number caption.
                Select Case Me.m_OrderType
                    Case lbeSalesOrderType.储次单
                        oField.Text = "充次单号"
                    Case Else
                        oField.Text = "销售单号"
                End Select

                oField = .AddNumericField("OrderType", "订单类型", MyNumericDataType.Tinyint)
                ' Combo items for the order type come from the application's shared enum list, so
                ' grids show the type's text rather than its number.
                oField.ComboBoxFillItems.AddFrom(oApp.ObjectManager.EnumComboItems.OrderTypeItems, True)

                oField = .AddNumericField("ShopID", "店面名称", MyNumericDataType.Integer)
                oField.ShowInGrid = False

                oField = .AddNumericField("ShopOwnerUserID", "ShopOwnerUserID", MyNumericDataType.Integer)
                oField.ShowInGrid = False

                oField = .AddNumericField("MemberID", "会员编号", MyNumericDataType.Integer)
                oField.ShowInGrid = False
                oField = .AddTextField("CardNo", "会员卡号", 35)
                ' CardNo, MemberName and MemberGradeID are link-only fields; the record class has
                ' no members for them and SyncWithFields never copies them.
                oField.FieldCategory = lbeFieldCategory.JustLink
                oField = .AddTextField("MemberName", "会员姓名", 20)
                oField.FieldCategory = lbeFieldCategory.JustLink
                oField = .AddNumericField("MemberGradeID", "会员级别", MyNumericDataType.Integer)
                oField.FieldCategory = lbeFieldCategory.JustLink

                oField = .AddDateTimeField("OrderDate", "销售日期", False)
                oField.TextFormat = "yyyy-MM-dd HH:mm"
                oField = .AddDateTimeField("DueDate", "过期日期", False)
                oField.ShowInGrid = False
                oField = .AddDateTimeField("ShipDate", "走货日期货", False)
                oField.ShowInGrid = False
                oField = .AddNumericField("OrderStatus", "订单状态", MyNumericDataType.Tinyint)
                ' Only the three status codes 0, 1 and 6 get captions; any other stored value has
                ' no combo text.
                oField.ComboBoxFillItems.Add(0, "创建")
                oField.ComboBoxFillItems.Add(1, "走货中")
                oField.ComboBoxFillItems.Add(6, "完成")

                oField = .AddNumericField("OrderDiscountFactor", "OrderDiscountFactor", MyNumericDataType.Decimal)
                oField.ShowInGrid = False
                oField = .AddNumericField("OrderScoreFactor", "OrderScoreFactor", MyNumericDataType.Decimal)
                oField.ShowInGrid = False
                oField = .AddNumericField("OrderSysScoreFactor", "OrderSysScoreFactor", MyNumericDataType.Decimal)
                oField.ShowInGrid = False

                oField = .AddNumericField("TotalQtyOrdered", "销售数量", MyNumericDataType.Decimal)
                oField = .AddNumericField("TotalQtyRejected", "TotalQtyRejected", MyNumericDataType.Decimal)
                oField.ShowInGrid = False

                oField = .AddNumericField("TotalAmount", "折前金额", MyNumericDataType.Decimal)
                oField.ShowInGrid = False
                oField = .AddNumericField("TotalAmountDiscount", "折后金额", MyNumericDataType.Decimal)
                oField = .AddNumericField("TotalAmountRejected", "TotalAmountRejected", MyNumericDataType.Decimal)
                oField.ShowInGrid = False

                oField = .AddNumericField("TaxAmt", "税费", MyNumericDataType.Decimal)
                oField.ShowInGrid = False
                oField = .AddNumericField("Freight", "运费", MyNumericDataType.Decimal)
                oField.ShowInGrid = False

                oField = .AddNumericField("StoredValueAmount", "获得储值", MyNumericDataType.Decimal)
                oField = .AddNumericField("StoredScoreQty", "获得积分", MyNumericDataType.Decimal)
                oField.TextFormat = "0"
                oField = .AddNumericField("StoredSysScoreQty", "系统积分", MyNumericDataType.Decimal)
                oField.ShowInGrid = False

                oField = .AddNumericField("RefOrderNumber", "退货单号", MyNumericDataType.BigInteger)
                oField.ShowInGrid = False
                oField = .AddTextField("OrderNote", "订单备注", 35)
                oField.ShowInGrid = False
                oField = .AddNumericField("SalesWorkerID", "销售员", MyNumericDataType.Integer)
                oField.ShowInGrid = False

                ' The worker list needs an extra table and query, so it is loaded only when the
                ' caller asked for combo items; otherwise SalesWorkerID shows raw IDs.
                If bFillComboBoxItems Then
                    Dim oWorkerTbl As New VIPCardLibrary.HumanResources.CWorkerTbl(oApp, False, oApp.CurrentUser, True)
                    oField.ComboBoxFillItems.AddFrom(oWorkerTbl.SalesWorkerIDComboBoxFillItems(True), True)
                End If

                oField = .AddNumericField("Payment_StoredVal", "储值支付", MyNumericDataType.Decimal)
                oField = .AddNumericField("Payment_Cash", "现金支付", MyNumericDataType.Decimal)
                oField = .AddNumericField("Payment_BankCard", "银行卡支付", MyNumericDataType.Decimal)
                oField = .AddNumericField("Payment_ReplaceMoney", "代金券支付", MyNumericDataType.Decimal)
                oField = .AddNumericField("Payment_Other", "其他支付", MyNumericDataType.Decimal)
                oField = .AddNumericField("MentionMoney", "MentionMoney", MyNumericDataType.Decimal)
                oField.ShowInGrid = False

                ' Computed in SQL as discounted total minus rejected amount, so it has no record
                ' member; e.g. 120 discounted and 20 rejected give 100.
                oField = .AddFormulaField("ActualConsumedAmount", "实际消费金额", "TotalAmountDiscount-TotalAmountRejected as ActualConsumedAmount", "TotalAmountDiscount-TotalAmountRejected as ActualConsumedAmount")
                oField.ShowInGrid = False

                oField = .AddNumericField("OrderType2", "OrderType2", MyNumericDataType.Tinyint)
                oField.ShowInGrid = False

                oField = .AddNumericField("MemberSex", "顾客性别", MyNumericDataType.Tinyint)
                oField.ShowInGrid = False
                With oField.ComboBoxFillItems
                    .Add(0, "未知")
                    .Add(1, "男")
                    .Add(2, "女")
                End With

                oField = .AddNumericField("DiscountUserID", "打折用户", MyNumericDataType.Integer)
                oField = .AddNumericField("RemoveZeroUserID", "抹零用户", MyNumericDataType.Integer)
                oField = .AddNumericField("TotalAmountPayable", "应收金额", MyNumericDataType.Decimal)
                oField = .AddNumericField("PresentAmount", "赠送金额", MyNumericDataType.Decimal)
                oField = .AddNumericField("RemoveZeroAmount", "抹零金额", MyNumericDataType.Decimal)
                oField = .AddNumericField("WholeOrdDiscountAmount", "折让金额", MyNumericDataType.Decimal)

                ' Must run after all fields are added, because it looks fields up by name to
                ' change their captions and visibility.
                pFormatSpecialFields()
            End With

            ' Gives the table a read-only current record at once, built through OnNewRecord, so
            ' CurRecord is never Nothing after construction.
            Me.m_CurRecord = Me.NewRecord(lbeRecordState.ReadOnly)
        End Sub
        ''' <summary>
        ''' Relabels and shows or hides the three amount and score columns per order type, e.g.
        ''' stored-value orders show both TotalAmount and TotalAmountDiscount under stored-value
        ''' captions, while exchanges that spend score show StoredScoreQty as score used and hide
        ''' the discounted amount. Types not listed keep the constructor's defaults.
        ''' </summary>
        Private Sub pFormatSpecialFields()
            With Me.Fields
                Dim oDiscountAmountField As TField = .Item("TotalAmountDiscount")
                Dim oYuanAmountField As TField = .Item("TotalAmount")
                Dim oStoredScoreField As TField = .Item("StoredScoreQty")
                Select Case Me.m_OrderType
                    Case lbeSalesOrderType.现金小票
                        oDiscountAmountField.Text = "折后金额"
                        oYuanAmountField.ShowInGrid = False
                    Case lbeSalesOrderType.快速储值积分, lbeSalesOrderType.规则储值单
                        oDiscountAmountField.Text = "充值金额"
                        oYuanAmountField.Text = "储值额"
                        oYuanAmountField.ShowInGrid = True
                        oDiscountAmountField.ShowInGrid = True
                    Case lbeSalesOrderType.储值小票
                        oDiscountAmountField.Text = "充值金额"
                        oYuanAmountField.ShowInGrid = False
                    Case lbeSalesOrderType.快速充值
                        oYuanAmountField.ShowInGrid = False
                    Case lbeSalesOrderType.积分小票
                        oYuanAmountField.ShowInGrid = False
                    Case lbeSalesOrderType.拒收商品
                        oYuanAmountField.ShowInGrid = False
                    Case lbeSalesOrderType.积分换奖金
                        oYuanAmountField.ShowInGrid = False
                    Case lbeSalesOrderType.储值换现金
                        oStoredScoreField.ShowInGrid = False
                        oYuanAmountField.ShowInGrid = True
                        oYuanAmountField.Text = "提取储值"
                        oDiscountAmountField.ShowInGrid = True
                        oDiscountAmountField.Text = "总换现金"
                    Case lbeSalesOrderType.积分换奖品, lbeSalesOrderType.积分换储值, lbeSalesOrderType.积分换现金
                        oStoredScoreField.ShowInGrid = True
                        oStoredScoreField.Text = "用去积分"
                        oDiscountAmountField.ShowInGrid = False
                End Select
            End With
        End Sub
        ''' <summary>
        ''' The ContainsKey guard makes ReasonID a one-time addition, so calling this twice does not
        ''' register the field again; the shop combo is refilled from the user's shops on each call.
        ''' </summary>
        Public Sub AddComboBoxFillItems()
            If Not Me.Fields.ContainsKey("ReasonID") Then
                Dim oField As TField = Fields.AddUnUsableField("ReasonID", "原因", MyDataCategory.Text)
                oField.ComboBoxFillItems.AddFrom(Me.App.ObjectManager.EnumComboItems.StoredValReasonIDItems, True)
            End If
            Fields.Item("ShopID").ComboBoxFillItems.AddFrom(Me.App.UserShopComboBoxFillItems(False), True)
        End Sub
        ''' <summary>
        ''' Always returns False and changes nothing; in this class new-record and modify values are
        ''' produced by the record's GenerateValuesForNewRecord and GenerateValuesForModify.
        ''' </summary>
        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
            Return False
        End Function

        '基本数据响应函数
        Protected Overrides Function OnNewRecord() As TRecordBase
            ' Factory hook behind NewRecord, so every record this table creates, including the
            ' constructor's read-only one, is a CSalesOrderHeaderRecord bound to this table.
            Return New CSalesOrderHeaderRecord(Me)
        End Function
        Public Overrides Function NewTable() As TTableBase
            ' The copy is built with the single OrderType and combo filling on, so a multi-type
            ' filter held in m_OrderTypeArray is not carried over to it.
            Return New CSalesOrderHeaderTbl(Me.App, True, Me.OrderType)
        End Function
        ''' <summary>
        ''' Only MemberID is taken from the member; ID, number, dates and shop are filled later by
        ''' GenerateValuesForNewRecord. A Nothing member record throws on the property read.
        ''' </summary>
        Public Overridable Function CreateSalesOrder(ByVal oMemberRecord As CMemberTbl.CMemberRecord) As CSalesOrderHeaderRecord
            Dim oSaleRecord As CSalesOrderHeaderRecord = Me.NewRecord(lbeRecordState.NewAdd)
            oSaleRecord.MemberID = oMemberRecord.MemberID
            Return oSaleRecord
        End Function
        Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
            ' Newest orders first; with alias "a" the result is "a.OrderID desc", with an empty
            ' alias just "OrderID desc".
            If Len(sTableAlias) > 0 Then
                Return sTableAlias & ".OrderID desc"
            Else
                Return "OrderID desc"
            End If
        End Function

        Public Overrides Function GetRecycleFieldList() As String
            ' Adds the order identity columns to the base list, so recycled rows can still be told
            ' apart by ID, type, number and date.
            Return MyBase.GetRecycleFieldList & ",OrderID,OrderType,OrderNumber,OrderDate"
        End Function

        Public Overridable ReadOnly Property OrderDetailTbl() As CSalesOrderDetailTbl
            Get
                ' Created once; the detail table is bound to whatever record is current at that
                ' moment and registered as a child of this table.
                If m_OrderDetailTbl Is Nothing Then
                    m_OrderDetailTbl = New CSalesOrderDetailTbl(Me.App, Me.CurRecord)
                    Me.OnAddChildTable(m_OrderDetailTbl)
                End If
                Return m_OrderDetailTbl
            End Get
        End Property

        ''' <summary>
        ''' Builds the order-type filter and ANDs it onto the base filter. With an array of one type
        ''' the clause is "OrderType=n", or nothing when that type is Unknown; with several, e.g.
        ''' values 3 and 5, it is "OrderType in (3,5)", each prefixed by FdPrefix.
        ''' </summary>
        Public Overrides Function OnGetWhereSegment_SelectAll() As String
            Dim sWhere As String
            Dim sWhereSplt As String = ""
            Dim sChildTblAliasPrefix As String = FdPrefix
            Dim sOrderTypeWhere As String = ""
            If Me.m_HasOrderTypeArray Then
                If Me.m_OrderTypeArray.GetUpperBound(0) = 0 Then
                    If Me.m_OrderTypeArray(0) = lbeSalesOrderType.Unknown Then
                        sOrderTypeWhere = ""
                    Else
                        sOrderTypeWhere = sChildTblAliasPrefix & "OrderType" & "=" & CStr(Me.m_OrderTypeArray(0))
                    End If
                Else
                    Dim sOrderTypeSplt As String = ""
                    Dim ii As Integer
                    For ii = 0 To Me.m_OrderTypeArray.GetUpperBound(0)
                        If ii = 0 Then
                            sOrderTypeSplt = CStr(Me.m_OrderTypeArray(ii))
                        Else
                            sOrderTypeSplt &= "," & CStr(Me.m_OrderTypeArray(ii))
                        End If
                    Next
                    sOrderTypeWhere = sChildTblAliasPrefix & "OrderType" & " in (" & sOrderTypeSplt & ")"
                End If
            Else
                ' Without an array, Unknown and UBound mean no type filter, and the two
                ' stored-value types always list together so either table shows both kinds.
                Select Case Me.OrderType
                    Case lbeSalesOrderType.Unknown, lbeSalesOrderType.UBound
                        sOrderTypeWhere = ""
                    Case lbeSalesOrderType.规则储值单, lbeSalesOrderType.快速储值积分
                        sOrderTypeWhere = sChildTblAliasPrefix & "OrderType" & " in (" & CStr(lbeSalesOrderType.规则储值单) & "," & CStr(lbeSalesOrderType.快速储值积分) & ")"
                    Case Else
                        sOrderTypeWhere = sChildTblAliasPrefix & "OrderType" & "=" & CStr(Me.OrderType)
                End Select
            End If
            sWhereSplt = sOrderTypeWhere
            sWhere = sWhereSplt
            ' The type filter is empty in the Unknown cases, and MergeWhere_And then receives an
            ' empty second part.
            Return MyBase.MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, sWhere)
        End Function

        Public Overrides Function GetSelectAllSql() As String
            '基本数据集的共同开始部分
            Me.TableAlias = "a"
            Dim sFieldList As String = Me.OnGetFieldList(Me.Fields, Me.TableAlias)
            ' Left join keeps orders with no matching member, e.g. MemberID 0, in the result; the
            ' match needs both RegisterID and MemberID.
            Dim sTableJoins As String = Me.TableName & " a left outer join Sales_Member b on a.RegisterID=b.RegisterID and a.MemberID=b.MemberID"
            Dim sWhere As String = Me.GetWhereSegment_SelectAll

            Dim sOrderBy As String = OnGetOrderBySegment("a")
            Dim sSelectSql As String
            sSelectSql = DB.SelectHead & sFieldList & " from " & sTableJoins & vbCrLf & _
                ValidatedWhere(sWhere) & vbCrLf & ValidatedOrderBy(sOrderBy)
            Return sSelectSql
        End Function

        ''' <summary>
        ''' Counts with the same WHERE clause as the listing but without the member join; the "a"
        ''' alias stays so alias-prefixed filters still resolve.
        ''' </summary>
        Public Overrides Function GetEnquiryRecordCount() As Long
            Dim sSql As String
            Dim sFields As String = "count(*)"
            sSql = DB.SelectHead & " " & sFields & " from " & Me.TableName & " a "

            Dim sWhere As String = Me.GetWhereSegment_SelectAll
            If Len(sWhere) > 0 Then
                sWhere = ValidatedWhere(sWhere)
                sSql &= vbCrLf & sWhere
            End If
            Dim oDataTable As DataTable = Me.DB.GetDataTable(sSql)
            ' Any query error is shown to the user here; the count then falls to the empty-table
            ' branch only if GetDataTable still returns a table.
            Me.DB.DisplayErrorMsgIfExist()
            If oDataTable.Rows.Count > 0 Then
                Return oDataTable.Rows(0).Item(0)
            Else
                Return 0
            End If
        End Function
        ''' <summary>
        ''' The member filter is stored in UserFilterWhere on the table, so it stays in force for
        ''' later fills until something replaces it.
        ''' </summary>
        Public Sub FillGridByMemberID(ByVal oGrid As Object, _
                                    ByVal nMemberID As Integer)
            ' Uses the "a" alias that GetSelectAllSql assigns to the header table.
            Me.UserFilterWhere = "a.MemberID=" & CStr(nMemberID)
            Me.FillGrid(oGrid, True)
        End Sub

        ''' <summary>
        ''' Returns a subquery listing members, above zero, whose latest order among the six
        ''' consuming and stored-value types is more than nUnConsumedDays days old. With 30, a
        ''' member whose last such order was 31 days ago is listed; one at exactly 30 days is not.
        ''' </summary>
        Public Function GetUnConsumedDaysInWhereSeg(ByVal nUnConsumedDays As Integer) As String
            Dim sSql As String = ""
            Dim sOrderTypeWhere As String = "OrderType in (" & _
                CStr(lbeSalesOrderType.现金小票) & "," & _
                CStr(lbeSalesOrderType.拒收商品) & "," & _
                CStr(lbeSalesOrderType.规则储值单) & "," & _
                CStr(lbeSalesOrderType.快速储值积分) & "," & _
                CStr(lbeSalesOrderType.储值小票) & "," & _
                CStr(lbeSalesOrderType.快速充值) & ")"

            If Me.DB.ProviderType = lbeProviderType.SqlServer Then
                sSql = "select MemberID from " & Me.TableName & _
                    " where RegisterID = " & CStr(Me.RegisterID) & _
                    "  And MemberID > 0 And " & sOrderTypeWhere & _
                    " group by MemberID having DateDiff(Day, Max(OrderDate), getdate()) > " & _
                    CStr(nUnConsumedDays)
            Else
                sSql = "select MemberID from " & Me.TableName & _
                    " where RegisterID = " & CStr(Me.RegisterID) & _
                    "  And MemberID > 0 And " & sOrderTypeWhere & _
                    " group by MemberID having DateDiff(Day, Max(OrderDate), getdate()) > " & _
                    CStr(nUnConsumedDays)
            End If
            Return sSql
        End Function
        ''' <summary>
        ''' Returns a subquery listing products whose newest detail row by Insert_Date is more than
        ''' nUnConsumedDays days old; rows are filtered only by register, not by order type or
        ''' delete flag.
        ''' </summary>
        Public Function GetPd_UnConsumedDaysInWhereSeg(ByVal nUnConsumedDays As Integer) As String
            Dim sSql As String = ""
            Dim sOrderTypeWhere As String = ""
            sOrderTypeWhere = "d.RegisterID=" & CStr(Me.RegisterID)
            If Me.DB.ProviderType = lbeProviderType.SqlServer Then
                sSql = "select d.ProductID " & _
                    "from Sales_SalesOrderDetail d " & _
                    "where " & sOrderTypeWhere & _
                    " group by d.ProductID " & _
                    "having(DateDiff(Day, Max(d.Insert_Date), getdate()" & _
                    ") > " & CStr(nUnConsumedDays) & ")"
            Else
                sSql = "select d.ProductID " & _
                    "from Sales_SalesOrderDetail d  " & _
                    "where " & sOrderTypeWhere & _
                    " group by d.ProductID " & _
                    "having(DateDiff(Day, Max(d.Insert_Date), getdate()" & _
                    ") > " & CStr(nUnConsumedDays) & ")"
            End If
            Return sSql
        End Function

        ''' <summary>
        ''' Joins headers to details and lists products from orders of this table's single OrderType
        ''' in this register, with the caller's filter ANDed in and an optional HAVING; an empty
        ''' sUserHaving adds no HAVING. The header filters sit in the ON clause of the inner join,
        ''' which for an inner join limits rows just as a WHERE would.
        ''' </summary>
        Public Function GetProductInWhereSegment(ByVal sUserFilterWhere As String, ByVal sUserHaving As String) As String
            Dim sSql As String = ""
            Dim sOrderTypeWhere As String
            sOrderTypeWhere = "h.RegisterID=" & CStr(Me.RegisterID) & " and " & "h.OrderType" & "=" & CStr(Me.OrderType)
            sOrderTypeWhere = Me.MergeWhere_And(sOrderTypeWhere, sUserFilterWhere)
            Dim sHaving As String = IIf(Len(sUserHaving) > 0, "having " & sUserHaving, "")

            If Me.DB.ProviderType = lbeProviderType.SqlServer Then
                sSql = "select d.ProductID " & _
                    "from " & Me.TableName & " h inner join Sales_SalesOrderDetail d " & _
                    "on h.RegisterID=d.RegisterID and h.OrderID=d.OrderID and " & sOrderTypeWhere & _
                    " group by d.ProductID " & sHaving
            Else
                sSql = "select d.ProductID " & _
                    "from " & Me.TableName & " h inner join Sales_SalesOrderDetail d " & _
                    "on h.RegisterID=d.RegisterID and h.OrderID=d.OrderID and " & sOrderTypeWhere & _
                    " group by d.ProductID " & sHaving
            End If
            Return sSql
        End Function

        ''' <summary>
        ''' Tells whether the member has any order not moved to the recycle bin (DeleteFlag=0, the
        ''' flag PutToRecycle sets to 1). The OLE DB branch uses "rows 1 to 1" row limiting and
        ''' searches all years; other providers use "top 1" and only look at rows inserted after 1
        ''' January two years before the current year.
        ''' </summary>
        Public Shared Function gCheckExistOfMemberID(ByVal oApp As TCommonApplicationLib, ByVal nMemberID As Integer) As Boolean
            Dim sSql As String = ""
            Select Case oApp.DB.ProviderType
                Case lbeProviderType.Oledb
                    sSql = "select * from Sales_SalesOrderHeader" & vbCrLf & _
                        " where RegisterID=" & CStr(oApp.RegisterID) & _
                              " and DeleteFlag=0" & _
                              " and MemberID=" & CStr(nMemberID) & vbCrLf & _
                              " rows 1 to 1"
                Case Else
                    Dim dtBegin As Date = DateSerial(Now.Year - 2, 1, 1)
                    sSql = "select top 1 * from Sales_SalesOrderHeader where RegisterID=" & CStr(oApp.RegisterID) & _
                                " and DeleteFlag=0" & _
                                " and MemberID=" & CStr(nMemberID) & _
                                " and Insert_Date>" & oApp.DB.AddC(dtBegin)
            End Select
            Return oApp.DB.CheckExist(sSql)
        End Function

        ' <summary>订单记录类</summary>
        Public Class CSalesOrderHeaderRecord
            Inherits TWithShopMainRecord

            '订单基本数据
            Public OrderID As Long = 0         '售货单号
            ''' <summary>
            ''' Year and month of OrderDate, filled together with it in GenerateValuesForNewRecord.
            ''' </summary>
            Public YearID As Integer = 0               '年
            Public MonthID As Byte = 0 '月
            Public OrderNumber As Long = 0   '商店收据或发票号
            ''' <summary>
            ''' Type saved on the row, read back by SyncWithFields; Unknown until the record is
            ''' loaded or generated, and CanDelete checks this value rather than the table's type.
            ''' </summary>
            Public StoredOrderType As lbeSalesOrderType = lbeSalesOrderType.Unknown       '订单类型
            Public ShopID As Integer = 0
            Private m_MemberID As Integer = 0         '顾客编号
            ''' <summary>
            ''' Defaults come from CFormat at record creation; a new record's dates are overwritten
            ''' with Now in GenerateValuesForNewRecord.
            ''' </summary>
            Public OrderDate As DateTime = CFormat.CurrentDate '订购日期
            Public DueDate As DateTime = CFormat.ZeroDate      '过期日期
            Public ShipDate As DateTime = CFormat.CurrentDate  '走货日期
            Public OrderStatus As lbeSalesOrderStatus = lbeSalesOrderStatus.OrderStarted  '订单状态
            Public OrderDiscountFactor As Single = 0 '折扣比率
            Public OrderScoreFactor As Single = 0 '标准积分比率
            Public OrderSysScoreFactor As Single = 0 '系统积分比率

            Public TotalQtyOrdered As Single = 0 '订购数量
            ''' <summary>
            ''' Money and quantity totals are Single, so sums in CalcTotal carry single-precision
            ''' rounding.
            ''' </summary>
            Public TotalAmount As Single = 0 '总计金额（折扣前产品金额的总合）
            Public TotalAmountDiscount As Single = 0 '总计金额（扣折扣，未加税费）
            Public TaxAmt As Single = 0 '税费
            Public Freight As Single = 0 '运费
            Public StoredValueAmount As Single = 0 '储值
            Public StoredScoreQty As Single = 0 '储值积分
            Public StoredSysScoreQty As Single = 0 '系统积分
            Public RefOrderNumber As Long = 0 '退货或赠品外出单的退货或赠品单号
            Public OrderNote As String = ""
            Public SalesWorkerID As Integer = 0 '销售员
            Public Payment_StoredVal As Single = 0 '储值支付金额
            Public Payment_Cash As Single = 0 '现金支付金额
            Public Payment_BankCard As Single = 0 '银行卡支付金额
            Public Payment_ReplaceMoney As Single = 0 '代金支付金额
            Public Payment_Other As Single = 0 '其他支付金额
            Public MentionMoney As Single = 0
            Public TotalQtyRejected As Single = 0
            Public TotalAmountRejected As Single = 0
            Public OrderType2 As Byte = 0
            Public MemberSex As lbeSex = lbeSex.未知
            Public DiscountUserID As Integer = 0 '允许折扣的员工ID
            Public RemoveZeroUserID As Integer = 0 '允许抹零的员工ID
            Public TotalAmountPayable As Single = 0
            Public PresentAmount As Single = 0
            Public RemoveZeroAmount As Single = 0
            Public WholeOrdDiscountAmount As Single = 0
            ''' <summary>
            ''' TmpMemberRemainMoney, RefOrderID and DiscountFactorPointed are not copied by
            ''' SyncWithFields and exist only in memory.
            ''' </summary>
            Public TmpMemberRemainMoney As Single = 0
            Public RefOrderID As Long = 0
            Public DiscountFactorPointed As Single = 0

            ''' <summary>
            ''' The setter only writes when the value differs, so assigning the same ID is a no-op.
            ''' </summary>
            Public Property MemberID() As Integer
                Get
                    Return m_MemberID
                End Get
                Set(ByVal Value As Integer)
                    If Me.m_MemberID <> Value Then
                        Me.m_MemberID = Value
                    End If
                End Set
            End Property
            Public Sub UpdateRejectedInfo()
                ' Saves just the two rejected columns, the pair that CalcTotalAmountRejected
                ' recomputes, leaving the rest of the row untouched.
                Me.SubmitFields("TotalQtyRejected,TotalAmountRejected")
            End Sub
            ''' <summary>
            ''' Type of the owning table, not of this row; see StoredOrderType and pRowOrderType for
            ''' the row's own type.
            ''' </summary>
            Public Overloads ReadOnly Property OrderType() As lbeSalesOrderType
                Get
                    Return Me.Table.OrderType
                End Get
            End Property
            ''' <summary>
            ''' Clears the five payment members only; MentionMoney and the totals are kept.
            ''' </summary>
            Public Sub ClearPayments()
                Me.Payment_StoredVal = 0
                Me.Payment_Cash = 0
                Me.Payment_BankCard = 0
                Me.Payment_ReplaceMoney = 0
                Me.Payment_Other = 0
            End Sub
            ''' <summary>
            ''' Makes this record the table's current record before handing back the shared detail
            ''' table, so detail work runs against this order.
            ''' </summary>
            Public ReadOnly Property OrderDetailTbl() As CSalesOrderDetailTbl
                Get
                    If Me.Table.CurRecord Is Me Then
                    Else
                        Me.Table.CurRecord = Me
                    End If
                    Return Me.Table.OrderDetailTbl
                End Get
            End Property

            ''' <summary>
            ''' Packs the order date and ID into one number: YY*10000 + month*100 + day, shifted ten
            ''' digits left, plus the ID. Year digits 12, month 3, day 9 give 120309; with ID 45 the
            ''' result is 1203090000000045. IDs must stay below 10^10 to keep the date part intact.
            ''' </summary>
            Public Function pGenOrderNumber(ByVal nPurchaseOrderID As Long) As Long
                Dim sYear As String
                Dim nDateCode As Long
                With Me.OrderDate

                    sYear = CStr(.Year)
                    nDateCode = CInt(Right(sYear, 2)) * 10000 + .Month * 100 + .Day
                End With
                Return CLng(nDateCode * 10 ^ 10 + nPurchaseOrderID)
            End Function
            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(oTable)

            End Sub
            ''' <summary>
            ''' Typed access to the owning table; the record must have been created by a
            ''' CSalesOrderHeaderTbl.
            ''' </summary>
            Public ReadOnly Property Table() As CSalesOrderHeaderTbl
                Get
                    Return Me.m_Table
                End Get
            End Property

            ''' <summary>
            ''' True copies record members into the table's fields, False copies fields back; both
            ''' run after the base class syncs its own members. Each name must match a field added
            ''' in the table constructor.
            ''' </summary>
            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)
                Dim oFields As TFieldList = Me.Table.Fields
                If bRecordToField Then
                    oFields.Item("OrderID").Value = Me.OrderID
                    oFields.Item("YearID").Value = Me.YearID
                    oFields.Item("MonthID").Value = Me.MonthID
                    oFields.Item("OrderNumber").Value = Me.OrderNumber
                    ' Writes the row's own type, or the table's type while the row still has none,
                    ' so new rows are saved with a real type.
                    oFields.Item("OrderType").Value = Me.pRowOrderType()
                    oFields.Item("ShopID").Value = Me.ShopID

                    ' ShopOwnerUserID is only written here; the read direction leaves it to the
                    ' base class.
                    oFields.Item("ShopOwnerUserID").Value = Me.ShopOwnerUserID

                    oFields.Item("MemberID").Value = Me.MemberID
                    oFields.Item("OrderDate").Value = Me.OrderDate
                    oFields.Item("DueDate").Value = Me.DueDate
                    oFields.Item("ShipDate").Value = Me.ShipDate
                    oFields.Item("OrderStatus").Value = Me.OrderStatus
                    oFields.Item("OrderDiscountFactor").Value = Me.OrderDiscountFactor
                    oFields.Item("OrderScoreFactor").Value = Me.OrderScoreFactor
                    oFields.Item("OrderSysScoreFactor").Value = Me.OrderSysScoreFactor

                    oFields.Item("TotalQtyOrdered").Value = Me.TotalQtyOrdered
                    oFields.Item("TotalAmount").Value = Me.TotalAmount
                    oFields.Item("TotalAmountDiscount").Value = Me.TotalAmountDiscount
                    oFields.Item("TaxAmt").Value = Me.TaxAmt
                    oFields.Item("Freight").Value = Me.Freight
                    oFields.Item("StoredValueAmount").Value = Me.StoredValueAmount
                    oFields.Item("StoredScoreQty").Value = Me.StoredScoreQty
                    oFields.Item("StoredSysScoreQty").Value = Me.StoredSysScoreQty
                    oFields.Item("RefOrderNumber").Value = Me.RefOrderNumber
                    oFields.Item("OrderNote").Value = Me.OrderNote
                    oFields.Item("SalesWorkerID").Value = Me.SalesWorkerID


                    oFields.Item("Payment_StoredVal").Value = Me.Payment_StoredVal
                    oFields.Item("Payment_Cash").Value = Me.Payment_Cash
                    oFields.Item("Payment_ReplaceMoney").Value = Me.Payment_ReplaceMoney
                    oFields.Item("Payment_Other").Value = Me.Payment_Other
                    oFields.Item("Payment_BankCard").Value = Me.Payment_BankCard

                    oFields.Item("MentionMoney").Value = Me.MentionMoney
                    oFields.Item("TotalQtyRejected").Value = Me.TotalQtyRejected
                    oFields.Item("TotalAmountRejected").Value = Me.TotalAmountRejected
                    oFields.Item("OrderType2").Value = Me.OrderType2
                    oFields.Item("MemberSex").Value = Me.MemberSex
                    oFields.Item("DiscountUserID").Value = Me.DiscountUserID
                    oFields.Item("RemoveZeroUserID").Value = Me.RemoveZeroUserID

                    oFields.Item("TotalAmountPayable").Value = Me.TotalAmountPayable
                    oFields.Item("PresentAmount").Value = Me.PresentAmount
                    oFields.Item("RemoveZeroAmount").Value = Me.RemoveZeroAmount
                    oFields.Item("WholeOrdDiscountAmount").Value = Me.WholeOrdDiscountAmount
                Else

                    Me.OrderID = oFields.Item("OrderID").Value
                    Me.YearID = oFields.Item("YearID").Value
                    Me.MonthID = oFields.Item("MonthID").Value
                    Me.OrderNumber = oFields.Item("OrderNumber").Value
                    ' The column reads back into StoredOrderType, since OrderType on the record is
                    ' the table's read-only type.
                    Me.StoredOrderType = oFields.Item("OrderType").Value
                    Me.ShopID = oFields.Item("ShopID").Value
                    Me.MemberID = oFields.Item("MemberID").Value
                    Me.OrderDate = oFields.Item("OrderDate").Value
                    Me.DueDate = oFields.Item("DueDate").Value
                    Me.ShipDate = oFields.Item("ShipDate").Value
                    Me.OrderStatus = oFields.Item("OrderStatus").Value
                    Me.OrderDiscountFactor = oFields.Item("OrderDiscountFactor").Value
                    Me.OrderScoreFactor = oFields.Item("OrderScoreFactor").Value
                    Me.OrderSysScoreFactor = oFields.Item("OrderSysScoreFactor").Value
                    Me.TotalQtyOrdered = oFields.Item("TotalQtyOrdered").Value
                    Me.TotalAmount = oFields.Item("TotalAmount").Value
                    Me.TotalAmountDiscount = oFields.Item("TotalAmountDiscount").Value
                    Me.TaxAmt = oFields.Item("TaxAmt").Value
                    Me.Freight = oFields.Item("Freight").Value
                    Me.StoredValueAmount = oFields.Item("StoredValueAmount").Value
                    Me.StoredScoreQty = oFields.Item("StoredScoreQty").Value
                    Me.StoredSysScoreQty = oFields.Item("StoredSysScoreQty").Value
                    Me.RefOrderNumber = oFields.Item("RefOrderNumber").Value
                    Me.OrderNote = oFields.Item("OrderNote").Value
                    Me.SalesWorkerID = oFields.Item("SalesWorkerID").Value
                    Me.Payment_StoredVal = oFields.Item("Payment_StoredVal").Value
                    Me.Payment_Cash = oFields.Item("Payment_Cash").Value
                    Me.Payment_ReplaceMoney = oFields.Item("Payment_ReplaceMoney").Value
                    Me.Payment_Other = oFields.Item("Payment_Other").Value
                    Me.Payment_BankCard = oFields.Item("Payment_BankCard").Value
                    Me.MentionMoney = oFields.Item("MentionMoney").Value
                    Me.TotalQtyRejected = oFields.Item("TotalQtyRejected").Value
                    Me.TotalAmountRejected = oFields.Item("TotalAmountRejected").Value
                    Me.OrderType2 = oFields.Item("OrderType2").Value
                    Me.MemberSex = oFields.Item("MemberSex").Value
                    Me.DiscountUserID = oFields.Item("DiscountUserID").Value
                    Me.RemoveZeroUserID = oFields.Item("RemoveZeroUserID").Value

                    Me.TotalAmountPayable = oFields.Item("TotalAmountPayable").Value
                    Me.PresentAmount = oFields.Item("PresentAmount").Value
                    Me.RemoveZeroAmount = oFields.Item("RemoveZeroAmount").Value
                    Me.WholeOrdDiscountAmount = oFields.Item("WholeOrdDiscountAmount").Value
                End If
            End Sub
            ''' <summary>
            ''' Resets the totals that CalcTotal rebuilds; payments, discount factors and
            ''' RemoveZeroAmount are kept because CalcTotal reads them.
            ''' </summary>
            Public Sub EmptyCalcValues()
                Me.TotalAmount = 0
                Me.TotalAmountDiscount = 0
                Me.TaxAmt = 0
                Me.Freight = 0
                Me.StoredValueAmount = 0
                Me.StoredScoreQty = 0
                Me.StoredSysScoreQty = 0
                Me.MentionMoney = 0
                Me.TotalQtyOrdered = 0
                Me.TotalQtyRejected = 0
                Me.TotalAmountRejected = 0
                Me.TotalAmountPayable = 0
                Me.WholeOrdDiscountAmount = 0
                Me.PresentAmount = 0
            End Sub

            Protected Overrides Function OnBeforeDelete() As Boolean
                ' No pre-delete check here; CanDelete holds the rules and PutToRecycle calls it.
                Return True
            End Function

            Public Overrides Function CanDelete() As Boolean
                ' Any order carrying a return reference number cannot be withdrawn, whatever its
                ' type.
                If Me.RefOrderNumber > 0 Then
                    Me.DB.Errors.Add(1001, "CanDelete", "退货单禁止撤单")
                    Return False
                End If
                ' These types are refused with error 1001 added to DB.Errors and a False result;
                ' every other type may be withdrawn.
                Select Case Me.StoredOrderType
                    Case lbeSalesOrderType.积分换奖品
                        Me.DB.Errors.Add(1001, "CanDelete", "积分换礼品禁止撤单")
                        Return False
                    Case lbeSalesOrderType.积分换储值
                        Me.DB.Errors.Add(1001, "CanDelete", "积分换储值禁止撤单")
                        Return False
                    Case lbeSalesOrderType.储值换现金
                        Me.DB.Errors.Add(1001, "CanDelete", "储值换现金禁止撤单")
                        Return False
                    Case lbeSalesOrderType.积分换现金
                        Me.DB.Errors.Add(1001, "CanDelete", "积分换现金禁止撤单")
                        Return False
                    Case lbeSalesOrderType.会员转出单
                        Me.DB.Errors.Add(1001, "CanDelete", "会员转出单禁止撤单")
                        Return False
                    Case lbeSalesOrderType.会员转入单
                        Me.DB.Errors.Add(1001, "CanDelete", "会员转入单禁止撤单")
                        Return False
                    Case lbeSalesOrderType.店面充储值
                        Me.DB.Errors.Add(1001, "CanDelete", "店面充储值单禁止撤单")
                        Return False
                    Case lbeSalesOrderType.店面充积分
                        Me.DB.Errors.Add(1001, "CanDelete", "店面充积分单禁止撤单")
                        Return False
                    Case lbeSalesOrderType.店面充短信
                        Me.DB.Errors.Add(1001, "CanDelete", "店面充短信禁止撤单")
                        Return False
                End Select
                Return True
            End Function

            Protected Overrides Sub OnAfterDelete()
                MyBase.OnAfterDelete()
                ' Details are emptied by owner only for the cache header table; deleting from
                ' other header tables leaves detail rows in place.
                If Me.Table.TableName = "Sales_SalesOrderHeaderCache" Then
                    Me.OrderDetailTbl.EmptyByOwner()
                End If

            End Sub

            Public Overrides Sub GenerateValuesForNewRecord()
                MyBase.GenerateValuesForNewRecord()
                ' Only records without an ID get generated values, so a record that already has an
                ' ID keeps its number, dates and shop.
                If Me.OrderID < 1 Then
                    ' Next ID comes from the table's GetMaxIDExtend; the number, year and month
                    ' below all derive from this ID and the order date, so their order matters.
                    Me.OrderID = DirectCast(Me.Table, TVIPCardTable).GetMaxIDExtend("OrderID")
                    Me.StoredOrderType = Me.OrderType
                    Me.OrderDate = Now
                    Me.ShipDate = Me.OrderDate
                    Me.OrderNumber = Me.pGenOrderNumber(Me.OrderID)
                    Me.ShopID = Me.App.CurrentUser.OpShopID
                    Me.YearID = Me.OrderDate.Year
                    Me.MonthID = Me.OrderDate.Month
                    ' Insert and modify dates are set to the same instant as the order date.
                    Me.Insert_Date = Me.OrderDate
                    Me.Modify_Date = Me.OrderDate
                End If
            End Sub
            Public Overrides Sub GenerateValuesForModify()
                MyBase.GenerateValuesForModify()
                ' The number is rebuilt from the current OrderDate, so editing the date also
                ' changes OrderNumber.
                Me.OrderNumber = Me.pGenOrderNumber(Me.OrderID)
            End Sub
            Public Function GenIncreaseData() As CIncreaseData
                Dim oData As New CIncreaseData
                ' The discounted total is charged against stored value, e.g. TotalAmountDiscount
                ' 80 gives StoredValueAmount -80; no bonus value is given and the scores pass
                ' through unchanged.
                oData.StoredValueAmount = -Me.TotalAmountDiscount
                oData.GiveValueAmount = 0
                oData.StoredScoreQty = Me.StoredScoreQty
                oData.StoredSysScoreQty = Me.StoredSysScoreQty
                Return oData
            End Function

            ''' <summary>
            ''' Rebuilds header totals from every detail line, then applies the whole-order discount
            ''' and zero-removal. Lines with amounts 100 and 50 and discounted amounts 90 and 50
            ''' give TotalAmount 150 and payable 140; factor 0.9 gives TotalAmountDiscount 126 and
            ''' WholeOrdDiscountAmount 14; RemoveZeroAmount 6 leaves 120.
            ''' </summary>
            Public Overridable Sub CalcTotal()
                Me.EmptyCalcValues()

                Dim oDetailTbl As CSalesOrderDetailTbl = Me.OrderDetailTbl
                Dim oDetailRecord As CSalesOrderDetailTbl.CSalesOrderDetailRecord

                Dim ii As Integer
                ' Rows.Ubound is the last index, so an empty detail table leaves every total at
                ' zero.
                For ii = 0 To oDetailTbl.Rows.Ubound
                    oDetailRecord = oDetailTbl.Rows(ii)
                    With oDetailRecord
                        Me.TotalQtyOrdered += .QtyOrdered
                        Me.TotalQtyRejected += .QtyRejected
                        Me.TotalAmount += .LineAmount
                        Me.TotalAmountPayable += .LineAmountDiscount
                        ' Rejected amount uses the discounted unit price, e.g. 12.5 times 2
                        ' rejected gives 25.
                        Me.TotalAmountRejected += .UnitPriceDiscount * .QtyRejected
                        Me.StoredScoreQty += .StoredScoreQty
                        Me.StoredSysScoreQty += .StoredSysScoreQty
                        Me.MentionMoney += .MentionMoney
                    End With
                Next
                '-----------------------计算总折扣金额-----------------------
                Me.TotalAmountDiscount = Me.TotalAmountPayable
                ' A pointed factor replaces the order factor only when both it and the approving
                ' user ID are above zero.
                If Me.DiscountFactorPointed > 0 AndAlso Me.DiscountUserID > 0 Then
                    Me.OrderDiscountFactor = Me.DiscountFactorPointed
                Else
                End If
                ' With the default factor 0 the discounted total becomes 0 and the whole payable
                ' counts as discount, so the factor has to be set before calling.
                Me.TotalAmountDiscount = Me.TotalAmountPayable * Me.OrderDiscountFactor
                Me.WholeOrdDiscountAmount = Me.TotalAmountPayable * (1.0 - Me.OrderDiscountFactor)
                ' Zero-removal only subtracts; a zero or negative RemoveZeroAmount leaves the
                ' discounted total as it is.
                If Me.RemoveZeroAmount > 0 Then
                    Me.TotalAmountDiscount -= Me.RemoveZeroAmount
                End If
                '------------------------结束---------------------------------
                Me.TaxAmt = 0
                Me.Freight = 0
            End Sub

            ''' <summary>
            ''' Recomputes only the rejected quantity and amount from the detail lines, with the
            ''' same per-line formula as CalcTotal, so other totals stay as they were.
            ''' </summary>
            Public Sub CalcTotalAmountRejected()
                Me.TotalQtyRejected = 0
                Me.TotalAmountRejected = 0
                Dim oDetailTbl As CSalesOrderDetailTbl = Me.OrderDetailTbl
                Dim oDetailRecord As CSalesOrderDetailTbl.CSalesOrderDetailRecord

                Dim ii As Integer
                For ii = 0 To oDetailTbl.Rows.Ubound
                    oDetailRecord = oDetailTbl.Rows(ii)
                    With oDetailRecord
                        Me.TotalQtyRejected += .QtyRejected
                        Me.TotalAmountRejected += .UnitPriceDiscount * .QtyRejected
                    End With
                Next
            End Sub
            Public Overrides Function SubmitExtend(Optional ByVal bPopupErrMsg As Boolean = True) As Boolean
                ' Passes straight to the base submit, keeping the option to suppress the error
                ' popup.
                Return MyBase.SubmitExtend(bPopupErrMsg)
            End Function
            Protected Overrides Function OnValidated() As CError
                ' Returning Nothing reports no validation error for any record.
                Return Nothing
            End Function
            Public Function GetNote() As String
                ' Note text is the type's combo caption, a colon and the order number, using the
                ' row's own type when it has one.
                Return Me.App.ObjectManager.EnumComboItems.OrderTypeItems.GetValue(Me.pRowOrderType()) & ":" & Me.OrderNumber
            End Function
            ''' <summary>
            ''' The type stored on the row; the table's type while the row has none yet.
            ''' </summary>
            Private Function pRowOrderType() As lbeSalesOrderType
                Return If(Me.StoredOrderType <> lbeSalesOrderType.Unknown, Me.StoredOrderType, Me.OrderType)
            End Function

            Public Overrides Function PutToRecycle() As Boolean
                ' Field values are pushed from the record before the delete check and the UPDATE
                ' that follows.
                SetValuesToFields()
                If CanDelete() Then
                    Dim sSql As String
                    Dim sBegind As String = Me.DB.AddC(Now())
                    With Me.Table
                        ' Soft delete: the row stays but gets DeleteFlag=1 and a fresh
                        ' Modify_Date, which is why queries such as gCheckExistOfMemberID filter
                        ' on DeleteFlag=0.
                        sSql = .DB.UpdateHead & " " & .TableName & " set DeleteFlag=1,Modify_Date=" & sBegind & ValidatedWhere(.GetWhereSegment)
                        .DB.ExecSql(sSql)
                        ' Success means DB.Errors is empty after the UPDATE runs.
                        Return .DB.Errors.Count < 1
                    End With
                Else
                    ' CanDelete has already added the reason to DB.Errors.
                    Return False
                End If
            End Function
            Public Overrides Function GetSysLogText() As String
                ' Log line with the discounted amount and the score earned.
                Return "消费了:" & Me.TotalAmountDiscount & "元,积分:" & Me.StoredScoreQty

            End Function

        End Class

    End Class
End Namespace
