Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales.Order
''' <summary>
''' 销售订单明细 (Sales_SalesOrderDetail): the lines of the header table's current order, numbered
''' 1..n within the order. Quantities, prices and amounts are per line; DiscountFactor is the
''' multiplier applied to UnitPrice (0.9 = 90%), ScoreFactor/SysScoreFactor the points per amount.
''' The product's code and name are read with the lines.
''' </summary>
Public Class CSalesOrderDetailTbl
    Inherits Sales.TKeyLineDetailTbl

    ''' <summary>
    ''' This overload stores lines under the default table name. The next overload lets a caller use
    ''' another table with the same columns.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oHeaderRecord As TVIPCardRecord)
        Me.New(oApp, "Sales_SalesOrderDetail", oHeaderRecord)
    End Sub

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String, ByVal oSalesOrderHeaderRecord As TVIPCardRecord)
        ' The key "OrderID" links each line to the header record's OrderID.
        MyBase.New(oApp, sTableName, oSalesOrderHeaderRecord, "OrderID", "OrderID")
        TableText = "销售订单明细"
        With Fields
            Dim oField As TField
            oField = .AddNumericField("ProductID", "商品", MyNumericDataType.Integer, 0, 0)
            oField = .AddNumericField("QtyOrdered", "数量", MyNumericDataType.Single, 0, 0)
            oField = .AddNumericField("QtyPresent", "赠送数量", MyNumericDataType.Single, 0, 0)
            oField = .AddNumericField("QtyRejected", "退货数量", MyNumericDataType.Single, 0, 0)
            oField = .AddNumericField("UnitPrice", "单价", MyNumericDataType.Money, 0, 0)
            oField = .AddNumericField("UnitPriceDiscount", "折后单价", MyNumericDataType.Money, 0, 0)
            oField = .AddNumericField("DiscountFactor", "折扣", MyNumericDataType.Single, 0, 0)
            ' The hidden columns hold a pointed discount, the users who authorised the discount
            ' and the gift, the system score factor and points, and the pointed-worker flag. These
            ' are stored with the line but not shown in the grid.
            oField = .AddNumericField("DiscountFactorPointed", "指定折扣", MyNumericDataType.Single, 0, 0)
            oField.ShowInGrid = False
            oField = .AddNumericField("DiscountUserID", "折扣授权人", MyNumericDataType.Integer, 0, 0)
            oField.ShowInGrid = False
            oField = .AddNumericField("PresentUserID", "赠送授权人", MyNumericDataType.Integer, 0, 0)
            oField.ShowInGrid = False
            oField = .AddNumericField("PresentAmount", "赠送金额", MyNumericDataType.Money, 0, 0)
            oField = .AddNumericField("LineAmount", "金额", MyNumericDataType.Money, 0, 0)
            oField = .AddNumericField("LineAmountDiscount", "折后金额", MyNumericDataType.Money, 0, 0)
            oField = .AddNumericField("ScoreFactor", "积分比例", MyNumericDataType.Single, 0, 0)
            oField = .AddNumericField("SysScoreFactor", "系统积分比例", MyNumericDataType.Single, 0, 0)
            oField.ShowInGrid = False
            oField = .AddNumericField("StoredScoreQty", "积分", MyNumericDataType.Single, 0, 0)
            oField = .AddNumericField("StoredSysScoreQty", "系统积分", MyNumericDataType.Single, 0, 0)
            oField.ShowInGrid = False
            oField = .AddNumericField("MentionMoney", "提成", MyNumericDataType.Money, 0, 0)
            oField = .AddNumericField("SalesWorkerID", "销售员", MyNumericDataType.Integer, 0, 0)
            oField = .AddNumericField("SalesWorkerPointed", "指定销售员", MyNumericDataType.Byte, 0, 0)
            oField.ShowInGrid = False
            ' ProductName and ProductCode are not columns of the line table. They come from
            ' Prod_Product through the join in OnGetConnectSegment.
            .InsertAfter("ProductID", "ProductName", "产品名称", MyDataCategory.TextData, lbeFieldCategory.RelatedFromTypeTable1)
            .InsertAfter("ProductID", "ProductCode", "产品编码", MyDataCategory.TextData, lbeFieldCategory.RelatedFromTypeTable1)
        End With
        ' The alias "a" must match the alias used in the join text of OnGetConnectSegment.
        TableAlias = "a"
    End Sub

    ''' <summary>
    ''' The order whose lines these are (the header table's current record).
    ''' </summary>
    Public ReadOnly Property SalesOrderHeaderRecord() As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord
        Get
            ' ParentRecord is converted with CType. A parent of another record type raises an
            ' InvalidCastException here, while Nothing is returned as Nothing.
            Return CType(ParentRecord, CSalesOrderHeaderTbl.CSalesOrderHeaderRecord)
        End Get
    End Property

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CSalesOrderDetailRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        ' TableName is passed on, so a copy made from the second constructor keeps the same table.
        Return New CSalesOrderDetailTbl(App, TableName, ParentRecord)
    End Function

    Public Overrides Function OnGetConnectSegment() As String
        ' The alias is set again because the join below names the line table as "a" and the
        ' product table as "b".
        TableAlias = "a"
        ' A left outer join keeps every line even when no product row matches its RegisterID and
        ' ProductID.
        Return TableName & " a left outer join Prod_Product b on a.RegisterID=b.RegisterID and a.ProductID=b.ProductID"
    End Function

    ''' <summary>
    ''' True when any order line (of any order, recycled ones included) sells the product.
    ''' </summary>
    Public Shared Function gCheckExistOfProductID(ByVal oApp As TCommonApplicationLib, ByVal nProductID As Integer) As Boolean
        ' The table name is fixed. Lines kept under another table name through the second
        ' constructor are not searched.
        Return TVIPCardTable.gExists(oApp, "Sales_SalesOrderDetail", "ProductID=" & nProductID)
    End Function

    Public Class CSalesOrderDetailRecord
        Inherits TKeyLineDetailRecord

        Public ProductID As Integer = 0
        Public ProductCode As String = ""
        Public ProductName As String = ""
        Public QtyOrdered As Single = 0
        Public QtyPresent As Single = 0
        Public QtyRejected As Single = 0
        Public UnitPrice As Single = 0
        Public UnitPriceDiscount As Single = 0
        ''' <summary>
        ''' A DiscountFactor of 1 leaves the unit price as it is.
        ''' </summary>
        Public DiscountFactor As Single = 1
        Public DiscountFactorPointed As Single = 0
        Public DiscountUserID As Integer = 0
        Public PresentUserID As Integer = 0
        Public PresentAmount As Single = 0
        Public LineAmount As Single = 0
        Public LineAmountDiscount As Single = 0
        Public ScoreFactor As Single = 0
        Public SysScoreFactor As Single = 0
        Public StoredScoreQty As Single = 0
        Public StoredSysScoreQty As Single = 0
        Public MentionMoney As Single = 0
        Public SalesWorkerID As Integer = 0
        ''' <summary>
        ''' This Boolean is stored as 1 or 0 in the Byte column SalesWorkerPointed.
        ''' </summary>
        Public SalesWorkerPointed As Boolean = False
        ''' <summary>
        ''' Caller data kept with the line while an order is worked out (e.g. its stock record).
        ''' </summary>
        Public Tag As Object = Nothing

        Public Sub New(ByVal oTable As CSalesOrderDetailTbl)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' The order's ID is the parent key of the line.
        ''' </summary>
        Public ReadOnly Property OrderID() As Long
            Get
                Return ParentKeyID
            End Get
        End Property

        ''' <summary>
        ''' When bRecordToField is True, the members are copied into the fields. When it is False,
        ''' they are read back. Tag is not synced, so it is never saved and never reloaded.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("ProductID").Value = ProductID
                    .Item("ProductCode").Value = ProductCode
                    .Item("ProductName").Value = ProductName
                    .Item("QtyOrdered").Value = QtyOrdered
                    .Item("QtyPresent").Value = QtyPresent
                    .Item("QtyRejected").Value = QtyRejected
                    .Item("UnitPrice").Value = UnitPrice
                    .Item("UnitPriceDiscount").Value = UnitPriceDiscount
                    .Item("DiscountFactor").Value = DiscountFactor
                    .Item("DiscountFactorPointed").Value = DiscountFactorPointed
                    .Item("DiscountUserID").Value = DiscountUserID
                    .Item("PresentUserID").Value = PresentUserID
                    .Item("PresentAmount").Value = PresentAmount
                    .Item("LineAmount").Value = LineAmount
                    .Item("LineAmountDiscount").Value = LineAmountDiscount
                    .Item("ScoreFactor").Value = ScoreFactor
                    .Item("SysScoreFactor").Value = SysScoreFactor
                    .Item("StoredScoreQty").Value = StoredScoreQty
                    .Item("StoredSysScoreQty").Value = StoredSysScoreQty
                    .Item("MentionMoney").Value = MentionMoney
                    .Item("SalesWorkerID").Value = SalesWorkerID
                    ' IIf turns the Boolean into 1 or 0 for the Byte column.
                    .Item("SalesWorkerPointed").Value = IIf(SalesWorkerPointed, 1, 0)
                Else
                    ProductID = .Item("ProductID").Value
                    ProductCode = .Item("ProductCode").Value
                    ProductName = .Item("ProductName").Value
                    QtyOrdered = .Item("QtyOrdered").Value
                    QtyPresent = .Item("QtyPresent").Value
                    QtyRejected = .Item("QtyRejected").Value
                    UnitPrice = .Item("UnitPrice").Value
                    UnitPriceDiscount = .Item("UnitPriceDiscount").Value
                    DiscountFactor = .Item("DiscountFactor").Value
                    DiscountFactorPointed = .Item("DiscountFactorPointed").Value
                    DiscountUserID = .Item("DiscountUserID").Value
                    PresentUserID = .Item("PresentUserID").Value
                    PresentAmount = .Item("PresentAmount").Value
                    LineAmount = .Item("LineAmount").Value
                    LineAmountDiscount = .Item("LineAmountDiscount").Value
                    ScoreFactor = .Item("ScoreFactor").Value
                    SysScoreFactor = .Item("SysScoreFactor").Value
                    StoredScoreQty = .Item("StoredScoreQty").Value
                    StoredSysScoreQty = .Item("StoredSysScoreQty").Value
                    MentionMoney = .Item("MentionMoney").Value
                    SalesWorkerID = .Item("SalesWorkerID").Value
                    ' CInt is used so that any nonzero stored value reads back as True, not only
                    ' 1.
                    SalesWorkerPointed = CInt(.Item("SalesWorkerPointed").Value) <> 0
                End If
            End With
        End Sub
    End Class
End Class
End Namespace
