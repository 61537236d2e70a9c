' Describes a read-only style product list joined with category data, as a table definition for
' the shared data-access framework, together with a nested record class for one row of it. The
' constructor declares every column on Fields. SyncWithFields copies values between those columns
' and the record's public members by column name, so Fields must be built before any record syncs.
' The record also implements ITreeViewMgrTreeNode, which places each product in a tree under
' either its category node or the product-set node. Its node text, icon and colour change when the
' product is marked as a special-price product.
Imports VIPCardLibrary.Enums
Imports System.ComponentModel
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports lbDataAccessHelper.lbnDragTree

Namespace Products

    ''' <summary>
    ''' Table wrapper over the product-with-category data; every record it creates is a
    ''' CProductWithCategoryRecord.
    ''' </summary>
    Public Class CProductWithCategoryView
        Inherits TVIPCardTable

        ''' <summary>
        ''' Passes the name lbvProductWithCategory to the base table and then declares the columns
        ''' in display order; each field name here must match the names that SyncWithFields looks
        ''' up.
        ''' </summary>
        Public Sub New(ByVal oApp As TCommonApplicationLib)
            MyBase.New(oApp, "lbvProductWithCategory")
            TableText = "消费项目视图"
            Dim fld As TField
            With Fields
                ' ProductID is the key column and is kept out of the grid; the nested record also
                ' uses it as its tree NodeKey.
                fld = .AddNumericField("ProductID", "ProductID", MyNumericDataType.[Integer], 0, 0)
                fld.IsPrimaryKey = True
                fld.ShowInGrid = False
                fld = .AddTextField("ProductCode", "产品代码", 25)
                fld.IsAllowNull = False
                fld = .AddTextField("ProductName", "产品名称", 50)
                fld.IsAllowNull = False
                fld = .AddTextField("Specification", "品名规格", 50)
                ' Only the codes 0 and 2 get combo-box captions, so a stored State of 1 has no
                ' listed text.
                fld = .AddNumericField("State", "状态", MyNumericDataType.[Byte], 0, 0)
                fld.ComboBoxFillItems.Add(0, "正常", "")
                fld.ComboBoxFillItems.Add(2, "停用", "")
                ' Hidden from both the grid and the editor, yet still synced, because
                ' NodeParentKey reads it to decide whether the row belongs under the product-set
                ' node (code 1).
                fld = .AddNumericField("ProductType", "ProductType", MyNumericDataType.[Short], 0, 0)
                fld.ShowInGrid = False
                fld.Hidden = True
                fld.ComboBoxFillItems.Add(0, "普通商品", "")
                fld.ComboBoxFillItems.Add(1, "套餐", "")
                fld = .AddTextField("ShortCut", "产品简码", 50)
                ' Required, because an ordinary product's tree parent key is built from this
                ' value.
                fld = .AddNumericField("CategoryID", "产品分类", MyNumericDataType.[Integer], 0, 0)
                fld.IsAllowNull = False
                ' Declared as an unusable text column; SyncWithFields has no member for it, so it
                ' never moves between Fields and the record.
                fld = .AddUnUsableField("CategoryNameImport", "类别名称", MyDataCategory.Text)
                fld.ShowInGrid = False
                fld = .AddNumericField("ABC", "ABC分类", MyNumericDataType.[Byte], 0, 0)
                fld.ComboBoxFillItems.Add(1, "A贵重商品", "")
                fld.ComboBoxFillItems.Add(2, "B次贵商品", "")
                fld.ComboBoxFillItems.Add(3, "C一般商品", "")
                fld = .AddNumericField("UnitID", "单位", MyNumericDataType.[Integer], 0, 0)
                fld = .AddNumericField("ProdModelID", "ProdModelID", MyNumericDataType.[Integer], 0, 0)
                fld.ShowInGrid = False
                fld = .AddNumericField("PurchasePrice", "进货价", MyNumericDataType.[Single], 0, 0)
                fld.ShowInGrid = True
                fld = .AddNumericField("SalePrice", "销售价", MyNumericDataType.[Single], 0, 0)
                fld = .AddNumericField("SalePrice1", "批发价", MyNumericDataType.[Single], 0, 0)
                fld = .AddNumericField("SalePrice2", "淘宝价", MyNumericDataType.[Single], 0, 0)
                fld.ShowInGrid = True
                fld = .AddNumericField("SalePrice3", "销售价4", MyNumericDataType.[Single], 0, 0)
                fld.ShowInGrid = False
                fld = .AddNumericField("SalePrice4", "销售价5", MyNumericDataType.[Single], 0, 0)
                fld.ShowInGrid = False
                fld = .AddNumericField("SalePrice5", "销售价6", MyNumericDataType.[Single], 0, 0)
                fld.ShowInGrid = False
                fld = .AddNumericField("StdCostPrice", "成本价", MyNumericDataType.[Single], 0, 0)
                fld.ShowInGrid = False
                fld = .AddNumericField("AverCostPrice", "平均成本价", MyNumericDataType.[Single], 0, 0)
                fld.ShowInGrid = False
                ' A value above zero switches the record to its special-price display: special
                ' price in the node text, image index 6 and red text.
                fld = .AddNumericField("SP_IsSpecialProduct", "是否特价", MyNumericDataType.[Byte], 0, 0)
                fld.ComboBoxFillItems.Add(0, "否", "")
                fld.ComboBoxFillItems.Add(1, "是", "")
                fld = .AddNumericField("SP_SpecialPrice", "特价(元)", MyNumericDataType.[Single], 0, 0)
                fld = .AddNumericField("AllowDiscount", "允许折扣", MyNumericDataType.[Byte], 0, 0)
                fld.ComboBoxFillItems.Add(0, "否", "")
                fld.ComboBoxFillItems.Add(1, "是", "")
                fld = .AddNumericField("AllowScore", "允许积分", MyNumericDataType.[Byte], 0, 0)
                fld.ComboBoxFillItems.Add(0, "否", "")
                fld.ComboBoxFillItems.Add(1, "是", "")
                fld = .AddNumericField("AllowSysScore", "允许系统积分", MyNumericDataType.[Byte], 0, 0)
                fld.ComboBoxFillItems.Add(0, "否", "")
                fld.ComboBoxFillItems.Add(1, "是", "")
                fld.ShowInGrid = False
                fld = .AddNumericField("AllowLimitShop", "允许限制店面", MyNumericDataType.[Byte], 0, 0)
                fld.ComboBoxFillItems.Add(0, "否", "")
                fld.ComboBoxFillItems.Add(1, "是", "")
                fld = .AddNumericField("SafetyStockLevel", "库存预警值", MyNumericDataType.[Short], 0, 0)
                fld = .AddNumericField("ReorderPoint", "记录点", MyNumericDataType.[Short], 0, 0)
                fld.ShowInGrid = False
                fld = .AddDateTimeField("SellStartDate", "销售日期", False)
                fld.ShowInGrid = False
                fld = .AddDateTimeField("SellEndDate", "结整销售日期", False)
                fld.ShowInGrid = False
                fld = .AddDateTimeField("DiscontinuedDate", "过期日期", False)
                fld.ShowInGrid = False
                fld = .AddTextField("ProductNote", "产品备注", 70)
                ' Combo codes 0 to 4 map to the five lbeChargeUnit captions; the record's default
                ' is Hour.
                fld = .AddNumericField("CT_ChargeUnit", "计费周期", MyNumericDataType.[Byte], 0, 0)
                fld.ShowInGrid = False
                fld.ComboBoxFillItems.Add(0, "小时", "")
                fld.ComboBoxFillItems.Add(1, "天", "")
                fld.ComboBoxFillItems.Add(2, "周", "")
                fld.ComboBoxFillItems.Add(3, "月", "")
                fld.ComboBoxFillItems.Add(4, "年", "")
                fld = .AddNumericField("CT_FirstPeriodTakeAll", "第一个周期按全额收费", MyNumericDataType.[Byte], 0, 0)
                fld.ShowInGrid = False
                fld = .AddFileIDField("PhotoFileID", "图片文件编号", MyFileType.Image)
                fld.ShowInGrid = False
                fld = .AddNumericField("InUsing", "InUsing", MyNumericDataType.[Byte], 0, 0)
                fld.ShowInGrid = False
                ' CategoryName and CategoryType come with the category side of the view and are
                ' synced like the product columns.
                fld = .AddTextField("CategoryName", "产品分类名称", 50)
                fld = .AddNumericField("CategoryType", "类型类别", MyNumericDataType.[Integer], 0, 0)
                fld.ShowInGrid = False
            End With
        End Sub

        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

        End Function

        ''' <summary>
        ''' Builds a fresh, independent instance of this view on the same application object, with
        ''' its own column list.
        ''' </summary>
        Public Overrides Function NewTable() As TTableBase
            Return New CProductWithCategoryView(App)
        End Function

        ''' <summary>
        ''' Adds nothing before submit, so the base submit checks run unchanged.
        ''' </summary>
        Public Overrides Sub OnBoforeSubmit(ByVal oRecord As TRecordBase)
            MyBase.OnBoforeSubmit(oRecord)
        End Sub

        ''' <summary>
        ''' The framework calls this to create row objects, which makes every record of this table
        ''' the nested type below.
        ''' </summary>
        Protected Overrides Function OnNewRecord() As TRecordBase
            Return New CProductWithCategoryRecord(Me)
        End Function

        ''' <summary>
        ''' One row of the view, holding each column as a public member, and also a tree node for
        ''' tree managers that work with ITreeViewMgrTreeNode.
        ''' </summary>
        Public Class CProductWithCategoryRecord
            Inherits TVIPCardRecord
            Implements ITreeViewMgrTreeNode
            ''' <summary>
            ''' These defaults are what a new, unsynced record reports, so a fresh record has
            ''' NodeKey "0" and parent key "-0".
            ''' </summary>
            Public ProductID As Integer = 0
            Public ProductCode As String = ""

            Public ProductType As lbeProductType = lbeProductType.[Normal]
            Public ProductName As String = ""
            Public State As lbeProductState = lbeProductState.Enabled

            Public ProductNote As String = ""
            Public ShortCut As String = ""

            Public CategoryID As Integer = 0
            Public ABC As String = ""
            Public UnitID As Integer = 0
            Public ProdModelID As Integer = 0
            Public PurchasePrice As Single = 0
            Public SalePrice As Single = 0
            Public StdCostPrice As Single = 0
            Public AverCostPrice As Single = 0
            Public SP_IsSpecialProduct As Byte = 0
            Public SP_SpecialPrice As Single = 0
            Public AllowScore As Byte = 0
            Public AllowDiscount As Byte = 0
            Public AllowSysScore As Byte = 0
            Public AllowLimitShop As Byte = 0
            Public SafetyStockLevel As Short = 0
            Public ReorderPoint As Short = 0
            ''' <summary>
            ''' Date members start at CFormat.ZeroDate rather than Nothing, so an unset date still
            ''' has a value to write back into Fields.
            ''' </summary>
            Public SellStartDate As Date = CFormat.ZeroDate
            Public SellEndDate As Date = CFormat.ZeroDate
            Public DiscontinuedDate As Date = CFormat.ZeroDate
            Public CT_ChargeUnit As lbeChargeUnit = lbeChargeUnit.Hour
            Public CT_FirstPeriodTakeAll As Byte = 0
            Public PhotoFileID As Long = 0
            Public InUsing As Byte = 0
            Public Specification As String = ""
            Public SalePrice1 As Single = 0
            Public SalePrice2 As Single = 0
            Public SalePrice3 As Single = 0
            Public SalePrice4 As Single = 0
            Public SalePrice5 As Single = 0
            Public CategoryName As String = ""
            Public CategoryType As Integer = 0
            ''' <summary>
            ''' The key is the bare ProductID turned into a string; for example, product 15 has key
            ''' "15".
            ''' </summary>
            Public ReadOnly Property NodeKey() As String Implements ITreeViewMgrTreeNode.NodeKey
                Get
                    Return ProductID
                End Get
            End Property
            ''' <summary>
            ''' Overridable so that derived records can place nodes elsewhere; by default the
            ''' product-set type goes under the shared product-set category and other products go
            ''' under their own category.
            ''' </summary>
            Public Overridable ReadOnly Property NodeParentKey() As String Implements ITreeViewMgrTreeNode.NodeParentKey
                Get
                    If ProductType = lbeProductType.ProductSet Then
                        Return CStr(CProductTbl.gProductSetCategID)
                    Else
                        ' The leading minus keeps category parent keys apart from product keys,
                        ' which are bare numbers: CategoryID 15 gives "-15", while product 15 is
                        ' "15".
                        Return "-" & CategoryID
                    End If

                End Get
            End Property
            ''' <summary>
            ''' Shows the name followed by one formatted price in brackets, and the table's display
            ''' mode chooses which price.
            ''' </summary>
            Public ReadOnly Property NodeText() As String Implements ITreeViewMgrTreeNode.NodeText
                Get
                    Dim sTemp As String
                    ' The owning table's TextDisplayMode is used when it is a CProductTbl or
                    ' derives from it; any other table, such as this view, uses Normal mode.
                    Dim oProductTbl As CProductTbl = TryCast(Table, CProductTbl)
                    Dim eMode As lbeTextDisplayMode = lbeTextDisplayMode.Normal
                    If oProductTbl IsNot Nothing Then eMode = oProductTbl.TextDisplayMode
                    ' Only Normal mode looks at the special-price flag. With SP_IsSpecialProduct
                    ' 1, SP_SpecialPrice 9.9 and SalePrice 12.5, Normal shows 9.9, while
                    ' ProductSalePrice and any unlisted mode show 12.5 and PurchasePrice mode
                    ' shows the purchase price.
                    Select Case eMode
                        Case lbeTextDisplayMode.Normal
                            If (SP_IsSpecialProduct > 0) Then
                                sTemp = CFormat.FormatNumber2(SP_SpecialPrice)
                            Else
                                sTemp = CFormat.FormatNumber2(SalePrice)
                            End If
                        Case lbeTextDisplayMode.PurchasePrice
                            sTemp = CFormat.FormatNumber2(PurchasePrice)
                        Case lbeTextDisplayMode.ProductSalePrice
                            sTemp = CFormat.FormatNumber2(SalePrice)
                        Case Else
                            sTemp = CFormat.FormatNumber2(SalePrice)
                    End Select
                    ' For example, a name of Tea with a chosen price of 12.5 gives Tea followed by
                    ' CFormat.FormatNumber2(12.5) inside the brackets.
                    Return ProductName & "(" & sTemp & ")"

                End Get
            End Property
            ''' <summary>
            ''' Every product node asks to be expanded.
            ''' </summary>
            Public ReadOnly Property AutoExpanded() As Boolean Implements ITreeViewMgrTreeNode.AutoExpanded
                Get
                    Return True
                End Get
            End Property

            ''' <summary>
            ''' Image indexes refer to the tree's image list: 6 for special-price products and 2
            ''' otherwise. NodeSelectedImgIndex repeats the same choice, so selecting a node does
            ''' not change its icon.
            ''' </summary>
            Public ReadOnly Property NodeImgIndex() As Integer Implements ITreeViewMgrTreeNode.NodeImgIndex
                Get
                    If SP_IsSpecialProduct > 0 Then
                        Return 6

                    Else
                        Return 2
                    End If

                End Get
            End Property
            Public ReadOnly Property NodeSelectedImgIndex() As Integer Implements ITreeViewMgrTreeNode.NodeSelectedImgIndex
                Get
                    If SP_IsSpecialProduct > 0 Then
                        Return 6

                    Else
                        Return 2
                    End If

                End Get
            End Property
            ''' <summary>
            ''' Red text marks the same special-price condition that picks image 6, so colour and
            ''' icon always agree.
            ''' </summary>
            Public ReadOnly Property NodeForeColor() As Color Implements ITreeViewMgrTreeNode.NodeForeColor
                Get
                    If SP_IsSpecialProduct > 0 Then
                        Return System.Drawing.Color.Red
                    Else
                        Return System.Drawing.Color.Black
                    End If


                End Get
            End Property
            ''' <summary>
            ''' No product node is ever hidden by this record; filtering has to happen before nodes
            ''' are handed to the tree.
            ''' </summary>
            Public ReadOnly Property NodeHidden() As Boolean Implements ITreeViewMgrTreeNode.NodeHidden
                Get
                    Return False
                End Get
            End Property

            ''' <summary>
            ''' Creates an empty record bound to the given table, with all members at their
            ''' defaults.
            ''' </summary>
            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(oTable)
            End Sub
            ''' <summary>
            ''' Loads a record by key: ProductID must be set first so that GetDetail knows which row
            ''' to fetch.
            ''' </summary>
            Public Sub New(ByVal oTable As TTableBase, ByVal nProductID As Integer)
                MyBase.New(oTable)
                ProductID = nProductID
                GetDetail()
                ' Setting the ID again after GetDetail makes sure the record keeps the requested
                ' ID, whatever GetDetail left in the member.
                ProductID = nProductID
            End Sub

            ''' <summary>
            ''' Unconditionally allows state changes for rows of this view.
            ''' </summary>
            Public Function CanChangeState() As Boolean
                Return True
            End Function

            ''' <summary>
            ''' True copies record members into the table's Fields; False copies Fields back into
            ''' the members. Adding a column means changing three places: the constructor, a member,
            ''' and both branches here, all under the same name string.
            ''' </summary>
            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                ' The base sync runs first, so any base-class members are handled before this
                ' class's columns.
                MyBase.SyncWithFields(bRecordToField)

                Dim flds As TFieldList = Table.Fields
                ' Fields are looked up by name, so a misspelled or renamed column fails here at
                ' run time, not at compile time.
                If bRecordToField Then
                    flds.Item("ProductID").Value = ProductID
                    flds.Item("ProductCode").Value = ProductCode
                    flds.Item("ProductType").Value = ProductType
                    flds.Item("ProductName").Value = ProductName
                    flds.Item("ProductNote").Value = ProductNote
                    flds.Item("ShortCut").Value = ShortCut
                    flds.Item("CategoryID").Value = CategoryID
                    flds.Item("ABC").Value = ABC
                    flds.Item("UnitID").Value = UnitID
                    flds.Item("ProdModelID").Value = ProdModelID
                    flds.Item("PurchasePrice").Value = PurchasePrice
                    flds.Item("SalePrice").Value = SalePrice
                    flds.Item("StdCostPrice").Value = StdCostPrice
                    flds.Item("AverCostPrice").Value = AverCostPrice
                    flds.Item("SP_IsSpecialProduct").Value = SP_IsSpecialProduct
                    flds.Item("SP_SpecialPrice").Value = SP_SpecialPrice
                    flds.Item("AllowScore").Value = AllowScore
                    flds.Item("AllowDiscount").Value = AllowDiscount
                    flds.Item("AllowSysScore").Value = AllowSysScore
                    flds.Item("AllowLimitShop").Value = AllowLimitShop
                    flds.Item("SafetyStockLevel").Value = SafetyStockLevel
                    flds.Item("ReorderPoint").Value = ReorderPoint
                    flds.Item("SellStartDate").Value = SellStartDate
                    flds.Item("SellEndDate").Value = SellEndDate
                    flds.Item("DiscontinuedDate").Value = DiscontinuedDate
                    flds.Item("CT_ChargeUnit").Value = CT_ChargeUnit
                    flds.Item("CT_FirstPeriodTakeAll").Value = CT_FirstPeriodTakeAll
                    flds.Item("State").Value = State
                    flds.Item("PhotoFileID").Value = PhotoFileID
                    flds.Item("InUsing").Value = InUsing
                    flds.Item("Specification").Value = Specification
                    flds.Item("SalePrice1").Value = SalePrice1
                    flds.Item("SalePrice2").Value = SalePrice2
                    flds.Item("SalePrice3").Value = SalePrice3
                    flds.Item("SalePrice4").Value = SalePrice4
                    flds.Item("SalePrice5").Value = SalePrice5
                    flds.Item("CategoryName").Value = CategoryName
                    flds.Item("CategoryType").Value = CategoryType

                Else
                    ' The reverse direction assigns each Value straight to a typed member,
                    ' including the enum-typed ProductType, State and CT_ChargeUnit, so each
                    ' stored value must convert to that member's type.
                    ProductID = flds.Item("ProductID").Value
                    ProductCode = flds.Item("ProductCode").Value
                    ProductType = flds.Item("ProductType").Value
                    ProductName = flds.Item("ProductName").Value
                    ProductNote = flds.Item("ProductNote").Value
                    ShortCut = flds.Item("ShortCut").Value
                    CategoryID = flds.Item("CategoryID").Value
                    ABC = flds.Item("ABC").Value
                    UnitID = flds.Item("UnitID").Value
                    ProdModelID = flds.Item("ProdModelID").Value
                    PurchasePrice = flds.Item("PurchasePrice").Value
                    SalePrice = flds.Item("SalePrice").Value
                    StdCostPrice = flds.Item("StdCostPrice").Value
                    AverCostPrice = flds.Item("AverCostPrice").Value
                    SP_IsSpecialProduct = flds.Item("SP_IsSpecialProduct").Value
                    SP_SpecialPrice = flds.Item("SP_SpecialPrice").Value
                    AllowScore = flds.Item("AllowScore").Value
                    AllowDiscount = flds.Item("AllowDiscount").Value
                    AllowSysScore = flds.Item("AllowSysScore").Value
                    AllowLimitShop = flds.Item("AllowLimitShop").Value
                    SafetyStockLevel = flds.Item("SafetyStockLevel").Value
                    ReorderPoint = flds.Item("ReorderPoint").Value
                    SellStartDate = flds.Item("SellStartDate").Value
                    SellEndDate = flds.Item("SellEndDate").Value
                    DiscontinuedDate = flds.Item("DiscontinuedDate").Value
                    CT_ChargeUnit = flds.Item("CT_ChargeUnit").Value
                    CT_FirstPeriodTakeAll = flds.Item("CT_FirstPeriodTakeAll").Value
                    State = flds.Item("State").Value
                    PhotoFileID = flds.Item("PhotoFileID").Value
                    InUsing = flds.Item("InUsing").Value
                    Specification = flds.Item("Specification").Value
                    SalePrice1 = flds.Item("SalePrice1").Value
                    SalePrice2 = flds.Item("SalePrice2").Value
                    SalePrice3 = flds.Item("SalePrice3").Value
                    SalePrice4 = flds.Item("SalePrice4").Value
                    SalePrice5 = flds.Item("SalePrice5").Value
                    CategoryName = flds.Item("CategoryName").Value
                    CategoryType = flds.Item("CategoryType").Value
                End If
                ' Clears only the local reference; the table still owns its field list.
                flds = Nothing

            End Sub

            ''' <summary>
            ''' Deleting is allowed or refused purely by the result of CanDelete.
            ''' </summary>
            Protected Overrides Function OnBeforeDelete() As Boolean
                Return CanDelete()
            End Function

        End Class
    End Class


End Namespace
