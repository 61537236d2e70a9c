Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums

Namespace Products
''' <summary>
''' 商品提成比例设定: the commission items of one product (Prod_ProductMention) as a detail table
''' of the product record, so that they follow the product's current record and are deleted with
''' it. CProductMentionTblEx reads the same rows for the sales formulas, one product per table.
''' </summary>
Public Class CProductMentionTbl
    Inherits TProductDetailTbl

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oParentRecord As TVIPCardRecord)
        ' The parent product record decides which rows are loaded; TableText differs from the
        ' summary's caption but names the same items.
        MyBase.New(oApp, "Prod_ProductMention", oParentRecord)
        TableText = "产品提成项目"
        Dim f As TField
        With Fields
            ' LineNumber is the key, so a product's items are ordered lines; the caption is the
            ' bare column name because the column is hidden.
            f = .AddNumericField("LineNumber", "LineNumber", MyNumericDataType.[Integer], 0, 0)
            f.IsPrimaryKey = True
            f.ShowInGrid = False
            ' ShopID is stored on every line but hidden, so one product's list can hold lines of
            ' several shops, told apart only by this column.
            f = .AddNumericField("ShopID", "店铺", MyNumericDataType.[Integer], 0, 0)
            f.ShowInGrid = False
            f = .AddTextField("MentionName", "提成名称", 35)
            ' This column uses lbeValueCalcType, with ByValue shown as 元 and ByPercent as %, not
            ' the lbeMentionValueType list that AddMentionTypeField builds for position rates.
            f = .AddNumericField("MentionType", "值类型", MyNumericDataType.TinyInt, 0, 0)
            f.ComboBoxFillItems.Add(lbeValueCalcType.ByValue, "元", "")
            f.ComboBoxFillItems.Add(lbeValueCalcType.ByPercent, "%", "")
            ' Both values are Double columns, but the record holds them as Single, so they are
            ' narrowed when a row is read.
            f = .AddNumericField("MentionValue", "提成值", MyNumericDataType.NDT_Double, 0, 0)
            f = .AddNumericField("MentionValue2", "指定提成值", MyNumericDataType.NDT_Double, 0, 0)
            ' The flag is stored as 0 (否) or 1 (是); the caption gives the rule that a later item
            ' is worked out on the total after this item's commission is taken off.
            f = .AddNumericField("DeductFromTotal", "扣除当前提成后，再计算后面的提成", MyNumericDataType.TinyInt, 0, 0)
            f.ComboBoxFillItems.Add(0, "否", "")
            f.ComboBoxFillItems.Add(1, "是", "")
            ' The three columns are added in a loop with their names as captions; each name must
            ' match the record field that SyncWithFields reads and writes.
            For Each sName As String In New String() {"BitArray1", "BitArray2", "BitArray3"}
                .AddNumericField(sName, sName, MyNumericDataType.TinyInt, 0, 0).ShowInGrid = False
            Next
        End With
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CProductMentionRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CProductMentionTbl(App, ParentRecord)
    End Function

    ''' <summary>
    ''' The given field list and table alias are not used: lines always come back by ProductID and
    ''' then by LineNumber, so a product's items stay in line order.
    ''' </summary>
    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        Return FdPrefix & "ProductID," & FdPrefix & "LineNumber"
    End Function

    Public Class CProductMentionRecord
        Inherits TProductDetailRecord
        Public ShopID As Integer = 0
        Public MentionName As String = ""
        ''' <summary>
        ''' A new item counts by percent until a type is chosen.
        ''' </summary>
        Public MentionType As lbeValueCalcType = lbeValueCalcType.ByPercent
        Public MentionValue As Single = 0
        Public MentionValue2 As Single = 0
        Public DeductFromTotal As Byte = 0
        Public BitArray1 As Byte = 0
        Public BitArray2 As Byte = 0
        Public BitArray3 As Byte = 0

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            ' The base fields are handled first, then the commission columns, in the same order
            ' both ways.
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("ShopID").Value = ShopID
                    .Item("MentionName").Value = MentionName
                    .Item("MentionType").Value = MentionType
                    .Item("MentionValue").Value = MentionValue
                    .Item("MentionValue2").Value = MentionValue2
                    .Item("DeductFromTotal").Value = DeductFromTotal
                    .Item("BitArray1").Value = BitArray1
                    .Item("BitArray2").Value = BitArray2
                    .Item("BitArray3").Value = BitArray3
                Else
                    ' Each column value is converted on assignment, ShopID to Integer, MentionType
                    ' to the enum and the three BitArray values to Byte.
                    ShopID = .Item("ShopID").Value
                    MentionName = .Item("MentionName").Value
                    MentionType = .Item("MentionType").Value
                    MentionValue = .Item("MentionValue").Value
                    MentionValue2 = .Item("MentionValue2").Value
                    DeductFromTotal = .Item("DeductFromTotal").Value
                    BitArray1 = .Item("BitArray1").Value
                    BitArray2 = .Item("BitArray2").Value
                    BitArray3 = .Item("BitArray3").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace
