Imports lbDataAccessHelper.lbnDataAccess

Namespace Products
''' <summary>
''' 套餐销售店面: the shops that sell a product set, one row per set and shop, held under the
''' set's record beside its component products (CProductSetProductTbl).
''' </summary>
Public Class CProductSetShopTbl
    Inherits TDetailTable

    ''' <summary>
    ''' The set record becomes the parent of this detail table. The key is SetProductID plus ShopID,
    ''' so a set lists each shop at most once. The shop captions are loaded only when the
    ''' application is a TVIPCardApplicationLib with a database. Otherwise ShopID shows as a bare
    ''' number.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oSetRecord As CProductTbl.CProductSetRecord)
        MyBase.New(oApp, "Prod_ProductSetShop", oSetRecord)
        TableText = "套餐销售店面"
        Dim f As TField
        With Fields
            ' Hidden in the grid because every row of one table carries the same set's ID.
            f = .AddNumericField("SetProductID", "SetProductID", MyNumericDataType.[Integer], 0, 0)
            f.IsPrimaryKey = True
            f.ShowInGrid = False
            f = .AddNumericField("ShopID", "店面", MyNumericDataType.[Integer], 0, 0)
            f.IsPrimaryKey = True
            If (Not oApp.DB Is Nothing) AndAlso TypeOf oApp Is TVIPCardApplicationLib Then
                f.ComboBoxFillItems.AddFrom(CType(oApp, TVIPCardApplicationLib).AllShopComboBoxFillItems(), True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' The base parent record cast to a set record. It is Nothing when the table was built without
    ''' a set.
    ''' </summary>
    Public ReadOnly Property ProductSetRecord() As CProductTbl.CProductSetRecord
        Get
            Return CType(m_ParentRecord, CProductTbl.CProductSetRecord)
        End Get
    End Property

    ''' <summary>
    ''' Rows are told apart by set and shop; there are no line numbers.
    ''' </summary>
    Public Overrides Sub SetLineNumbers()
    End Sub

    ''' <summary>
    ''' Without a set, only the base filter applies, so rows of every set are selected. With a set
    ''' whose ProductID is 15, "SetProductID=15" is ANDed onto the base filter.
    ''' </summary>
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        If m_ParentRecord Is Nothing Then Return MyBase.OnGetWhereSegment_SelectAll()
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), FdPrefix & "SetProductID=" & ProductSetRecord.ProductID)
    End Function

    Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
        ' Unlike the select, this reads ProductSetRecord.ProductID directly, so a parent set
        ' record must be present.
        Return oApp.DB.DeleteHead & TableName & " where RegisterID=" & RegisterID & " and SetProductID=" & ProductSetRecord.ProductID
    End Function

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CProductSetShopRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        ' The copy works on the same application and the same set, so it selects the same rows.
        Return New CProductSetShopTbl(App, ProductSetRecord)
    End Function

    Public Class CProductSetShopRecord
        Inherits TVIPCardRecord
        ''' <summary>
        ''' ShopID is the only value the record stores itself.
        ''' </summary>
        Public ShopID As Integer = 0

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
        End Sub

        ''' <summary>
        ''' Derived from the table's set on every read, so every row written through this table
        ''' carries that set's ID.
        ''' </summary>
        Public ReadOnly Property SetProductID() As Integer
            Get
                Return CType(Table, CProductSetShopTbl).ProductSetRecord.ProductID
            End Get
        End Property

        ''' <summary>
        ''' Writing fills SetProductID from the parent set. Reading restores only ShopID, because
        ''' the record always derives the set ID.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("SetProductID").Value = SetProductID
                    .Item("ShopID").Value = ShopID
                Else
                    ShopID = .Item("ShopID").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace
