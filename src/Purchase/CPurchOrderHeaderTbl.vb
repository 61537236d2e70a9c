Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums

Namespace Purchase
''' <summary>
''' 采购单据表头 (Purch_OrderHeader): one row per purchase, return or stock adjustment order of a
''' shop, with its vendor, date and total; the lines are in Purch_OrderDetail. CPurchOrderEnquiry
''' lists the headers.
''' </summary>
Public Class CPurchOrderHeaderTbl
    Inherits TVIPCardTable

    ''' <summary>
    ''' PurchaseOrderID alone is the key. ShopID may not be null, and new records fill it from the
    ''' operator's shop.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Purch_OrderHeader")
        TableText = "采购单据"
        Dim f As TField
        With Fields
            f = .AddNumericField("PurchaseOrderID", "单据编号", MyNumericDataType.[Integer], 0, 0)
            f.IsPrimaryKey = True
            ' Stored as a TinyInt. The combo maps the four lbePurchOrderType values to the
            ' captions for purchase, return, transfer-in and transfer-out orders.
            f = .AddNumericField("OrderType", "单据类型", MyNumericDataType.TinyInt, 0, 0)
            f.ComboBoxFillItems.Add(lbePurchOrderType.PurchaseOrder, "采购单", "")
            f.ComboBoxFillItems.Add(lbePurchOrderType.RejectedOrder, "退货单", "")
            f.ComboBoxFillItems.Add(lbePurchOrderType.AdjustInOrder, "调入单", "")
            f.ComboBoxFillItems.Add(lbePurchOrderType.AdjustOutOrder, "调出单", "")
            f = .AddNumericField("ShopID", "店面", MyNumericDataType.[Integer], 0, 0)
            f.IsAllowNull = False
            .AddNumericField("VendorID", "供应商", MyNumericDataType.[Integer], 0, 0)
            .AddDateTimeField("OrderDate", "单据日期", False)
            .AddNumericField("TotalAmount", "合计金额", MyNumericDataType.Money, 0, 0)
            .AddTextField("OrderNote", "备注", 70)
        End With
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CPurchOrderHeaderRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CPurchOrderHeaderTbl(App)
    End Function

    Public Class CPurchOrderHeaderRecord
        Inherits TVIPCardRecord
        Public PurchaseOrderID As Integer = 0
        ''' <summary>
        ''' New orders default to purchase orders.
        ''' </summary>
        Public OrderType As lbePurchOrderType = lbePurchOrderType.PurchaseOrder
        Public ShopID As Integer = 0
        Public VendorID As Integer = 0
        ''' <summary>
        ''' Set to Now when the record object is created, not when it is saved. Loading a row
        ''' replaces it.
        ''' </summary>
        Public OrderDate As Date = Now
        Public TotalAmount As Single = 0
        Public OrderNote As String = ""

        ''' <summary>
        ''' The operator's shop is the starting value. SyncWithFields overwrites it when a stored
        ''' row is loaded.
        ''' </summary>
        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
            ShopID = App.OpShopID
        End Sub

        ''' <summary>
        ''' True copies the record's values into the table's fields for writing. False copies the
        ''' field values back after a row is read.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("PurchaseOrderID").Value = PurchaseOrderID
                    .Item("OrderType").Value = OrderType
                    .Item("ShopID").Value = ShopID
                    .Item("VendorID").Value = VendorID
                    .Item("OrderDate").Value = OrderDate
                    .Item("TotalAmount").Value = TotalAmount
                    .Item("OrderNote").Value = OrderNote
                Else
                    PurchaseOrderID = .Item("PurchaseOrderID").Value
                    OrderType = .Item("OrderType").Value
                    ShopID = .Item("ShopID").Value
                    VendorID = .Item("VendorID").Value
                    OrderDate = .Item("OrderDate").Value
                    TotalAmount = .Item("TotalAmount").Value
                    OrderNote = .Item("OrderNote").Value
                End If
            End With
        End Sub

        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' An order keeps any ID it already has. Otherwise it takes the table's highest ID plus
            ' one: with a highest ID of 57, the new order gets 58. The sum is a Long and is
            ' narrowed with CInt.
            If PurchaseOrderID < 1 Then PurchaseOrderID = CInt(Table.GetMaxID("PurchaseOrderID") + 1L)
        End Sub
    End Class
End Class
End Namespace
