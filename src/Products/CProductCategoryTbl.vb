Imports lbDataAccessHelper.lbnDataAccess

Namespace Products
''' <summary>
''' 商品分类表: the product category tree of the register. Each category has a parent (ParentID 0
''' at the top), a type (普通项目 goods with stock, 计次项目 count items, 计时项目 timed items) and
''' a stock warning level that its products fall back to.
''' </summary>
Public Class CProductCategoryTbl
    Inherits TVIPCardTable

    ''' <summary>
    ''' bFillComboBoxItems loads the category type captions into CategoryType.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal bFillComboBoxItems As Boolean)
        MyBase.New(oApp, "Prod_ProductCategory")
        TableText = "商品分类"
        Dim f As TField
        With Fields
            f = .AddNumericField("CategoryID", "分类编号", MyNumericDataType.[Integer], 0, 0)
            f.IsPrimaryKey = True
            f.ShowInGrid = False
            f = .AddNumericField("ParentID", "上级分类", MyNumericDataType.[Integer], 0, 0)
            f.ShowInGrid = False
            f = .AddTextField("CategoryName", "分类名称", 50)
            f.IsAllowNull = False
            f = .AddNumericField("CategoryType", "分类类型", MyNumericDataType.TinyInt, 0, 0)
            If bFillComboBoxItems Then
                For Each eType As lbeCategoryType In [Enum].GetValues(GetType(lbeCategoryType))
                    f.ComboBoxFillItems.Add(eType, eType.ToString(), "")
                Next
            End If
            f = .AddNumericField("SafetyStockLevel", "库存预警值", MyNumericDataType.SmallInt, 0, 0)
        End With
        UniqueConstraints.AddObject(New TVIPCardUniqueConstraint(Me, "CategoryName"))
    End Sub

    ''' <summary>
    ''' Loads the service categories, the count items (计次项目) whose products are consumed by
    ''' count, into Rows.
    ''' </summary>
    Public Sub LoadServiceCategorys()
        Dim sOldFilter As String = UserFilterWhere
        UserFilterWhere = FdPrefix & "CategoryType=" & CByte(lbeCategoryType.计次项目)
        LoadFromTable()
        UserFilterWhere = sOldFilter
    End Sub

    Public Overrides Function GetRecycleFieldList() As String
        Return MyBase.GetRecycleFieldList() & ",CategoryID,CategoryName"
    End Function

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CProductCategoryRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CProductCategoryTbl(App, True)
    End Function

    Public Class CProductCategoryRecord
        Inherits TVIPCardRecord
        Public CategoryID As Integer = 0
        Public ParentID As Integer = 0
        Public CategoryName As String = ""
        Public CategoryType As lbeCategoryType = lbeCategoryType.普通项目
        Public SafetyStockLevel As Short = 0

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
        End Sub

        ''' <summary>
        ''' Loads the category with the given name. Returns its CategoryID, or -1 (record unchanged)
        ''' when there is none.
        ''' </summary>
        Public Function GetDetailExtend(ByVal sCategoryName As String) As Integer
            If gLoadByField(Me, "CategoryName", sCategoryName) Then Return CategoryID
            Return -1
        End Function

        ''' <summary>
        ''' The category's own warning level when above 0, else its parent's, up the tree. A category
        ''' at level 0 under a parent at 10 gives 10; 0 when no category on the way sets one.
        ''' </summary>
        Public Function GetSafetyStockLevel() As Single
            Dim oRec As CProductCategoryRecord = Me
            ' The walk is bounded, so that a loop in the tree cannot hang it.
            For nDepth As Integer = 1 To 32
                If oRec.SafetyStockLevel > 0 OrElse oRec.ParentID < 1 OrElse oRec.ParentID = oRec.CategoryID Then Exit For
                Dim oParent As CProductCategoryRecord = Table.NewRecord(lbeRecordState.ReadOnly)
                oParent.CategoryID = oRec.ParentID
                If Not oParent.GetDetail() Then Exit For
                oRec = oParent
            Next
            Return oRec.SafetyStockLevel
        End Function

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("CategoryID").Value = CategoryID
                    .Item("ParentID").Value = ParentID
                    .Item("CategoryName").Value = CategoryName
                    .Item("CategoryType").Value = CategoryType
                    .Item("SafetyStockLevel").Value = SafetyStockLevel
                Else
                    CategoryID = .Item("CategoryID").Value
                    ParentID = .Item("ParentID").Value
                    CategoryName = .Item("CategoryName").Value
                    CategoryType = .Item("CategoryType").Value
                    SafetyStockLevel = CShort(.Item("SafetyStockLevel").Value)
                End If
            End With
        End Sub

        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            If CategoryID < 1 Then CategoryID = CInt(Table.GetMaxID("CategoryID") + 1L)
        End Sub

        ''' <summary>
        ''' A deleted category takes its shop assignments with it.
        ''' </summary>
        Protected Overrides Sub OnAfterDelete()
            MyBase.OnAfterDelete()
            Dim oShopTbl As New CProductCategoryShopTbl(App, Me)
            oShopTbl.EmptyByOwner()
        End Sub
    End Class
End Class
End Namespace
