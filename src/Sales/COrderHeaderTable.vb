' Defines the order header table and its record. The table declares the order columns and their
' display settings, limits the default listing to the last seven days, sorts it by order date
' newest first, and issues sequential zero-padded order numbers. Each COrderHeaderRecord copies
' its public members to and from the table's fields through SyncWithFields. A record lazily owns a
' detail table, and it saves that table only after the header submit succeeds.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Namespace Sales
Public Class COrderHeaderTable
    Inherits TVIPCardTable
    ''' <summary>
    ''' When set, OnGetWhereSegment_SelectAll returns this text as is. When empty, the default
    ''' seven-day date window is used.
    ''' </summary>
    Protected m_GetSelectAll_WhereSql As String = ""
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        ' Binds to the fixed header table name. The protected overload lets a derived class reuse
        ' the same column layout on another table.
        Me.New(oApp, "VIP_OR01H100")
    End Sub

    Protected Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String)
        MyBase.New(oApp, sTableName)
        '
        With Fields
            ' Ten characters wide, which matches the ten-digit padding in CreateNewOrderNumber.
            With .AddTextField("FNORDERNUMBER", "订单编号", 10)
                .IsPrimaryKey = True              '订单编号
            End With

            ' The stored codes 0 to 2 are the values that the record reads and writes as
            ' lbeOrderType.
            With .AddNumericField("FNORDERTYPE", "订单类型", MyNumericDataType.TinyInt)
                With .ComboBoxFillItems
                    .Add(0, "商品消费")
                    .Add(1, "服务消费")
                    .Add(2, "积分换礼")
                End With
            End With

            ' Setting Text replaces the caption given in the AddTextField call for display.
            With .AddTextField("FNCARDNOINV", "会员卡号Inv", 10)
                .Text = "会员卡号"
            End With
            With .AddTextField("FNCARDNODEL", "会员卡号Del", 10)
                .ShowInGrid = False
            End With

            ' Payment codes 0 to 4 round-trip through the record's lbeTermsPayment member.
            With .AddNumericField("FNTERMSPAYMENT", "支付方式 ", MyNumericDataType.TinyInt)
                With .ComboBoxFillItems
                    .Add(0, "卡支付")
                    .Add(1, "CashIncome")
                    .Add(2, "信用卡付")
                    .Add(3, "现金券付")
                    .Add(4, "联合支付")
                End With
            End With

            With .AddNumericField("FNWAYOFDEL", "送货方式", MyNumericDataType.TinyInt)
                .ShowInGrid = False
            End With

            With .AddDateTimeField("FNORDERDATE", "订单日期", False)
                .Text = "消费日期"
                ' Shows the date down to minutes and drops seconds.
                .TextFormat = "yyyy-MM-dd HH:mm"
            End With

            With .AddDateTimeField("FNDELDATE", "交货日期", False)
                .ShowInGrid = False
            End With

            With .AddTextField("FNSALESMANNO", "销售人", 20)

            End With

            With .AddNumericField("FNORDDISCOUNT", "订单折扣", MyNumericDataType.Money)
                .ShowInGrid = False
            End With

            With .AddTextField("FNINVOICENO", "发票号码", 10)
                .ShowInGrid = False
            End With

            With .AddDateTimeField("FNINVOICEQUOT", "发票日期", False)
                .ShowInGrid = False
            End With

            With .AddNumericField("FNTotalQtyOrdered", "订单产品数量", MyNumericDataType.Money)
                .ShowInGrid = False
            End With

            With .AddNumericField("FNTotalAmount", "订单金额", MyNumericDataType.Money)
            End With

            With .AddNumericField("FNTotalActualAmount", "折后金额", MyNumericDataType.Money)
            End With

            With .AddNumericField("FNTotalScoreQty", "订单积分", MyNumericDataType.Money)
            End With

            With .AddTextField("FNREMARK", "备注", 35)

            End With

            ' A Boolean column whose combo items label 0 and 1. The record holds it as
            ' lbeRecordFlag.
            With .AddNumericField("FNDeleteFlag", "删除标记", MyNumericDataType.Boolean)
                .ShowInGrid = False
                With .ComboBoxFillItems
                    .Add(0, "正常")
                    .Add(1, "删除")
                End With
            End With

            With .AddTextField("FNReference", "被退货订单号", 10)
                .ShowInGrid = False

            End With

            AddInsertModifyTimeFds()
        End With
    End Sub

    ''' <summary>
    ''' Builds a window from exactly seven days before the current moment up to that moment. For
    ''' example, 10:00 on a Friday yields the previous Friday 10:00 through this Friday 10:00. CStr
    ''' formats both dates with the current culture's settings before they are embedded in the SQL.
    ''' </summary>
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        If Len(m_GetSelectAll_WhereSql) > 0 Then
            Return m_GetSelectAll_WhereSql
        End If

        Dim dnow As DateTime = Now
        Dim d As DateTime = DateAdd(DateInterval.Day, -7, dnow)
        Return "FNORDERDATE between " & DB.AddC(CStr(d)) & " and " & DB.AddC(CStr(dnow))

    End Function

    ''' <summary>
    ''' Ignores both arguments and always sorts the newest orders first.
    ''' </summary>
    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        Return "order by FNORDERDATE desc"
    End Function

    ''' <summary>
    ''' Returns False without generating any values.
    ''' </summary>
    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' This factory makes the records this table creates COrderHeaderRecord instances.
    ''' </summary>
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New COrderHeaderRecord(Me)
    End Function


    ''' <summary>
    ''' Always builds a table over the default name through the public constructor.
    ''' </summary>
    Public Overrides Function NewTable() As TTableBase
        Return New COrderHeaderTable(App)
    End Function

    ''' <summary>
    ''' Takes the numeric maximum of the existing order numbers and adds one, then pads the result
    ''' to ten digits. For example, a maximum of 42 gives "0000000043". The cast compares the
    ''' numbers numerically, not as text.
    ''' </summary>
    Public Function CreateNewOrderNumber() As String
        Dim i As Long = GetMaxID("cast(FNORDERNUMBER as bigint)") + 1
        Return Format(i, "0000000000")
    End Function

    Public Class COrderHeaderRecord
        Inherits TVIPCardRecord

        ''' <summary>
        ''' Each public member below mirrors one column declared in the table constructor.
        ''' SyncWithFields copies them in both directions.
        ''' </summary>
        Public FNOrderNumber As String = ""
        Public FNOrderType As lbeOrderType = lbeOrderType.ProductConsume
        Public FNCardNoInv As String = ""
        Public FNCardNoDel As String = ""
        Public FNTermsPayment As lbeTermsPayment = lbeTermsPayment.MemberCard
        Public FNWayOfDel As Int16 = 0
        Public FNOrderDate As DateTime = Now
        Public FNDeldate As DateTime = Now
        Public FNSalesManNo As String = ""
        Public FNOrdDiscount As Single = 0.0
        Public FNInvoiceNo As String = ""
        Public FNInvoiceQuot As DateTime = Now
        Public FNRemark As String = ""
        Public FNTotalQtyOrdered As Single = 0.0
        Public FNTotalScoreQty As Single = 0.0
        Public FNTotalAmount As Single = 0.0
        Public FNTotalActualAmount As Single = 0.0
        Public FNDeleteFlag As lbeRecordFlag = lbeRecordFlag.Normal
        Public FNReference As String = ""

        Public ShouldSubMoney As Single = 0.0

        ''' <summary>
        ''' Resets only the four total members. Discount, payment and the other header values keep
        ''' their current values.
        ''' </summary>
        Public Sub EmptyTotalValues()
            FNTotalActualAmount = 0
            FNTotalAmount = 0
            FNTotalQtyOrdered = 0
            FNTotalScoreQty = 0
        End Sub

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' FNOrderNumber is assigned before GetDetail so the number is present during that call.
        ''' </summary>
        Public Sub New(ByVal oTable As TTableBase, ByVal sFNOrderNumber As String)
            MyBase.New(oTable)

            FNOrderNumber = sFNOrderNumber
            GetDetail()
            FNOrderNumber = sFNOrderNumber  '处理Id字段，在保存后会被修改，所以这里赋初值
        End Sub

        ''' <summary>
        ''' Created on first use through OrderDetailTbl. Callers should use the property rather than
        ''' this field.
        ''' </summary>
        Protected m_OrderDetailTbl As COrderDetailTable = Nothing
        Private m_MemberRecord As CMemberTbl.CMemberRecord

        Public ReadOnly Property OrderDetailTbl() As COrderDetailTable
            Get
                ' The detail table is constructed with this record as its argument. It is reused
                ' for the life of the record.
                If m_OrderDetailTbl Is Nothing Then
                    m_OrderDetailTbl = New COrderDetailTable(Me)
                End If
                Return m_OrderDetailTbl
            End Get
        End Property

        ''' <summary>
        ''' Submits the header through the base first. The details are saved only when that
        ''' succeeds, so a failed header never writes detail rows.
        ''' </summary>
        Public Overrides Function SubmitExtend(Optional ByVal bPopupErrMsg As Boolean = True) As Boolean
            Dim bSuc As Boolean = MyBase.SubmitExtend(bPopupErrMsg)
            If bSuc Then
                OrderDetailTbl.SaveAllRecords()
                ' Any error collected after the details are saved turns the result into failure,
                ' even though the header submit already succeeded.
                If DB.Errors.Count > 0 Then
                    bSuc = False
                End If

                ' The popup is shown only when the caller asks for it. Callers passing False must
                ' inspect the error collection themselves.
                If bPopupErrMsg Then
                    DB.DisplayErrorMsgIfExist()
                End If

            End If

            Return bSuc

            'end of submit extend
        End Function

        ''' <summary>
        ''' Adds no checks of its own and returns the base result.
        ''' </summary>
        Protected Overrides Function OnBeforeDelete() As Boolean
            Return MyBase.OnBeforeDelete
        End Function

        ''' <summary>
        ''' True pushes the member values into the table fields, and False pulls them back. The base
        ''' runs first in both directions. A new column needs a line in both branches, or it will
        ''' not round-trip.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)

            With Me.Table.Fields
                If bRecordToField Then
                    'record-->fileds
                    .ItemUCase("FNORDERNUMBER").Value = FNOrderNumber
                    .ItemUCase("FNORDERTYPE").Value = FNOrderType
                    .ItemUCase("FNCARDNOINV").Value = FNCardNoInv
                    .ItemUCase("FNCARDNODEL").Value = FNCardNoDel
                    .ItemUCase("FNTERMSPAYMENT").Value = FNTermsPayment
                    .ItemUCase("FNWAYOFDEL").Value = FNWayOfDel
                    .ItemUCase("FNORDERDATE").Value = FNOrderDate
                    .ItemUCase("FNDELDATE").Value = FNDeldate
                    .ItemUCase("FNSALESMANNO").Value = FNSalesManNo
                    .ItemUCase("FNORDDISCOUNT").Value = FNOrdDiscount
                    .ItemUCase("FNINVOICENO").Value = FNInvoiceNo
                    .ItemUCase("FNINVOICEQUOT").Value = FNInvoiceQuot
                    .ItemUCase("FNREMARK").Value = FNRemark
                    .ItemUCase("FNTotalQtyOrdered").Value = FNTotalQtyOrdered
                    .ItemUCase("FNTotalScoreQty").Value = FNTotalScoreQty
                    .ItemUCase("FNTotalAmount").Value = FNTotalAmount
                    .ItemUCase("FNTotalActualAmount").Value = FNTotalActualAmount
                    .ItemUCase("FNDeleteFlag").Value = FNDeleteFlag
                    .ItemUCase("FNReference").Value = FNReference
                Else
                    'fileds-->record

                    FNOrderNumber = .ItemUCase("FNORDERNUMBER").Value
                    ' The field Value is converted on assignment into the member's type, such as
                    ' an enum, Int16, Single or DateTime.
                    FNOrderType = .ItemUCase("FNORDERTYPE").Value
                    FNCardNoInv = .ItemUCase("FNCARDNOINV").Value
                    FNCardNoDel = .ItemUCase("FNCARDNODEL").Value
                    FNTermsPayment = .ItemUCase("FNTERMSPAYMENT").Value
                    FNWayOfDel = .ItemUCase("FNWAYOFDEL").Value
                    FNOrderDate = .ItemUCase("FNORDERDATE").Value
                    FNDeldate = .ItemUCase("FNDELDATE").Value
                    FNSalesManNo = .ItemUCase("FNSALESMANNO").Value
                    FNOrdDiscount = .ItemUCase("FNORDDISCOUNT").Value
                    FNInvoiceNo = .ItemUCase("FNINVOICENO").Value
                    FNInvoiceQuot = .ItemUCase("FNINVOICEQUOT").Value
                    FNRemark = .ItemUCase("FNREMARK").Value
                    FNTotalQtyOrdered = .ItemUCase("FNTotalQtyOrdered").Value
                    FNTotalScoreQty = .ItemUCase("FNTotalScoreQty").Value
                    FNTotalAmount = .ItemUCase("FNTotalAmount").Value
                    FNTotalActualAmount = .ItemUCase("FNTotalActualAmount").Value
                    FNDeleteFlag = .ItemUCase("FNDeleteFlag").Value
                    FNReference = .ItemUCase("FNReference").Value
                End If

            End With
            'end of sync
        End Sub

        Public Overrides Sub GenerateValuesForNewRecord()


            ' The base runs first, so the assignments below override anything it set for the same
            ' members.
            MyBase.GenerateValuesForNewRecord()

            '
            '生成一个新的订单号
            '


            FNOrderNumber = CType(Table, COrderHeaderTable).CreateNewOrderNumber()
            ' The invoice number and remark get placeholder texts rather than empty strings. The
            ' dates are all set to the current time.
            FNSalesManNo = ""
            FNOrderDate = Now
            FNInvoiceNo = "---"
            FNInvoiceQuot = Now
            FNDeldate = Now
            FNRemark = "***Empty***"

        End Sub

        ''' <summary>
        ''' Adds nothing beyond the base behaviour.
        ''' </summary>
        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub

    End Class
End Class
End Namespace
