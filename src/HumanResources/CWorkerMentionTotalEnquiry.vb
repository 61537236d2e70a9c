' Defines three enquiries over the worker stored-value history table and one column-layout table.
' COrderWorkerStoredValEnqiry lists the history rows of a single order with the worker's number
' and name. CWorkerMentionHeaderEnquiry lists rows with a nonzero MentionMoney, joined to the
' sales order header and the product, and limited to the order types held in its type manager.
' CWorkerMentionTotalEnquiry writes its own grouped SQL that sums amounts per shop and worker, and
' passes a CWorkerMentionFormatTbl whose fields match those sum aliases to its base. Each enquiry
' builds its SQL from overridden segments (select list, connect, where, group/order by), and each
' segment sets the table alias its text refers to before use.
Option Explicit On 
Option Strict On
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Namespace HumanResources
    ''' <summary>
    ''' Lists the stored-value history rows of one order, adding the worker number and name taken
    ''' from Human_Worker.
    ''' </summary>
    Public Class COrderWorkerStoredValEnqiry
        Inherits TMultiTblEnquiry

        ''' <summary>
        ''' The order whose rows are listed; it is concatenated as a number into both the join text
        ''' and the where text.
        ''' </summary>
        Protected m_OrderID As Long = 0
        ''' <summary>
        ''' The WorkerNo and WorkerName fields are inserted into the passed table's fields before
        ''' EnquiryFields is filled, because the .Item lookups below need those names to exist.
        ''' </summary>
        Public Sub New(ByVal oWorkerStoredValHistoryTblEx As CWorkerStoredValHistoryTblEx _
            , ByVal nOrderID As Long)

            MyBase.New(oWorkerStoredValHistoryTblEx, lbeEnquiryFieldGetOption.SelectByFlag)
            m_OrderID = nOrderID
            ' Turns off the leading checkbox column, so the grid shows plain read-only rows.
            With oWorkerStoredValHistoryTblEx.GridOpArgs
                .InsertCheckedColumnAtFirst = False ' InsertCheckedColoumn
                .EditableCheckedColumn = False ' CheckedIsEdiableColoumn
            End With
            oWorkerStoredValHistoryTblEx.Fields.InsertAfter("WorkerID", "WorkerNo", "会员卡号", MyDataCategory.Name20Type, lbeFieldCategory.StdField)
            oWorkerStoredValHistoryTblEx.Fields.InsertAfter("WorkerNo", "WorkerName", "会员姓名", MyDataCategory.Name20Type, lbeFieldCategory.StdField)


            ' ==============================================
            With oWorkerStoredValHistoryTblEx.Fields
                ' Clearing first makes the list below the complete column set for this enquiry,
                ' which the SelectByFlag option given to the base then selects from.
                EnquiryFields.Clear()
                EnquiryFields.Add(.Item("RegisterID"))
                EnquiryFields.Add(.Item("StoredID"))
                EnquiryFields.Add(.Item("WorkerID"))
                EnquiryFields.Add(.Item("WorkerNo"))
                EnquiryFields.Add(.Item("WorkerName"))
                EnquiryFields.Add(.Item("LineAmountDiscount"))
                .Item("LineAmountDiscount").ShowInGrid = True
                EnquiryFields.Add(.Item("MentionMoney"))
                .Item("MentionMoney").ShowInGrid = True
                EnquiryFields.Add(.Item("StoredDate"))
                EnquiryFields.Add(.Item("OpUserID"))
            End With
        End Sub
        ''' <summary>
        ''' Casts the main table's App to the common application type, so callers get its typed
        ''' members.
        ''' </summary>
        Public ReadOnly Property App() As TCommonApplicationLib
            Get
                Return CType(Me.MainTable.App, TCommonApplicationLib)
            End Get
        End Property
        ' =============================================================
        ' 获取SQL语句: 第一段SQL: define the fields to be Selected
        Protected Overrides Function OnGetSelectAllSql() As String
            ' The alias is set before the base builds the select list, so that text agrees with
            ' the "a" used in the connect and where segments.
            Me.MainTable.TableAlias = "a"
            Return MyBase.OnGetSelectAllSql()
        End Function

        ' 第二段SQL: 连接段:
        Protected Overrides Function OnGetConnectSegment() As String
            Me.MainTable.TableAlias = "a"
            Dim App As TCommonApplicationLib = CType(Me.MainTable.App, TCommonApplicationLib)
            Dim sInnerJoin As String = ""
            Dim nUserID As Integer = App.ShopOwnerUserID()

            ' Left outer join, so a history row still appears when no worker matches. With
            ' m_OrderID = 1050 the text ends in "and a.OrderID=1050". Because this condition is in
            ' the ON clause of a left join it does not drop rows; OnGetWhereSegment applies the
            ' order filter.
            sInnerJoin = TblNmMgr.gHuman_EmployeeStoredValHistory & " a left outer join Human_Worker b on a.RegisterID=b.RegisterID and a.WorkerID=b.WorkerID " & vbCrLf & _
                " and a.OrderID=" & m_OrderID
            Return sInnerJoin

        End Function
        ' 第三段SQL: where 条件:
        Protected Overrides Function OnGetWhereSegment() As String
            Me.MainTable.TableAlias = "a"
            Dim sWhereA, sWhere As String
            ' The base select-all condition, then the order condition, then the user's filter are
            ' combined with AND through MergeWhere_And.
            sWhere = Me.MainTable.GetWhereSegment_SelectAll()
            sWhereA = "a.OrderID=" & m_OrderID
            sWhere = Me.MainTable.MergeWhere_And(sWhere, sWhereA)
            Return Me.MainTable.MergeWhere_And(sWhere, Me.UserFilterWhere)
        End Function
        ' 第四段SQL: 排序:
        Protected Overrides Function OnGetOrderBySegment() As String
            ' Sorts by the worker number from the joined Human_Worker row.
            Return "b.WorkerNo"
        End Function

    End Class

    ''' <summary>
    ''' A column layout with no backing table name. Its amount fields LineAmountDiscount,
    ''' MentionMoney, NonPointedMentionMoney and PointedMentionMoney carry the same names as the sum
    ''' aliases in CWorkerMentionTotalEnquiry's select list.
    ''' </summary>
    Public Class CWorkerMentionFormatTbl
        Inherits TVIPCardTable
        Public Sub New(ByVal oApp As TCommonApplicationLib)
            ' An empty table name is passed, since this table only describes columns.
            MyBase.New(oApp, "")
            Me.TableText = "格式化表格使用"
            Dim oField As TField
            With Me.Fields
                ' ProductID is the key but is hidden from the grid.
                oField = .AddNumericField("ProductID", "ProductID", MyNumericDataType.IDType, 0, 0)
                oField.IsPrimaryKey = True
                oField.ShowInGrid = False
                oField = .AddTextField("WorkerID", "提成员工", 35)
                oField = .AddTextField("ProductCode", "产品编码", 20)
                oField = .AddTextField("ProductName", "产品名称", 35)
                oField = .AddTextField("ShopID", "店铺", 35)
                oField = .AddNumericField("YearID", "年份", MyNumericDataType.IDType, 0, 0)
                oField = .AddNumericField("MonthID", "月份", MyNumericDataType.IDType, 0, 0)

                'MentionMoney 
                oField = .AddNumericField("LineAmountDiscount", "业绩", MyNumericDataType.Amount, 0, 0)
                oField = .AddNumericField("MentionMoney", "提成金额", MyNumericDataType.Amount, 0, 0)
                oField = .AddNumericField("NonPointedMentionMoney", "非指定提成金额", MyNumericDataType.Amount, 0, 0)
                oField = .AddNumericField("PointedMentionMoney", "指定提成金额", MyNumericDataType.Amount, 0, 0)

                ' Date text and customer head counts, split by pointed orders and by gender (male,
                ' female, unknown).
                oField = .AddTextField("LOrderDate", "统计日期", 20)
                oField = .AddNumericField("TotalCount", "总人数", MyNumericDataType.IDType, 0, 0)
                oField = .AddNumericField("PointedCount", "点单", MyNumericDataType.IDType, 0, 0)

                oField = .AddNumericField("MaleCount", "男客", MyNumericDataType.IDType, 0, 0)
                oField = .AddNumericField("FemaleCount", "女客", MyNumericDataType.IDType, 0, 0)
                oField = .AddNumericField("UnknownCount", "未知客", MyNumericDataType.IDType, 0, 0)

                ' The "0" format shows these amounts without decimals.
                oField = .AddNumericField("AchievementAmount", "业绩", MyNumericDataType.Amount, 0, 0)
                oField.TextFormat = "0"
                oField = .AddNumericField("ServiceAmount", "服务", MyNumericDataType.Amount, 0, 0)
                oField.TextFormat = "0"
                oField = .AddNumericField("ProductAmount", "外卖", MyNumericDataType.Amount, 0, 0)
                oField.TextFormat = "0"
                oField = .AddNumericField("TotalAmount", "消费", MyNumericDataType.Amount, 0, 0)
                oField.TextFormat = "0"
            End With
        End Sub
        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
        End Function
        ''' <summary>
        ''' New records are not built from this table; NewTable below returns a
        ''' CWorkerMentionFormatTbl.
        ''' </summary>
        Protected Overloads Overrides Function OnNewRecord() As TRecordBase
            ' 不要实现这个方法，如果以后需要，使用下面的NewTable重定义新的CWorkerMentionFormatTbl
            Return Nothing  ' 不要实现这个方法，如果以后需要，使用下面的NewTable重定义新的CWorkerMentionFormatTbl
        End Function


        ''' <summary>
        ''' Builds a fresh layout table on the same App; per the comments above, this is the way to
        ''' get a new instance.
        ''' </summary>
        Public Overrides Function NewTable() As TTableBase
            Return New CWorkerMentionFormatTbl(Me.App)
        End Function
    End Class

    ''' <summary>
    ''' Lists the history rows that carry a commission, with each row's order number, date, type and
    ''' product, limited to the order types chosen in SalesOrderTypeMgr.
    ''' </summary>
    Public Class CWorkerMentionHeaderEnquiry
        Inherits TMultiTblEnquiry

        ''' <summary>
        ''' Starts empty and is filled only by AddMentionOrderTypes_All or by callers through the
        ''' property. The where segment reads it every time the SQL is built.
        ''' </summary>
        Private m_SalesOrderTypeMgr As New Sales.Order.CSalesOrderTypeMgr
        Public ReadOnly Property SalesOrderTypeMgr() As Sales.Order.CSalesOrderTypeMgr
            Get
                Return m_SalesOrderTypeMgr
            End Get
        End Property
        ''' <summary>
        ''' Clears first, so calling this more than once does not add the types twice.
        ''' </summary>
        Public Sub AddMentionOrderTypes_All()
            SalesOrderTypeMgr.Clear()
            SalesOrderTypeMgr.AddOrderType(Enums.lbeSalesOrderType.销售单)
            SalesOrderTypeMgr.AddOrderType(Enums.lbeSalesOrderType.计次消费单)
            SalesOrderTypeMgr.AddOrderType(Enums.lbeSalesOrderType.销售退货单)
            SalesOrderTypeMgr.AddOrderType(Enums.lbeSalesOrderType.储次单)
            SalesOrderTypeMgr.AddOrderType(Enums.lbeSalesOrderType.规则储值单)
            SalesOrderTypeMgr.AddOrderType(Enums.lbeSalesOrderType.快速储值积分)
        End Sub


        ''' <summary>
        ''' Inserts the order and product display fields into the passed table before EnquiryFields
        ''' looks them up by name.
        ''' </summary>
        Public Sub New(ByVal oWorkerStoredValHistoryTbl As CWorkerStoredValHistoryTblEx)
            MyBase.New(oWorkerStoredValHistoryTbl, lbeEnquiryFieldGetOption.SelectByFlag)
            oWorkerStoredValHistoryTbl.Fields.InsertAfter("OrderID", "OrderNumber", "订单编号", MyDataCategory.TextType, lbeFieldCategory.StdField)
            oWorkerStoredValHistoryTbl.Fields.InsertAfter("OrderNumber", "OrderDate", "销售日期", MyDataCategory.TextType, lbeFieldCategory.StdField)
            oWorkerStoredValHistoryTbl.Fields.InsertAfter("OrderNumber", "OrderType", "订单类型", MyDataCategory.TextType, lbeFieldCategory.StdField)
            oWorkerStoredValHistoryTbl.Fields.InsertAfter("OrderNumber", "TotalAmountDiscount", "充值金额", MyDataCategory.TextType, lbeFieldCategory.StdField)
            oWorkerStoredValHistoryTbl.Fields.InsertAfter("OrderNumber", "TotalAmount", "储值金额", MyDataCategory.TextType, lbeFieldCategory.StdField)
            ' ProductName is given the UserCanUse category, while every other inserted field is
            ' StdField.
            oWorkerStoredValHistoryTbl.Fields.InsertAfter("OrderNumber", "ProductName", "产品名称", MyDataCategory.TextType, lbeFieldCategory.UserCanUse)


            ' ==============================================
            With oWorkerStoredValHistoryTbl.Fields
                EnquiryFields.Clear()
                EnquiryFields.Add(.Item("RegisterID"))
                EnquiryFields.Add(.Item("OrderID"))
                .Item("OrderID").ShowInGrid = False
                EnquiryFields.Add(.Item("OrderNumber"))
                EnquiryFields.Add(.Item("OrderDate"))
                ' Shows the date down to the minute.
                .Item("OrderDate").TextFormat = "yyyy-MM-dd HH:mm"

                EnquiryFields.Add(.Item("OrderType"))
                EnquiryFields.Add(.Item("WorkerID"))
                ' Relabels WorkerID as the commission employee and makes it visible.
                .Item("WorkerID").Text = "提成员工"
                .Item("WorkerID").ShowInGrid = True
                EnquiryFields.Add(.Item("ProductName"))
                EnquiryFields.Add(.Item("LineAmountDiscount"))
                .Item("LineAmountDiscount").ShowInGrid = True
                EnquiryFields.Add(.Item("MentionMoney"))
                .Item("MentionMoney").ShowInGrid = True

                EnquiryFields.Add(.Item("OpUserID"))
                .Item("OpUserID").ShowInGrid = True
                .Item("OpUserID").Hidden = False
                EnquiryFields.Add(.Item("ShopID"))
                .Item("ShopID").ShowInGrid = True
            End With
        End Sub
        Public ReadOnly Property App() As TCommonApplicationLib
            Get
                Return CType(Me.MainTable.App, TCommonApplicationLib)
            End Get
        End Property

        ' =============================================================
        ' 获取SQL语句: 第一段SQL: define the fields to be Selected
        Protected Overrides Function OnGetSelectAllSql() As String
            Me.MainTable.TableAlias = "a"
            Return MyBase.OnGetSelectAllSql()
        End Function

        ' 第二段SQL: 连接段:
        Protected Overrides Function OnGetConnectSegment() As String
            Me.MainTable.TableAlias = "a"
            Dim sInnerJoin As String = ""
            ' The inner join keeps only history rows that have a matching sales order header b,
            ' which the order-type filter needs. The left join on product c keeps rows that have
            ' no product.
            sInnerJoin = TblNmMgr.gHuman_EmployeeStoredValHistory & " a inner join " & TblNmMgr.gSales_SalesOrderHeader & " b on a.RegisterID=b.RegisterID and a.OrderID=b.OrderID" & vbCrLf & " left outer join " & _
                     TblNmMgr.gProd_Product & " c on a.RegisterID=c.RegisterID and a.ProductID=c.ProductID"
            Return sInnerJoin

        End Function
        ' 第三段SQL: where 条件:
        Protected Overrides Function OnGetWhereSegment() As String
            Me.MainTable.TableAlias = "a"
            ' The order-type condition is written against alias "b", the sales order header. The
            ' MentionMoney<>0 test drops rows that carry no commission.
            Dim sWhereSaleType As String = SalesOrderTypeMgr.GetOrderTypeWhere("b")
            Dim sWhere As String = MainTable.MergeWhere_And(MainTable.GetWhereSegment_SelectAll(), MainTable.MergeWhere_And(sWhereSaleType, "a.MentionMoney<>0"))
            Return MainTable.MergeWhere_And(sWhere, Me.UserFilterWhere)
        End Function
        ' 第四段SQL: 排序:
        Protected Overrides Function OnGetOrderBySegment() As String
            ' Sorts by OrderID descending.
            Return "a.OrderID desc"
        End Function


    End Class

    ''' <summary>
    ''' Sums commission per shop and worker with hand-built SQL, then groups and sorts by ShopID and
    ''' WorkerID.
    ''' </summary>
    Public Class CWorkerMentionTotalEnquiry
        Inherits TSepcialSqlEnquiry

        ''' <summary>
        ''' Created on first request and reused after that. It is a separate instance from the
        ''' layout table the constructor gives to the base.
        ''' </summary>
        Private m_WorkerMentionFormatTbl As CWorkerMentionFormatTbl
        Public Function GetWorkerMentionFormatTbl() As CWorkerMentionFormatTbl
            If m_WorkerMentionFormatTbl Is Nothing Then
                m_WorkerMentionFormatTbl = New CWorkerMentionFormatTbl(CType(Me.App, TCommonApplicationLib))
            End If
            Return m_WorkerMentionFormatTbl
        End Function
        Public Sub New(ByVal oWorkerStoredValHistoryTbl As CWorkerStoredValHistoryTblEx)
            MyBase.New(oWorkerStoredValHistoryTbl, New CWorkerMentionFormatTbl(oWorkerStoredValHistoryTbl.App))
        End Sub

        ' 第二段SQL: 连接段:
        Protected Overrides Function OnGetConnectSegment() As String
            ' The alias is cleared because every column in this SQL is unqualified.
            Me.MainTable.TableAlias = ""
            Dim sInnerJoin As String = ""
            ' Includes the "from" keyword itself, because OnGetSelectAllSql joins the segments
            ' without adding keywords.
            sInnerJoin = " from " & "Human_EmployeeStoredValHistory"
            Return sInnerJoin

        End Function
        ' 第四段SQL: 排序:
        Protected Overrides Function OnGetGroupBySegment() As String
            ' Groups by the same two plain columns that the select list outputs next to the sums.
            Return "group by ShopID,WorkerID"
        End Function
        Protected Overrides Function OnGetOrderBySegment() As String
            Return "order by ShopID,WorkerID"
        End Function


        Protected Overrides Function OnGetSelectAllSql() As String
            ' Builds the statement as select list, from, where, group by and order by, each part
            ' on its own line.
            Return Me.OnGetSelectedFieldList() & vbCrLf & " " & Me.OnGetConnectSegment() & vbCrLf & " " & Me.OnGetWhereSegment() & vbCrLf & " " & Me.OnGetGroupBySegment() & vbCrLf & " " & Me.OnGetOrderBySegment()
        End Function
        Protected Overrides Function OnGetSelectedFieldList() As String
            Dim sFieldList As String = ""

            Dim App As TVIPCardApplicationLib = CType(Me.App, TVIPCardApplicationLib)
            ' Service-profession registrations also sum the pointed and non-pointed commission,
            ' matching two more columns in CWorkerMentionFormatTbl.
            If App.RegistryInfo.IsServiceProfession Then
                sFieldList = "select ShopID,WorkerID,sum(LineAmountDiscount) as LineAmountDiscount,sum(MentionMoney) as MentionMoney,sum(NonPointedMentionMoney) as NonPointedMentionMoney,sum(PointedMentionMoney) as PointedMentionMoney"
            Else
                sFieldList = "select ShopID,WorkerID,sum(LineAmountDiscount) as LineAmountDiscount,sum(MentionMoney) as MentionMoney"
            End If
            Return sFieldList
        End Function

        Protected Overrides Function OnGetWhereSegment() As String
            Dim sWhere As String
            ' Zero-commission rows are removed before grouping. For example, a worker with rows of
            ' 10, 0 and -3 is summed from two rows to 7.
            sWhere = Me.MergeWhere_And(Me.MainTable.GetWhereSegment_SelectAll(), "MentionMoney<>0")
            Return TTableBase.ValidatedWhere(Me.MainTable.MergeWhere_And(sWhere, Me.UserFilterWhere))
        End Function
    End Class

End Namespace
