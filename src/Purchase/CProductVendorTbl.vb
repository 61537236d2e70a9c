' Maps the product–vendor link table as a detail table owned by one vendor record, so every row
' belongs to the vendor passed to the constructor. The table declares its columns with VendorID
' plus ProductID as the key, and its record class copies them to and from the record's fields. The
' vendor ID is never stored on a record; it is read through the table from the parent vendor
' record. Loading, deleting and selecting are all filtered to that parent's VendorID.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbsDataAccess
Imports myDataAccess.lbPDO

Imports lbDataAccessHelper.lbnUtilities

Namespace Purchase
Public Class CProductVendorTbl
    Inherits TDetailTable

    ''' <summary>
    ''' One product-vendor row; every member except VendorID is a plain field that SyncWithFields
    ''' copies to or from the table's Fields.
    ''' </summary>
    Public Class CProductVendorRecord
        Inherits TVIPCardRecord

        Public ProductID As Integer = 0
        ''' <summary>
        ''' Not stored per record: it is read each time from the owning table's parent vendor
        ''' record, so every record in a table reports the same vendor.
        ''' </summary>
        Public ReadOnly Property VendorID() As Integer
            Get
                Return CType(Table, CProductVendorTbl).VerdorRecord.VendorID
            End Get
        End Property


        '以下字段在ProductVendor中定义。但在PurchaseOrderDetail表中有定义。

        Public AverageLeadTime As Integer = 0 '预期收货，一般是1
        Public StandardPrice As Double = 0.0  '标准价
        Public LastReceiptCost As Double = 0.0 '最后收货成本。商品的最后成本会同步到ProductForSaleDetail中
        Public LastReceiptDate As DateTime = CFormat.ZeroDate() '最后收货日期
        Public MinQtyOrdered As Integer = 0 '最小订购数量
        Public MaxQtyOrdered As Integer = 0 '最大订购数量
        Public OnQtyOrdered As Integer = 0  '订单数量-没有地址

        '//-----最小出货单代码（和FM_ProductForSaleDetail表相同）
        Public UnitMeasureCode As Integer = 0

        ''' <summary>
        ''' The owning table must convert to TVIPCardTable, because the base constructor receives it
        ''' through CType.
        ''' </summary>
        Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase)

            MyBase.New(CType(oTable, TVIPCardTable))
        End Sub

        ''' <summary>
        ''' When bRecordToField is True, values go from this record into Table.Fields, ready for
        ''' saving. When it is False, values are loaded from the fields into this record. The base
        ''' class syncs its own members first.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)

            With Table.Fields
                If bRecordToField Then
                    .Item("ProductID").Value = Me.ProductID
                    .Item("VendorID").Value = Me.VendorID
                    .Item("AverageLeadTime").Value = AverageLeadTime
                    .Item("StandardPrice").Value = StandardPrice
                    .Item("LastReceiptCost").Value = LastReceiptCost
                    .Item("LastReceiptDate").Value = LastReceiptDate
                    .Item("MinQtyOrdered").Value = MinQtyOrdered
                    .Item("MaxQtyOrdered").Value = MaxQtyOrdered
                    .Item("OnQtyOrdered").Value = OnQtyOrdered
                    .Item("UnitMeasureCode").Value = UnitMeasureCode
                Else

                    ' VendorID is written out but never read back in; on load it keeps coming from
                    ' the parent vendor record.
                    ProductID = .Item("ProductID").Value
                    AverageLeadTime = .Item("AverageLeadTime").Value
                    StandardPrice = .Item("StandardPrice").Value
                    LastReceiptCost = .Item("LastReceiptCost").Value
                    LastReceiptDate = .Item("LastReceiptDate").Value
                    MinQtyOrdered = .Item("MinQtyOrdered").Value
                    MaxQtyOrdered = .Item("MaxQtyOrdered").Value
                    OnQtyOrdered = .Item("OnQtyOrdered").Value
                    UnitMeasureCode = .Item("UnitMeasureCode").Value
                End If
            End With
        End Sub



        Protected Overrides Function OnBeforeDelete() As Boolean
            Return MyBase.OnBeforeDelete()
        End Function


        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
        End Sub

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub
    End Class


    ''' <summary>
    ''' Rows are identified by the VendorID and ProductID key, so the base line-numbering step is
    ''' skipped.
    ''' </summary>
    Public Overrides Sub SetLineNumbers()
        'Do Nothing
    End Sub

    ''' <summary>
    ''' Binds the table to Purch_ProductVendor and to the vendor record that owns its rows, then
    ''' declares each column the record syncs.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oVerdorRecord As CVendorTbl.CVendorRecord)
        MyBase.New(oApp, "Purch_ProductVendor", oVerdorRecord)

        TableText = "商品供应商表"

        With Fields
            Dim fld As TField

            ' VendorID and ProductID together form the primary key, so a product can appear once
            ' per vendor.
            fld = .AddNumericField("VendorID", "VendorID", MyNumericDataType.lbIntegerDataType, 0, 0)
            fld.IsPrimaryKey = True
            fld = .AddNumericField("ProductID", "ProductID", MyNumericDataType.lbIntegerDataType, 0, 0)
            fld.IsPrimaryKey = True

            fld = .AddNumericField("AverageLeadTime", "AverageLeadTime", MyNumericDataType.lbIntegerDataType, 0, 0)
            fld = .AddNumericField("StandardPrice", "StandardPrice", MyNumericDataType.lbMoneyDataType, 0, 0)
            fld = .AddNumericField("LastReceiptCost", "LastReceiptCost", MyNumericDataType.lbMoneyDataType, 0, 0)
            fld = .AddDateTimeField("LastReceiptDate", "LastReceiptDate", False)
            fld = .AddNumericField("MinQtyOrdered", "MinQtyOrdered", MyNumericDataType.lbIntegerDataType, 0, 0)
            fld = .AddNumericField("MaxQtyOrdered", "MaxQtyOrdered", MyNumericDataType.lbIntegerDataType, 0, 0)
            fld = .AddNumericField("OnQtyOrdered", "OnQtyOrdered", MyNumericDataType.lbIntegerDataType, 0, 0)
            fld = .AddNumericField("UnitMeasureCode", "UnitMeasureCode", MyNumericDataType.lbIntegerDataType, 0, 0)
        End With

    End Sub

    ''' <summary>
    ''' Casts the parent record handed to the constructor; the rest of this class relies on it being
    ''' a vendor record.
    ''' </summary>
    ReadOnly Property VerdorRecord() As CVendorTbl.CVendorRecord
        Get
            Return CType(m_ParentRecord, CVendorTbl.CVendorRecord)
        End Get
    End Property


    Protected Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase
        Return New CProductVendorRecord(Me)
    End Function

    Public Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
        ' Builds a fresh table tied to the same vendor record, so the copy keeps the same VendorID
        ' filter.
        Return New CProductVendorTbl(App, CType(m_ParentRecord, CVendorTbl.CVendorRecord))
    End Function


    ''' <summary>
    ''' Clears only this vendor's rows for the current RegisterID. With VendorID 7, the statement is
    ''' DeleteHead's prefix followed by the table name and " where RegisterID=&lt;id&gt; and
    ''' VendorID=7".
    ''' </summary>
    Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String

        Dim s As String
        s = oApp.DB.DeleteHead() & TableName & " where RegisterID=" & RegisterID & _
            " and VendorID=" & VerdorRecord.VendorID
        Return s
    End Function

    ''' <summary>
    ''' Adds "VendorID=&lt;parent id&gt;" to the base select-all condition with AND, so loading all
    ''' rows returns only this vendor's products.
    ''' </summary>
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim s As String
        s = "VendorID=" & VerdorRecord.VendorID

        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, s)
    End Function



End Class
End Namespace
