Imports lbDataAccessHelper.lbnDataAccess

Namespace Products
''' <summary>
''' 各店商品分类表: the shops in which a product category is used, one row per category and shop,
''' held under the category record. Without a category record (as the cache builds it) it covers
''' every category of the register.
''' </summary>
Public Class CProductCategoryShopTbl
    Inherits TDetailTable

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oCategoryRecord As CProductCategoryTbl.CProductCategoryRecord)
        MyBase.New(oApp, "Prod_ProductCategoryShop", oCategoryRecord)
        TableText = "各店商品分类"
        Dim f As TField
        With Fields
            f = .AddNumericField("CategoryID", "商品分类", MyNumericDataType.[Integer], 0, 0)
            f.IsPrimaryKey = True
            f = .AddNumericField("ShopID", "店面", MyNumericDataType.[Integer], 0, 0)
            f.IsPrimaryKey = True
        End With
    End Sub

    Public ReadOnly Property CategoryRecord() As CProductCategoryTbl.CProductCategoryRecord
        Get
            Return CType(m_ParentRecord, CProductCategoryTbl.CProductCategoryRecord)
        End Get
    End Property

    ''' <summary>
    ''' Rows are told apart by category and shop; there are no line numbers.
    ''' </summary>
    Public Overrides Sub SetLineNumbers()
    End Sub

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        If m_ParentRecord Is Nothing Then Return MyBase.OnGetWhereSegment_SelectAll()
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), FdPrefix & "CategoryID=" & CategoryRecord.CategoryID)
    End Function

    ''' <summary>
    ''' Deletes the category's shop rows in the current register (after the category is deleted).
    ''' </summary>
    Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
        Return oApp.DB.DeleteHead & TableName & " where RegisterID=" & RegisterID & " and CategoryID=" & CategoryRecord.CategoryID
    End Function

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CProductCategoryShopRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CProductCategoryShopTbl(App, CategoryRecord)
    End Function

    Public Class CProductCategoryShopRecord
        Inherits TVIPCardRecord
        Public CategoryID As Integer = 0
        Public ShopID As Integer = 0

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
        End Sub

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    ' A row of a category's table always belongs to that category.
                    If Not CType(Table, CProductCategoryShopTbl).CategoryRecord Is Nothing Then CategoryID = CType(Table, CProductCategoryShopTbl).CategoryRecord.CategoryID
                    .Item("CategoryID").Value = CategoryID
                    .Item("ShopID").Value = ShopID
                Else
                    CategoryID = .Item("CategoryID").Value
                    ShopID = .Item("ShopID").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace
