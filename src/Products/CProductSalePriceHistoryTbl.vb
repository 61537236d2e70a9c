' Defines a detail table holding a product's sale price history beneath its product record. Each
' history row is keyed by product ID and start date and holds a price and an end date. The record
' class copies these four values to and from the table fields. A separate adapter presents a
' product main-field record as an item in a popup stock list box, mapping list columns to the
' record's code, name, shortcut and specification.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnDataAccess.PopupList
Imports lbDataAccessHelper.lbnExceptions
Imports VIPCardLibrary.BaseClass.Framework

Namespace Products
    Public Class CProductSalePriceHistoryTbl
        Inherits TDetailTable

        ''' <summary>
        ''' Casts the parent record that the constructor handed to the base detail table.
        ''' </summary>
        Public ReadOnly Property ProductRecord As CProductTbl.CProductRecord
            Get
                Return CType(m_ParentRecord, CProductTbl.CProductRecord)
            End Get
        End Property

        Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oProductRecord As CProductTbl.CProductRecord)
            ' The product record passed here becomes the parent record that ProductRecord reads
            ' back.
            MyBase.New(oApp, "Prod_ProductSalePriceHistory", oProductRecord)

            With Fields
                ' The key is ProductID plus StartDate, so a product has at most one history row
                ' per start date.
                With .AddNumericField("ProductID", "ProductID")
                    .IsPrimaryKey = True
                End With
                With .AddDateTimeField("StartDate", "StartDate")
                    .IsPrimaryKey = True
                End With
                .AddNumericField("SalePrice", "SalePrice", MyNumericDataType.ntDouble)
                .AddDateTimeField("EndDate", "EndDate")
            End With
        End Sub

        ''' <summary>
        ''' Overridden with an empty body, so this table assigns no line numbers; its key has no
        ''' line-number column.
        ''' </summary>
        Public Overrides Sub SetLineNumbers()

        End Sub

        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

        End Function

        Protected Overrides Function OnNewRecord() As TRecordBase
            Return New CProductSalePriceHistoryRecord(Me)
        End Function

        ''' <summary>
        ''' Reuses the same parent product record, so a new table stays attached to the same
        ''' product.
        ''' </summary>
        Public Overrides Function NewTable() As TTableBase
            Return New CProductSalePriceHistoryTbl(App, ProductRecord)
        End Function
        Public Class CProductSalePriceHistoryRecord
            Inherits TVIPCardRecord

            Public ProductID As Integer = 0
            ''' <summary>
            ''' Both dates start at CFormat.ZeroDate() rather than at Date's default value.
            ''' </summary>
            Public StartDate As Date = CFormat.ZeroDate()

            Public SalePrice As Double = 0
            Public EndDate As Date = CFormat.ZeroDate()

            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(oTable)
            End Sub

            ''' <summary>
            ''' Loads the history row for the given product and start date (together the key).
            ''' </summary>
            Public Sub New(ByVal oTable As TTableBase, ByVal nProductID As Integer, ByVal dStartDate As Date)
                ' The key values are set before GetDetail so the load can use them. ProductID is
                ' assigned again afterwards, so it equals nProductID whatever the load wrote.
                MyBase.New(oTable)
                Me.ProductID = nProductID
                Me.StartDate = dStartDate
                Me.GetDetail()
                Me.ProductID = nProductID
            End Sub

            ''' <summary>
            ''' True copies record values into the fields; False reads all four back, key columns
            ''' included.
            ''' </summary>
            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)
                With Table.Fields
                    If bRecordToField Then
                        .Item("ProductID").Value = Me.ProductID
                        .Item("StartDate").Value = Me.StartDate
                        .Item("SalePrice").Value = Me.SalePrice
                        .Item("EndDate").Value = Me.EndDate
                    Else
                        Me.ProductID = .Item("ProductID").Value
                        Me.StartDate = .Item("StartDate").Value
                        Me.SalePrice = .Item("SalePrice").Value
                        Me.EndDate = .Item("EndDate").Value
                    End If
                End With
            End Sub

            Public Overrides Sub GenerateValuesForNewRecord()
                MyBase.GenerateValuesForNewRecord()
            End Sub

            Public Overrides Sub GenerateValuesForModify()
                MyBase.GenerateValuesForModify()
            End Sub
        End Class

    End Class

    ''' <summary>
    ''' Wraps one product main-field record so a stock list box can show it. Every property reads
    ''' straight from that record.
    ''' </summary>
    Public Class CProductStkListItem
        Implements IStkListBoxItemObject
        Private m_ProductMainFieldRecord As CProductMainFieldTbl.CProductMainFieldRecord

        Public ReadOnly Property ProductMainFieldRecord As CProductMainFieldTbl.CProductMainFieldRecord
            Get
                Return (m_ProductMainFieldRecord)
            End Get
        End Property

        ''' <summary>
        ''' Maps the four supported columns to the matching properties. Any other column index
        ''' yields an empty string.
        ''' </summary>
        Public Function GetCellText(ByVal nColumnIndex As lbeStkListColumnIndex) As String Implements PopupList.IStkListBoxItemObject.GetCellText
            Select Case nColumnIndex
                Case lbeStkListColumnIndex.ObjectKey : Return ObjectKey
                Case lbeStkListColumnIndex.ObjectName : Return ObjectName
                Case lbeStkListColumnIndex.ShortCut : Return ShortCut
                Case lbeStkListColumnIndex.Specification : Return Specification
                Case Else : Return ""
            End Select
        End Function

        Public ReadOnly Property ItemType As Byte Implements PopupList.IStkListBoxItemObject.ItemType
            Get
                ' Always reports a plain list item.
                Return lbeItemType.ListItem
            End Get
        End Property

        ''' <summary>
        ''' The product code serves as the list key, while UniqueID below returns the numeric
        ''' product ID.
        ''' </summary>
        Public ReadOnly Property ObjectKey As String Implements PopupList.IStkListBoxItemObject.ObjectKey
            Get
                Return m_ProductMainFieldRecord.ProductCode
            End Get
        End Property

        Public ReadOnly Property ObjectName As String Implements PopupList.IStkListBoxItemObject.ObjectName
            Get
                Return m_ProductMainFieldRecord.ProductName
            End Get
        End Property

        Public ReadOnly Property ShortCut As String Implements PopupList.IStkListBoxItemObject.ShortCut
            Get
                Return m_ProductMainFieldRecord.ShortCut
            End Get
        End Property

        Public ReadOnly Property Specification As String Implements PopupList.IStkListBoxItemObject.Specification
            Get
                Return m_ProductMainFieldRecord.Specification
            End Get
        End Property

        Public ReadOnly Property UniqueID As Integer Implements PopupList.IStkListBoxItemObject.UniqueID
            Get
                Return m_ProductMainFieldRecord.ProductID
            End Get
        End Property

        Public Sub New(ByVal oProductMainFieldRecord As CProductMainFieldTbl.CProductMainFieldRecord)
            m_ProductMainFieldRecord = oProductMainFieldRecord
        End Sub

        ''' <summary>
        ''' RelatedObject and RelatedRecord both return the same wrapped record.
        ''' </summary>
        Public ReadOnly Property RelatedObject As Object Implements IStkListBoxItemObject.RelatedObject
            Get
                Return m_ProductMainFieldRecord
            End Get
        End Property

        Public ReadOnly Property RelatedRecord As TRecordBase Implements IStkListBoxItemObject.RelatedRecord
            Get
                Return m_ProductMainFieldRecord
            End Get
        End Property

        ''' <summary>
        ''' Not part of the interface. It exposes the record's NodeImgIndex for callers that show an
        ''' image.
        ''' </summary>
        Public ReadOnly Property ImageIndex As Integer
            Get
                Return m_ProductMainFieldRecord.NodeImgIndex
            End Get
        End Property
    End Class

End Namespace
