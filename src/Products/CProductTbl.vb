' Describes the product table, which is stored in Prod_Product, and one record class per product
' kind. The CProductTbl constructor declares every column, the combo-box choices and a unique
' ProductCode. It then creates the current record through OnNewRecord and may attach an expand
' table. Select filters add a product-type test and exclude limited categories. Child tables for
' cost and price history, documents, inventory, overtime rules, mentions and product sets are
' built lazily the first time they are read. CProductRecord copies values between the table's
' fields and its public members in SyncWithFields. It also supplies tree-node data, import
' validation that creates missing categories, vendors and units, inventory lookups, and a
' permanent delete that clears related tables inside one transaction.
Imports System.Data.SqlClient
Imports VIPCardLibrary.Enums
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports lbDataAccessHelper.lbnDragTree
Imports lbDataAccessHelper.lbnDB

Namespace Products

Public Class CProductTbl
    Inherits TShopOwnerMainTbl

    ''' <summary>
    ''' Stays Nothing when the table is built enquiry-only or when no actual table name is
    ''' configured; HasExpandTable reports which case applies.
    ''' </summary>
    Private m_ProductExpandTbl As CProductExpandTbl

    Private m_ProductCostHistoryTbl As CProductCostHistoryTbl
    Private m_ProductSalePriceHistoryTbl As CProductSalePriceHistoryTbl
    Private m_ProductDocumentTbl As CProductDocumentTbl
    Private m_ProductInventoryTbl As CProductInventoryTbl = Nothing
    Private m_ProductOverTimeRuleTbl As CProductOverTimeRuleTbl
    Private m_ProductMentionTbl As CProductMentionTbl

    ''' <summary>
    ''' One shared instance for the whole process, created on first use by DefaultTbl.
    ''' </summary>
    Shared gDefaultProductTbl As CProductTbl = Nothing
    Shared ReadOnly Property DefaultTbl(ByVal oApp As TCommonApplicationLib) As CProductTbl
        Get
            ' Only the first caller's oApp is used. Later calls return the same instance whatever
            ' application object they pass.
            If gDefaultProductTbl Is Nothing Then
                gDefaultProductTbl = New CProductTbl(oApp, lbeProductType.Normal, False)
            End If
            Return gDefaultProductTbl
        End Get
    End Property

#Region "Constructor..."

    ''' <summary>
    ''' bEnquiryOnly skips filling the category and unit combo lists and skips creating the expand
    ''' table. This avoids those lookups when the table is only read.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, Optional ByVal eProductType As lbeProductType = lbeProductType.Normal, Optional ByVal bEnquiryOnly As Boolean = False)

        ' The base table is bound to Prod_Product. All later SQL in this class builds on TableName
        ' and RegisterID from the base.
        MyBase.New(oApp, "Prod_Product", True)
        Dim nF As TField

        TableText = "消费项目"

        ' This must be set before OnNewRecord runs further down, because OnNewRecord picks the
        ' record class from ProductType.
        m_ProductType = eProductType
        With Fields
            ' ==================================================================================
            ' =======通用的参数和选项...BEGIN...
            nF = .AddNumericField("ProductID", "ProductID", MyNumericDataType.NumInt)
            ' ProductID is the primary key but is hidden from the grid. New ids come from
            ' GenerateValuesForNewRecord or CreateNewProductID.
            nF.IsPrimaryKey = True : nF.ShowInGrid = False
            nF = .AddTextField("ProductCode", "产品代码", 25) : nF.IsAllowNull = False
            nF = .AddNumericField("State", "状态", MyNumericDataType.NumTinyInt)
            nF.ComboBoxFillItems.Add(lbeProductState.Enabled, "正常")
            nF.ComboBoxFillItems.Add(lbeProductState.Disabled, "停用")

            nF = .AddTextField("ProductName", "产品名称", 50) : nF.IsAllowNull = False
            nF = .AddTextField("Specification", "品名规格", 50)
            ' ProductType is kept out of the grid and the editor. The select filter in
            ' OnGetWhereSegment_SelectAll sets its value instead.
            nF = .AddNumericField("ProductType", "ProductType", MyNumericDataType.NumSmallInt) : nF.ShowInGrid = False : nF.Hidden = True
            nF.ComboBoxFillItems.Add(lbeProductType.Normal, "普通商品")
            nF.ComboBoxFillItems.Add(lbeProductType.ProductSet, "套餐")

            nF = .AddTextField("ShortCut", "产品简码", 50)
            ' The category list depends on the user kind; see CategIDComboBoxFillItems.
            nF = .AddNumericField("CategoryID", "产品分类", MyNumericDataType.NumInt)


            ' The second argument of AddFrom is passed as True for both category and unit lists.
            If Not bEnquiryOnly Then nF.ComboBoxFillItems.AddFrom(CategIDComboBoxFillItems, True)
            nF.IsAllowNull = False

            ' This is an unusable field, so it does not map to a stored column. It carries a
            ' category name during import, and CheckImportValidated resolves that name to a
            ' CategoryID.
            nF = .AddUnUsableField("CategoryNameImport", "类别名称", MyDataCategory.CtText) : nF.ShowInGrid = False

            nF = .AddNumericField("ABC", "ABC分类", MyNumericDataType.NumTinyInt)
            nF.ComboBoxFillItems.Add(1, "A贵重商品")
            nF.ComboBoxFillItems.Add(2, "B次贵商品")
            nF.ComboBoxFillItems.Add(3, "C一般商品")

            nF = .AddNumericField("UnitID", "单位", MyNumericDataType.NumInt)
            ' The unit list only exists on the VIP card application object, so other application
            ' types and enquiry-only tables get no unit choices.
            If Not bEnquiryOnly AndAlso TypeOf oApp Is TVIPCardApplicationLib Then
                With DirectCast(oApp, TVIPCardApplicationLib)
                    nF.ComboBoxFillItems.AddFrom(.ObjectManager.EnumComboItems.AllUnitItems, True)
                End With
            End If

            nF = .AddNumericField("ProdModelID", "ProdModelID", MyNumericDataType.NumInt) : nF.ShowInGrid = False
            nF = .AddNumericField("PurchasePrice", "进货价", MyNumericDataType.NumMoney) : nF.ShowInGrid = True
            nF = .AddNumericField("SalePrice", "销售价", MyNumericDataType.NumMoney)
            nF = .AddNumericField("SalePrice1", "批发价", MyNumericDataType.NumMoney)
            ' SalePrice through SalePrice5 are extra price tiers next to SalePrice. Only the first
            ' two extra tiers show in the grid.
            nF = .AddNumericField("SalePrice2", "淘宝价", MyNumericDataType.NumMoney) : nF.ShowInGrid = True
            nF = .AddNumericField("SalePrice3", "销售价4", MyNumericDataType.NumMoney) : nF.ShowInGrid = False
            nF = .AddNumericField("SalePrice4", "销售价5", MyNumericDataType.NumMoney) : nF.ShowInGrid = False
            nF = .AddNumericField("SalePrice5", "销售价6", MyNumericDataType.NumMoney) : nF.ShowInGrid = False
            nF = .AddNumericField("StdCostPrice", "成本价", MyNumericDataType.NumMoney) : nF.ShowInGrid = False
            nF = .AddNumericField("AverCostPrice", "平均成本价", MyNumericDataType.NumMoney) : nF.ShowInGrid = False

            ' Special-price flag, 0 or 1. When it is 1, AdjustSpecialProductSalesPrice, NodeText,
            ' NodeForeColor and the node images all switch to SP_SpecialPrice or the special look.
            nF = .AddNumericField("SP_IsSpecialProduct", "是否特价", MyNumericDataType.NumTinyInt)
            nF.ComboBoxFillItems.Add(0, "否")
            nF.ComboBoxFillItems.Add(1, "是")
            nF = .AddNumericField("SP_SpecialPrice", "特价(元)", MyNumericDataType.NumMoney)

            nF = .AddNumericField("AllowDiscount", "允许折扣", MyNumericDataType.NumTinyInt)
            nF.ComboBoxFillItems.Add(0, "否")
            nF.ComboBoxFillItems.Add(1, "是")
            nF = .AddNumericField("AllowScore", "允许积分", MyNumericDataType.NumTinyInt)
            nF.ComboBoxFillItems.Add(0, "否")
            nF.ComboBoxFillItems.Add(1, "是")

            nF = .AddNumericField("AllowSysScore", "允许系统积分", MyNumericDataType.NumTinyInt)
            nF.ComboBoxFillItems.Add(0, "否")
            nF.ComboBoxFillItems.Add(1, "是")
            nF.ShowInGrid = False
            nF = .AddNumericField("AllowLimitShop", "允许限制店面", MyNumericDataType.NumTinyInt)
            nF.ComboBoxFillItems.Add(0, "否")
            nF.ComboBoxFillItems.Add(1, "是")
            nF = .AddNumericField("SafetyStockLevel", "库存预警值", MyNumericDataType.NumSmallInt)
            nF = .AddNumericField("ReorderPoint", "记录点", MyNumericDataType.NumSmallInt) : nF.ShowInGrid = False
            nF = .AddDateTimeField("SellStartDate", "销售日期") : nF.ShowInGrid = False
            nF = .AddDateTimeField("SellEndDate", "结整销售日期") : nF.ShowInGrid = False
            nF = .AddDateTimeField("DiscontinuedDate", "过期日期") : nF.ShowInGrid = False
            nF = .AddTextField("ProductNote", "产品备注", 70)

            nF = .AddNumericField("CT_ChargeUnit", "计费周期", MyNumericDataType.NumTinyInt) : nF.ShowInGrid = False
            ' 计费周期: 0:小时, 1:天, 2:周, 3:月, 4:年
            nF.ComboBoxFillItems.Add(0, "小时")
            nF.ComboBoxFillItems.Add(1, "天")
            nF.ComboBoxFillItems.Add(2, "周")
            nF.ComboBoxFillItems.Add(3, "月")
            nF.ComboBoxFillItems.Add(4, "年")

            nF = .AddNumericField("CT_FirstPeriodTakeAll", "第一个周期按全额收费", MyNumericDataType.NumTinyInt) : nF.ShowInGrid = False

            nF = .AddFileIDField("PhotoFileID", "图片文件编号", MyFileType.ProductInfo)
            nF.ShowInGrid = False
            ' InUsing is set to 1 by SetUsingIfNeed and is not shown in the grid.
            nF = .AddNumericField("InUsing", "InUsing", MyNumericDataType.NumTinyInt) : nF.ShowInGrid = False

            nF = .AddNumericField("VendorID", "供应商", MyNumericDataType.NumInt) : nF.ShowInGrid = False
        End With

        ' Rejects two products with the same ProductCode. GetDetailExtend also looks products up
        ' by this code.
        Dim nUniConst As New TVIPCardUniqueConstraint(Me, "ProductCode")
        UniqueConstraints.AddObject(nUniConst)

        ' The current record is created after all fields exist, so record constructors and child
        ' tables can rely on the full field list.
        m_CurRecord = OnNewRecord()
        m_ProductExpandTbl = Nothing

        ' The expand table's name is looked up in the system table registry. An empty name means
        ' no extension is configured, and m_ProductExpandTbl stays Nothing.
        If Not bEnquiryOnly Then
            Dim oSysTbl As New VIPCardLibrary.Sys.CSysTableTbl(oApp)
            Dim sTblName As String = oSysTbl.GetActualTableName(lbeTableType.etProductTbl)
            If Len(sTblName) > 0 Then
                ' The expand table shares m_CurRecord and is registered as a child, so it follows
                ' the current product.
                m_ProductExpandTbl = New CProductExpandTbl(App, sTblName, m_CurRecord)
                OnAddChildTable(m_ProductExpandTbl)
            End If
        End If


        ' Adds an editable check-box column as the grid's first column, so rows can be selected.
        With GridOpArgs
            .InsertCheckedColumnAtFirst = True
            .EditableCheckedColumn = True
        End With
    End Sub


    ''' <summary>
    ''' Call this before importing. CheckImportValidated and OnAfterImportRecord read Quantity,
    ''' Shelf, LastPurchDate, VendorNameImport and UnitNameImport through FieldValue, and only these
    ''' unusable fields provide them.
    ''' </summary>
    Public Sub AddImportMustFields()
        Dim nF As TField

        With Me.Fields
            ' Quantity guards all three inventory columns together, so a second call does not add
            ' them again.
            If Not .ContainsKey("Quantity") Then
                nF = .AddUnUsableField("Quantity", "库存数量", MyDataCategory.CtFloat)
                nF = .AddUnUsableField("LastPurchDate", "最后进货日期", MyDataCategory.CtDateTime)
                nF = .AddUnUsableField("Shelf", "存放位置", MyDataCategory.CtIntStr) : nF.DataLength = 10
            End If
            ' The constructor always adds CategoryNameImport, so this check normally finds it
            ' already present.
            If Not Me.Fields.ContainsKey("CategoryNameImport") Then
                nF = .AddUnUsableField("CategoryNameImport", "类别名称", MyDataCategory.CtText) : nF.DataLength = 50
            End If
            If Not Me.Fields.ContainsKey("VendorNameImport") Then
                nF = .AddUnUsableField("VendorNameImport", "供货商名称", MyDataCategory.CtText) : nF.DataLength = 50
            End If
            If Not Me.Fields.ContainsKey("UnitNameImport") Then
                nF = .AddUnUsableField("UnitNameImport", "单位", 50) : nF.DataLength = 50
            End If
        End With

    End Sub

    ''' <summary>
    ''' The next id is the largest ProductID plus one, padded to ten digits. For example, a maximum
    ''' of 41 gives "0000000042". The cast expression is passed unchanged to GetMaxID.
    ''' </summary>
    Function CreateNewProductID() As String
        Dim nID As Long = Me.GetMaxID("cast(ProductID as bigint)") + 1
        Dim nStr As String = Format(nID, "0000000000")
        Return nStr
    End Function

    Public Overrides Function GetRecycleFieldList() As String
        ' The base list is extended with a leading comma. The base method must therefore return a
        ' list that these names can follow.
        Return MyBase.GetRecycleFieldList & ",ProductID,CategoryID,State,ProductCode,ProductName"
    End Function

    Public Overrides Function GetMustSelectedFieldList() As String
        ' Same columns as the recycle list plus ShortCut. These are always selected, so records
        ' loaded through a narrowed select still have the identity, state and code columns.
        Return MyBase.GetMustSelectedFieldList & ",ProductID,CategoryID,State,ProductCode,ProductName,ShortCut"
    End Function

#End Region

    ''' <summary>
    ''' Builds the set of distinct CategoryID values among the loaded rows, with each id stored as
    ''' both key and value. Rows in categories 5, 3 and 5 give the keys 3 and 5 in sorted order.
    ''' With no rows loaded the list is empty.
    ''' </summary>
    Public Function GetUsingCategIDList() As System.Collections.Generic.SortedList(Of Integer, Integer)

        Dim tabList As New System.Collections.Generic.SortedList(Of Integer, Integer)
        Dim nRec As CProductRecord

        For i As Integer = 0 To Me.Rows.UBound
            nRec = DirectCast(Me.Rows(i), CProductRecord)
            If Not tabList.ContainsKey(nRec.CategoryID) Then
                tabList.Add(nRec.CategoryID, nRec.CategoryID)
            End If
        Next i
        Return tabList
    End Function

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean
    End Function

#Region "Product Object Methods..."

    ' 生成新的商品对象
    Protected Overrides Function OnNewRecord() As TRecordBase
        ' Product-set tables get CProductSetRecord, which fixes ProductType and the tree parent
        ' key. Every other type, including OnlyEnquiryAll, gets a plain CProductRecord.
        Select Case ProductType
            Case lbeProductType.ProductSet
                Return New CProductSetRecord(Me)
            Case Else
                Return New CProductRecord(Me)
        End Select
    End Function

    Protected m_ProductType As lbeProductType = lbeProductType.Normal
    Public ReadOnly Property ProductType() As lbeProductType
        Get
            Return m_ProductType
        End Get
    End Property
#End Region

#Region "Method(New Table)..."

    '创建这个表的表头
    Public Overrides Function NewTable() As TTableBase
        ' The new table uses the default arguments: Normal product type and not enquiry-only. It
        ' does not copy this instance's ProductType or enquiry flag.
        Return New CProductTbl(App)
    End Function
#End Region

#Region "Special Field changed events..."
#End Region

#Region "Fill Combo Box Methods..."


    Public Function UnitIDComboBoxFillItems() As TIntKeyValueList
        Return App.ObjectManager.EnumComboItems.AllUnitItems
    End Function

    ''' <summary>
    ''' Registry users get the full product category list, and other users get the shop's category
    ''' list.
    ''' </summary>
    Public Function CategIDComboBoxFillItems() As TIntKeyValueList
        If App.CurrentUser.IsRegistryUser Then
            Return App.ObjectManager.EnumComboItems.ProductCategItems
        Else
            Return App.ObjectManager.EnumComboItems.ShopProductCategoryItems
        End If
    End Function

    ''' <summary>
    ''' Loads every row matching GetSelectAllSql, so the type and category filters from
    ''' OnGetWhereSegment_SelectAll apply. Any database error is shown before the grid is filled.
    ''' </summary>
    Public Overrides Sub FillGrid(ByVal oGrid As Object, Optional ByVal bGetRecordCount As Boolean = True)

        Dim sSql As String = Me.GetSelectAllSql
        Dim oDataTbl As DataTable = DB.GetDataTable(sSql)
        DB.DisplayErrorMsgIfExist()
        OnFillGrid(oGrid, oDataTbl)
    End Sub


#End Region

#Region "Submit Record Methods..."

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        ' 加入 ProductType 字段判断
        Dim sWhereSegProductType As String = "ProductType=" & CByte(Me.ProductType)
        ' OnlyEnquiryAll drops the type test, so every product type is listed. Any other type
        ' limits rows to that type and prefixes the column with the alias when one is set. With
        ' alias "p" this gives "p.ProductType=" followed by the type's numeric value.
        If Me.ProductType <> lbeProductType.OnlyEnquiryAll Then
            If Len(TableAlias) > 0 Then sWhereSegProductType = Me.TableAlias & "." & sWhereSegProductType
        Else
            sWhereSegProductType = ""
        End If
        Dim nSeg As String = sWhereSegProductType

        Dim nLimitedCategs As TIntKeyValueList
        ' App must be a TVIPCardApplicationLib here. DirectCast throws InvalidCastException for
        ' any other application type.
        With DirectCast(Me.App, TVIPCardApplicationLib)
            nLimitedCategs = .ObjectManager.EnumComboItems.LimitedCategoryItems
        End With
        ' Products in the limited categories are excluded. For limited categories 4 and 9 the
        ' segment becomes FdPrefix plus "CategoryID not in (" + the key list + ")", joined to the
        ' type test with AND. GetWhereKeyList supplies the exact list text.
        If nLimitedCategs.Count > 0 Then
            Dim sCategIdList As String = nLimitedCategs.GetWhereKeyList
            Dim sNoCategSeg As String = FdPrefix & "CategoryID not in (" & sCategIdList & ")"
            nSeg = MergeWhere_And(nSeg, sNoCategSeg)
        End If

        ' The base where segment is ANDed with this table's segment, so both filters must hold.
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, nSeg)
    End Function

    Public Overrides Sub OnBoforeSubmit(ByVal oRecord As lbDataAccessHelper.lbnDataAccess.TRecordBase)
        MyBase.OnBoforeSubmit(oRecord)
    End Sub

#End Region


    ''' <summary>
    ''' Loads the service categories into a fresh category table and then loads the matching
    ''' products through the overload.
    ''' </summary>
    Public Sub LoadCountProducts()
        Dim nCategTbl As New CProductCategoryTbl(App, True)
        nCategTbl.LoadServiceCategorys()
        Me.LoadCountProducts(nCategTbl)
    End Sub

    Public Sub LoadCountProducts(ByVal oCategoryTbl As CProductCategoryTbl)
        Dim nCateg As CProductCategoryTbl.CProductCategoryRecord
        Dim nCategIDs As String = ""
        ' Builds a comma-separated id list from every loaded category row. Categories 3 and 7 give
        ' "3,7".
        For i As Integer = 0 To oCategoryTbl.Rows.UBound
            nCateg = DirectCast(oCategoryTbl.Rows(i), CProductCategoryTbl.CProductCategoryRecord)
            If i = 0 Then
                nCategIDs = nCateg.CategoryID
            Else
                nCategIDs &= "," & nCateg.CategoryID
            End If
        Next
        ' Product sets are always included. When categories exist, the filter becomes the set test
        ' ORed with "CategoryID in (3,7)", wrapped in parentheses so it stays one unit when merged
        ' with other conditions. With no categories, only product sets load.
        Dim sSql_filter As String = "ProductType=" & CByte(lbeProductType.ProductSet)
        If Len(nCategIDs) > 0 Then
            nCategIDs = "CategoryID in (" & nCategIDs & ")"
            sSql_filter = "(" & MyBase.MergeWhere_Or(sSql_filter, nCategIDs) & ")"
        End If

        ' UserFilterWhere is set only for this load and cleared afterwards, so later LoadFromTable
        ' calls are not narrowed by it.
        Me.UserFilterWhere = sSql_filter
        Me.LoadFromTable()
        Me.UserFilterWhere = ""
    End Sub

    Public Overrides Function EmptyTable() As Boolean
        ' Deletes every product row of this RegisterID in one statement and returns True only when
        ' DB.Errors is empty afterwards. A RegisterID of 0 or less deletes nothing and returns
        ' False.
        If Me.RegisterID > 0 Then
            Dim sSql As String = DB.DeleteHead & " " & Me.TableName & " where RegisterID=" & Me.RegisterID
            DB.NonQuery(sSql)
            Return DB.Errors.Count < 1
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Zeroes TotalQty, Quantity and SalesQty in Prod_ProductInventory for this RegisterID. It runs
    ''' one update per shop loaded from the shop table, so shops not in that table keep their
    ''' quantities. Product rows are not touched.
    ''' </summary>
    Public Sub EmptyQtys()
        If Me.RegisterID > 0 Then
            Dim nShopTbl As New VIPCardLibrary.Sales.CShopTbl(App, True)
            nShopTbl.LoadFromTable()
            Dim nShop As VIPCardLibrary.Sales.CShopTbl.CShopRecord
            Dim sSql As String = ""

            For i As Integer = 0 To nShopTbl.Rows.UBound
                nShop = DirectCast(nShopTbl.Rows(i), VIPCardLibrary.Sales.CShopTbl.CShopRecord)
                sSql = DB.UpdateHead & " Prod_ProductInventory" _
                        & " set TotalQty=0,Quantity=0,SalesQty=0" _
                        & " where RegisterID=" & Me.RegisterID _
                        & " and ShopID=" & nShop.ShopID
                DB.NonQuery(sSql)
            Next
        Else
        End If
    End Sub

    ''' <summary>
    ''' Shadows hides any CProductRecord declared in the base class. Code that reaches records
    ''' through CProductTbl gets this class.
    ''' </summary>
    Public Shadows Class CProductRecord
        Inherits TShopOwnerMainRecord
        Implements ITreeViewMgrTreeNode

#Region "Fields here..."
        ''' <summary>
        ''' The public members mirror the columns declared in the constructor. SyncWithFields copies
        ''' them to and from the field list by column name.
        ''' </summary>
        Public ProductID As Integer = 0
        Public ProductCode As String = ""
        Public ProductType As lbeProductType = lbeProductType.Normal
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
        Public AllowLimitShop As Byte = 0 ' 允许在限制的店面以外的其它店面出售


        Public SafetyStockLevel As Short = 0
        Public ReorderPoint As Short = 0 ' Maybe greater than SafetyStockLevel
        ''' <summary>
        ''' Dates default to CFormat.ZeroDate instead of Nothing, so an unset date has a fixed
        ''' value.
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
        Public VendorID As Integer = 0
        Public CategoryNameImport As String = ""

#End Region

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' Loads the product with this id. ProductID is assigned again after GetDetail, so the
        ''' record always keeps the requested id, even when no row is found.
        ''' </summary>
        Public Sub New(ByVal oTable As TTableBase, ByVal nProductID As Integer)
            MyBase.New(oTable)
            Me.ProductID = nProductID
            Me.GetDetail()
            Me.ProductID = nProductID
        End Sub

        Public Function CanChangeState() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' A product's own SafetyStockLevel wins when it is positive. Otherwise the category's
        ''' level is used: 0 here and 10 on the category gives 10.
        ''' </summary>
        Public Function GetSafetyStockLevel() As Single
            If Me.SafetyStockLevel > 0 Then
                Return Me.SafetyStockLevel
            Else
                Return Me.GetCategoryRecord.GetSafetyStockLevel
            End If
        End Function

        ''' <summary>
        ''' The category record is cached per product record. It is reloaded from CategoryID on
        ''' every GetCategoryRecord call, so a change to CategoryID is picked up.
        ''' </summary>
        Private m_ProductCategRecord As CProductCategoryTbl.CProductCategoryRecord

        Public Function GetCategoryRecord() As CProductCategoryTbl.CProductCategoryRecord
            If m_ProductCategRecord Is Nothing Then
                Dim nCateg As New CProductCategoryTbl(App, True)
                m_ProductCategRecord = nCateg.NewRecord(lbeRecordState.lbiValueFromFields)
            End If
            ' CategoryID is written both before and after GetDetail, so the returned record always
            ' carries this product's CategoryID, even if GetDetail changed it.
            m_ProductCategRecord.CategoryID = Me.CategoryID
            m_ProductCategRecord.GetDetail()
            m_ProductCategRecord.CategoryID = Me.CategoryID
            Return m_ProductCategRecord
        End Function


        ' Read or write to / from Field values to properties
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            ' The base members are synced first. The True branch writes members into the table's
            ' fields, and the False branch reads them back. Any column added in the constructor
            ' needs a member here and a line in both branches.
            MyBase.SyncWithFields(bRecordToField)
            Dim nFields As TFieldList = Me.Table.Fields()
            If bRecordToField Then
                nFields("ProductID").Value = Me.ProductID
                nFields("ProductCode").Value = Me.ProductCode
                nFields("ProductType").Value = Me.ProductType
                nFields("ProductName").Value = Me.ProductName
                nFields("ProductNote").Value = Me.ProductNote
                nFields("ShortCut").Value = Me.ShortCut


                nFields("CategoryID").Value = Me.CategoryID
                nFields("ABC").Value = Me.ABC
                nFields("UnitID").Value = Me.UnitID


                nFields("ProdModelID").Value = Me.ProdModelID

                nFields("PurchasePrice").Value = Me.PurchasePrice
                nFields("SalePrice").Value = Me.SalePrice
                nFields("StdCostPrice").Value = Me.StdCostPrice
                nFields("AverCostPrice").Value = Me.AverCostPrice
                nFields("SP_IsSpecialProduct").Value = Me.SP_IsSpecialProduct
                nFields("SP_SpecialPrice").Value = Me.SP_SpecialPrice

                nFields("AllowScore").Value = Me.AllowScore
                nFields("AllowDiscount").Value = Me.AllowDiscount
                nFields("AllowSysScore").Value = Me.AllowSysScore
                nFields("AllowLimitShop").Value = Me.AllowLimitShop


                nFields("SafetyStockLevel").Value = Me.SafetyStockLevel
                nFields("ReorderPoint").Value = Me.ReorderPoint
                nFields("SellStartDate").Value = Me.SellStartDate
                nFields("SellEndDate").Value = Me.SellEndDate
                nFields("DiscontinuedDate").Value = Me.DiscontinuedDate

                nFields("CT_ChargeUnit").Value = Me.CT_ChargeUnit
                nFields("CT_FirstPeriodTakeAll").Value = Me.CT_FirstPeriodTakeAll

                nFields("State").Value = Me.State

                nFields("PhotoFileID").Value = Me.PhotoFileID

                ' CategoryNameImport is synced like a stored column, so a category name supplied
                ' by an import reaches the member that CheckImportValidated reads.
                nFields("CategoryNameImport").Value = Me.CategoryNameImport
                nFields("InUsing").Value = Me.InUsing

                nFields("Specification").Value = Me.Specification
                nFields("SalePrice1").Value = Me.SalePrice1
                nFields("SalePrice2").Value = Me.SalePrice2
                nFields("SalePrice3").Value = Me.SalePrice3
                nFields("SalePrice4").Value = Me.SalePrice4
                nFields("SalePrice5").Value = Me.SalePrice5

                nFields("VendorID").Value = Me.VendorID

            Else
                ' Each read assigns the field's Value to a typed member through implicit
                ' conversion, so the value must convert to that member's type.
                Me.ProductID = nFields("ProductID").Value
                Me.ProductCode = nFields("ProductCode").Value
                Me.ProductType = nFields("ProductType").Value
                Me.ProductName = nFields("ProductName").Value
                Me.ProductNote = nFields("ProductNote").Value
                Me.ShortCut = nFields("ShortCut").Value

                Me.CategoryID = nFields("CategoryID").Value
                Me.ABC = nFields("ABC").Value
                Me.UnitID = nFields("UnitID").Value

                Me.ProdModelID = nFields("ProdModelID").Value
                Me.PurchasePrice = nFields("PurchasePrice").Value
                Me.SalePrice = nFields("SalePrice").Value
                Me.StdCostPrice = nFields("StdCostPrice").Value
                Me.AverCostPrice = nFields("AverCostPrice").Value

                Me.SP_IsSpecialProduct = nFields("SP_IsSpecialProduct").Value
                Me.SP_SpecialPrice = nFields("SP_SpecialPrice").Value


                Me.AllowScore = nFields("AllowScore").Value
                Me.AllowDiscount = nFields("AllowDiscount").Value
                Me.AllowSysScore = nFields("AllowSysScore").Value
                Me.AllowLimitShop = nFields("AllowLimitShop").Value

                Me.SafetyStockLevel = nFields("SafetyStockLevel").Value
                Me.ReorderPoint = nFields("ReorderPoint").Value
                Me.SellStartDate = nFields("SellStartDate").Value
                Me.SellEndDate = nFields("SellEndDate").Value
                Me.DiscontinuedDate = nFields("DiscontinuedDate").Value

                Me.CT_ChargeUnit = nFields("CT_ChargeUnit").Value
                Me.CT_FirstPeriodTakeAll = nFields("CT_FirstPeriodTakeAll").Value

                Me.State = nFields("State").Value
                Me.PhotoFileID = nFields("PhotoFileID").Value
                Me.CategoryNameImport = nFields("CategoryNameImport").Value
                Me.InUsing = nFields("InUsing").Value

                Me.Specification = nFields("Specification").Value
                Me.SalePrice1 = nFields("SalePrice1").Value
                Me.SalePrice2 = nFields("SalePrice2").Value
                Me.SalePrice3 = nFields("SalePrice3").Value
                Me.SalePrice4 = nFields("SalePrice4").Value
                Me.SalePrice5 = nFields("SalePrice5").Value

                Me.VendorID = nFields("VendorID").Value


            End If
        End Sub


        ''' <summary>
        ''' Deleting through the normal path is refused whenever CanDelete is False.
        ''' </summary>
        Protected Overrides Function OnBeforeDelete() As Boolean
            Return Me.CanDelete
        End Function

        Public Overrides Function CanDelete() As Boolean
            ' A product that appears in any sales order detail cannot be deleted. Error 1001,
            ' carrying the product code and name, is added to DB.Errors so the caller can show it.
            If VIPCardLibrary.Sales.Order.CSalesOrderDetailTbl.gCheckExistOfProductID(Me.App, ProductID) Then
                DB.Errors.Add(1001, "CanDelete", Me.ProductCode & " : " & Me.ProductName & " 有售出记录，禁止删除！")
                Return False
            Else
                Return True
            End If
        End Function

        Public Sub SetUsingIfNeed()
            ' The database is updated only when the flag is still 0. The flag is then set in
            ' memory, so later calls on the same record issue no SQL.
            If Me.InUsing < 1 Then

                Dim sSql = DB.UpdateHead & " " & Table.TableName & " set InUsing=1" & vbCrLf & " where RegisterID=" & Me.RegisterID & " and ProductID=" & Me.ProductID
                DB.NonQuery(sSql)
                Me.InUsing = 1
            End If
        End Sub

        ''' <summary>
        ''' Looks a product up by ProductCode within this RegisterID, with the code quoted through
        ''' AddC. On a match, the first row fills the record and True is returned. On no match, the
        ''' values are emptied and False is returned.
        ''' </summary>
        Public Function GetDetailExtend(ByVal sProductCode As String) As Boolean
            Dim sSql As String = DB.SelectHead & " * from " & Table.TableName _
                    & " where RegisterID=" & Me.RegisterID _
                    & " and ProductCode=" & SelectDB.AddC(sProductCode)
            Dim oTbl As DataTable = SelectDB.GetDataTable(sSql)
            If oTbl.Rows.Count > 0 Then
                Me.GetValuesFromDataTbl(oTbl, 0)
                Return True
            Else
                Me.EmptyValues()
                Return False
            End If
        End Function

        Public Sub AdjustSpecialProductSalesPrice()
            ' Only the in-memory SalePrice changes. With SalePrice 50 and special price 39 on a
            ' flagged product, SalePrice becomes 39. Unflagged products keep their price.
            If SP_IsSpecialProduct > 0 Then Me.SalePrice = Me.SP_SpecialPrice
        End Sub

        Public Function GetInventoryQty(ByVal nShopID As Integer) As Single
            ' Uses the parent table's shared InventoryTbl and a fresh record on each call, looked
            ' up by ShopID and ProductID. The returned Quantity is whatever GetDetail left in the
            ' record.
            Dim oTbl As CProductInventoryTbl = DirectCast(Me.Table, CProductTbl).InventoryTbl
            Dim oRec As CProductInventoryTbl.CProductInventoryRecord = oTbl.NewRecord(lbeRecordState.lbiValueFromFields)
            oRec.ShopID = nShopID
            oRec.ProductID = Me.ProductID
            oRec.GetDetail()
            Return oRec.Quantity
        End Function

        Public Function GetInventoryQty() As Single
            ' Uses the current user's operating shop.
            Return Me.GetInventoryQty(Me.App.CurrentUser.OpShopID)
        End Function


        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()

        End Sub

        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()

            Try
                ' An id is assigned only when none is set. On MsSql the id is the maximum plus
                ' one, and other providers use GetMaxIDExtend. Any exception is caught and
                ' ignored, so ProductID then keeps its earlier value.
                If Me.ProductID < 1 Then
                    If DB.ProviderType = lbeProviderType.MsSql Then
                        Me.ProductID = Me.Table.GetMaxID("ProductID") + 1
                    Else
                        Me.ProductID = Me.Table.GetMaxIDExtend("ProductID")
                    End If
                End If
            Catch ex As Exception

            End Try
        End Sub

#Region "ITreeViewMgrTreeNode treeview support..."
        ReadOnly Property NodeForeColor() As System.Drawing.Color Implements ITreeViewMgrTreeNode.NodeForeColor
            Get
                ' Special-price products are drawn in red and all others in black.
                If SP_IsSpecialProduct > 0 Then
                    Return Color.Red
                Else
                    Return Color.Black
                End If
            End Get
        End Property

        ReadOnly Property NodeHidden() As Boolean Implements ITreeViewMgrTreeNode.NodeHidden
            Get
                Return False
            End Get
        End Property

        ReadOnly Property NodeImgIndex() As Integer Implements ITreeViewMgrTreeNode.NodeImgIndex
            Get
                '   1      "Unit"
                '   2      "Document"
                '   3      "Folder - Opened"
                '   4      "Expense"
                '   5      "Income"
                '   6      "Key"
                If SP_IsSpecialProduct > 0 Then
                    Return 6
                Else
                    Return 2
                End If
            End Get
        End Property

        ReadOnly Property NodeKey() As String Implements ITreeViewMgrTreeNode.NodeKey
            Get
                ' The integer ProductID becomes the node key text, for example 42 becomes "42".
                Return ProductID
            End Get
        End Property

        Overridable ReadOnly Property NodeParentKey() As String Implements ITreeViewMgrTreeNode.NodeParentKey
            Get
                ' Product sets hang under the shared set id from gProductSetCategID. Other
                ' products use "-" plus their CategoryID, so category 12 gives "-12". The set key
                ' has no dash prefix.
                If ProductType = lbeProductType.ProductSet Then
                    Return gProductSetCategID
                Else
                    Return "-" & CategoryID
                End If
            End Get
        End Property

        ReadOnly Property NodeSelectedImgIndex() As Integer Implements ITreeViewMgrTreeNode.NodeSelectedImgIndex
            Get
                If SP_IsSpecialProduct > 0 Then
                    Return 6
                Else
                    Return 2
                End If
            End Get
        End Property

        ReadOnly Property NodeText() As String Implements ITreeViewMgrTreeNode.NodeText
            Get
                Dim sPrice As String
                With DirectCast(Table, CProductTbl)
                    ' TextDisplayMode is read from the owning table, so every node of that table
                    ' uses the same price. Sales-price mode shows SP_SpecialPrice for flagged
                    ' products, and unknown modes fall back to SalePrice.
                    Select Case .TextDisplayMode
                        Case lbeTextDisplayMode.ShowSalesPrice
                            If SP_IsSpecialProduct > 0 Then
                                sPrice = CFormat.FormatNumber2(SP_SpecialPrice)
                            Else
                                sPrice = CFormat.FormatNumber2(SalePrice)
                            End If
                        Case lbeTextDisplayMode.ShowPrice
                            sPrice = CFormat.FormatNumber2(PurchasePrice)
                        Case lbeTextDisplayMode.ShowStdCost
                            sPrice = CFormat.FormatNumber2(StdCostPrice)
                        Case Else
                            sPrice = CFormat.FormatNumber2(SalePrice)
                    End Select
                End With

                ' The text is the product name followed by the chosen price in parentheses.
                Return ProductName & "(" & sPrice & ")"
            End Get
        End Property
#End Region

        Public Overrides Function CheckImportValidated() As Boolean
            Dim bRetVal As Boolean
            ' A row needs both a ProductCode and a ProductName. Without them it is rejected and no
            ' category, vendor or unit lookups run.
            If Len(ProductCode) <= 0 OrElse Len(ProductName) <= 0 Then
                bRetVal = False
            Else
                bRetVal = True
            End If

            If bRetVal Then
                If Len(Me.CategoryNameImport) > 0 Then
                    ' The parent table's cached category table is reused across imported rows. A
                    ' category name that is not found is created, and either way its CategoryID is
                    ' copied into the product.
                    Dim oCategTbl As CProductCategoryTbl = DirectCast(Me.Table, CProductTbl).ProductCategoryTbl
                    Dim oCategRec As CProductCategoryTbl.CProductCategoryRecord = oCategTbl.NewRecord(lbeRecordState.lbiValueFromFields)
                    If oCategRec.GetDetailExtend(CategoryNameImport) > -1 Then
                        ' already exist...
                    Else
                        oCategRec.CategoryName = Me.CategoryNameImport
                        oCategRec.SetValuesToFields()
                        oCategRec.SubmitExtend()
                    End If
                    Me.CategoryID = oCategRec.CategoryID
                End If

                ' The vendor and unit names come from the unusable fields added by
                ' AddImportMustFields. Each name is looked up and created when GetDetailExtend
                ' returns -1, and the resulting id is copied into the product.
                If Len(FieldValue("VendorNameImport")) > 0 Then
                    Dim oVendorTbl As New VIPCardLibrary.Purchase.CVendorTbl(Me.App, lbeVendorType.Vendor, True)
                    Dim oVendor As VIPCardLibrary.Purchase.CVendorTbl.CVendorRecord = oVendorTbl.NewRecord()
                    oVendor.VendorName = FieldValue("VendorNameImport")
                    If oVendor.GetDetailExtend(oVendor.VendorName) > -1 Then
                        ' already exist...
                    Else
                        oVendor.VendorName = FieldValue("VendorNameImport")
                        oVendor.SetValuesToFields()
                        oVendor.SubmitExtend()
                    End If
                    Me.VendorID = oVendor.VendorID
                End If

                If Len(FieldValue("UnitNameImport")) > 0 Then

                    Dim oUnitTbl As New VIPCardLibrary.Products.CUnitTbl(Me.App, True)
                    Dim oUnit As VIPCardLibrary.Products.CUnitTbl.CUnitRecord = oUnitTbl.NewRecord()
                    oUnit.UnitName = FieldValue("UnitNameImport")
                    If oUnit.GetDetailExtend(oUnit.UnitName) > -1 Then
                        ' already exist...
                    Else
                        oUnit.UnitName = FieldValue("UnitNameImport")
                        oUnit.SetValuesToFields()
                        oUnit.SubmitExtend()
                    End If
                    Me.UnitID = oUnit.UnitID
                End If

                ' ShortCut is rebuilt from the spelling of ProductName and cut to the ShortCut
                ' field's length of 50, replacing any imported value.
                Me.ShortCut = Left(ChineseSpell.GetChsSpell(Me.ProductName), Table.Fields.Item("ShortCut").DataLength)
            End If
            Return bRetVal
        End Function

        ''' <summary>
        ''' Inventory is written only when the row has a numeric quantity, a shelf, or a valid
        ''' purchase date. Otherwise nothing is submitted and False is returned.
        ''' </summary>
        Public Overrides Function OnAfterImportRecord() As Boolean
            Dim oJk As Object = FieldValue("Quantity")
            Dim oWh As Object = FieldValue("Shelf")
            Dim oJkdate As Object = FieldValue("LastPurchDate")

            Dim bDoSubmit As Boolean = False
            If IsNumeric(oJk) AndAlso Len(oJk) > 0 Then bDoSubmit = True
            If Len(oWh) > 0 Then bDoSubmit = True
            If IsDate(oJkdate) Then bDoSubmit = True

            Dim bRetVal As Boolean = False
            If bDoSubmit Then
                Dim nProductID As Integer = Me.ProductID
                Dim nTbl As New CProductInventoryTbl(App, False)
                Dim nRec As CProductInventoryTbl.CProductInventoryRecord = nTbl.NewRecord
                nRec.ProductID = nProductID
                nRec.ShopID = App.OpShopID
                ' An existing inventory row for this product and shop is updated, and a missing
                ' one is added. ProductID and ShopID are assigned again after GetDetail so the
                ' keys stay correct.
                If nRec.GetDetail Then nRec.SetModified() Else nRec.SetAdded()
                nRec.ProductID = nProductID
                nRec.ShopID = App.OpShopID
                ' A non-numeric quantity is stored as 0. The shelf text is cut to the inventory
                ' table's Shelf length, and the date is set only when it parses.
                If IsNumeric(oJk) Then nRec.Quantity = TxtToNum(oJk) Else nRec.Quantity = 0
                nRec.Shelf = Left(oWh, nTbl.Fields.Item("Shelf").DataLength)
                If IsDate(oJkdate) Then nRec.LastPurchDate = oJkdate
                bRetVal = nRec.SubmitExtend()
            End If

            Return bRetVal
        End Function


        ''' <summary>
        ''' Removes the product after a Yes/No prompt. It does not call CanDelete, so sales order
        ''' details and their cache rows for the product are deleted as well.
        ''' </summary>
        Public Sub DeleteForever()
            If Me.ProductID > 0 Then
                Dim sWarn As String = "真要永久删除此产品(" & ProductCode & ":" & ProductName & ")吗？"

                If MsgBox(sWarn, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, App.MsgBoxTitle) = MsgBoxResult.Yes Then
                    ' Every statement uses the same RegisterID and ProductID condition, so only
                    ' this product's rows in each listed table are removed.
                    Dim sWhereSeg As String = " where RegisterID=" & Me.RegisterID & " and ProductID=" & Me.ProductID

                    Dim sSql As String = ""
                    ' All deletes run in one transaction. If DB.Errors has any entry at the end,
                    ' everything is rolled back and the errors are shown. Otherwise all deletes
                    ' are committed together.
                    DB.BeginTransaction()
                    sSql = DB.DeleteHead & " Prod_ProductSetProduct" & sWhereSeg
                    DB.NonQuery(sSql)
                    sSql = DB.DeleteHead & " Human_EmployeeCntCsmMention" & sWhereSeg
                    DB.NonQuery(sSql)
                    sSql = DB.DeleteHead & " Human_EmployeeConsumeMention" & sWhereSeg
                    DB.NonQuery(sSql)
                    sSql = DB.DeleteHead & " Prod_ProductOverTimeRule" & sWhereSeg
                    DB.NonQuery(sSql)
                    sSql = DB.DeleteHead & " Prod_SubProduct" & sWhereSeg
                    DB.NonQuery(sSql)
                    sSql = DB.DeleteHead & " Sales_SalesOrderDetailCache" & sWhereSeg
                    DB.NonQuery(sSql)
                    sSql = DB.DeleteHead & " Sales_SalesOrderDetail" & sWhereSeg
                    DB.NonQuery(sSql)
                    sSql = DB.DeleteHead & " Prod_WorkOrderRouting" & sWhereSeg
                    DB.NonQuery(sSql)
                    sSql = DB.DeleteHead & " Purch_ProductVendor" & sWhereSeg
                    DB.NonQuery(sSql)
                    sSql = DB.DeleteHead & " Prod_ProductSalePriceHistory" & sWhereSeg
                    DB.NonQuery(sSql)
                    sSql = DB.DeleteHead & " Prod_ProductCostHistory" & sWhereSeg
                    DB.NonQuery(sSql)
                    sSql = DB.DeleteHead & " Prod_ProductDocument" & sWhereSeg
                    DB.NonQuery(sSql)
                    sSql = DB.DeleteHead & " Prod_TransactionHistory" & sWhereSeg
                    DB.NonQuery(sSql)
                    sSql = DB.DeleteHead & " Prod_Product" & sWhereSeg
                    DB.NonQuery(sSql)

                    sSql = DB.DeleteHead & " Purch_OrderDetail" & sWhereSeg
                    DB.NonQuery(sSql)
                    sSql = DB.DeleteHead & " Sales_MemberProductInventory" & sWhereSeg
                    DB.NonQuery(sSql)
                    sSql = DB.DeleteHead & " Prod_WorkOrder" & sWhereSeg
                    DB.NonQuery(sSql)

                    sSql = DB.DeleteHead & " VIP_TimeFrame_Product" & sWhereSeg
                    DB.NonQuery(sSql)

                    sSql = DB.DeleteHead & " Prod_ProductInventory" & sWhereSeg
                    DB.NonQuery(sSql)
                    sSql = DB.DeleteHead & " Sales_MemberGradeInit" & sWhereSeg
                    DB.NonQuery(sSql)
                    sSql = DB.DeleteHead & " Prod_ProductParam" & sWhereSeg
                    DB.NonQuery(sSql)
                    sSql = DB.DeleteHead & " Sales_ShopTimeFrameD" & sWhereSeg
                    DB.NonQuery(sSql)

                    If DB.Errors.Count > 0 Then
                        DB.RollbackTransaction()
                        DB.DisplayErrorMsgIfExist()
                    Else
                        DB.CommitTransaction()
                    End If

                End If
            End If
        End Sub


        ''' <summary>
        ''' Product nodes always report themselves as expanded.
        ''' </summary>
        Public ReadOnly Property AutoExpanded() As Boolean Implements ITreeViewMgrTreeNode.AutoExpanded
            Get
                Return True
            End Get
        End Property
    End Class
    Public Class CProductSetRecord
        Inherits CProductRecord
        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
            ' ProductType is fixed after the base constructor runs, so set records always carry
            ' the set type even before loading.
            Me.ProductType = lbeProductType.ProductSet
        End Sub
        ''' <summary>
        ''' Always returns the shared set parent id. NodeParentKey in CProductRecord gives the same
        ''' result when ProductType is ProductSet.
        ''' </summary>
        Public Overrides ReadOnly Property NodeParentKey() As String
            Get
                Return gProductSetCategID
            End Get
        End Property

    End Class


    Public ReadOnly Property ExpandTable() As CProductExpandTbl
        Get
            Return m_ProductExpandTbl
        End Get
    End Property

    Public Function HasExpandTable() As Boolean
        Return Not m_ProductExpandTbl Is Nothing
    End Function

    '  历史成本价录入表...(ProductCostHistoryTbl)...
    Public ReadOnly Property CostHistoryTbl() As CProductCostHistoryTbl
        Get
            ' Created on first read and bound to the current record. DeleteFollowParent is False,
            ' so cost history rows are kept when a product is deleted through the child-table
            ' mechanism. Sale-price history below behaves the same way.
            If m_ProductCostHistoryTbl Is Nothing Then
                m_ProductCostHistoryTbl = New CProductCostHistoryTbl(Me.App, CurRecord)
                m_ProductCostHistoryTbl.DeleteFollowParent = False
                OnAddChildTable(m_ProductCostHistoryTbl)
            End If
            Return m_ProductCostHistoryTbl
        End Get
    End Property
    '  历史销售价录入表...(ProductSalePriceHistoryTbl)...
    Public ReadOnly Property SalePriceHistoryTbl() As CProductSalePriceHistoryTbl
        Get
            If m_ProductSalePriceHistoryTbl Is Nothing Then
                m_ProductSalePriceHistoryTbl = New CProductSalePriceHistoryTbl(Me.App, CurRecord)
                m_ProductSalePriceHistoryTbl.DeleteFollowParent = False
                OnAddChildTable(m_ProductSalePriceHistoryTbl)
            End If
            Return m_ProductSalePriceHistoryTbl
        End Get
    End Property
    '  文档归档录入表...(ProductDocumentTbl)...
    Public ReadOnly Property DocumentTbl() As CProductDocumentTbl
        Get
            ' Unlike the history tables, DeleteFollowParent is left unchanged here.
            If m_ProductDocumentTbl Is Nothing Then
                m_ProductDocumentTbl = New CProductDocumentTbl(Me.App, CurRecord)
                OnAddChildTable(m_ProductDocumentTbl)
            End If
            Return m_ProductDocumentTbl
        End Get
    End Property
    '  商品库存...(ProductInventoryTbl)...
    Public ReadOnly Property InventoryTbl() As CProductInventoryTbl
        Get
            ' Not bound to the current record and not registered as a child. GetInventoryQty
            ' supplies ShopID and ProductID for each lookup.
            If m_ProductInventoryTbl Is Nothing Then
                m_ProductInventoryTbl = New CProductInventoryTbl(Me.App, False)
            End If
            Return m_ProductInventoryTbl
        End Get
    End Property
    Public ReadOnly Property OverTimeRule() As CProductOverTimeRuleTbl
        Get
            If m_ProductOverTimeRuleTbl Is Nothing Then
                m_ProductOverTimeRuleTbl = New CProductOverTimeRuleTbl(Me.App, CurRecord)
                OnAddChildTable(m_ProductOverTimeRuleTbl)
            End If
            Return m_ProductOverTimeRuleTbl
        End Get
    End Property

    Public ReadOnly Property ProductMentionTbl() As CProductMentionTbl
        Get
            If m_ProductMentionTbl Is Nothing Then
                m_ProductMentionTbl = New CProductMentionTbl(Me.App, CurRecord)
                OnAddChildTable(m_ProductMentionTbl)
            End If
            Return m_ProductMentionTbl
        End Get
    End Property


#Region "SubTables (套餐配置的独有虚属性，生成子表(产品套餐的个性化定制))..."
    Protected m_ProductSetShopTbl As CProductSetShopTbl = Nothing
    Protected m_ProductSetProductTbl As CProductSetProductTbl = Nothing

    ''' <summary>
    ''' The current record must be a CProductSetRecord, which holds only when the table's
    ''' ProductType is ProductSet. DirectCast throws otherwise. The same applies to
    ''' ProductSetProductTbl.
    ''' </summary>
    Public ReadOnly Property ProductSetShopTbl() As CProductSetShopTbl
        Get
            If m_ProductSetShopTbl Is Nothing Then
                m_ProductSetShopTbl = New CProductSetShopTbl(App, DirectCast(CurRecord, CProductSetRecord))
                OnAddChildTable(m_ProductSetShopTbl)
            End If
            Return m_ProductSetShopTbl
        End Get
    End Property

    Public ReadOnly Property ProductSetProductTbl() As CProductSetProductTbl
        Get
            If m_ProductSetProductTbl Is Nothing Then
                m_ProductSetProductTbl = New CProductSetProductTbl(App, DirectCast(CurRecord, CProductSetRecord))
                OnAddChildTable(m_ProductSetProductTbl)
            End If
            Return m_ProductSetProductTbl
        End Get
    End Property

#End Region

    ''' <summary>
    ''' A fixed pseudo category id used as the tree parent key of product sets: Integer.MaxValue −
    ''' 100000 = 2147383647. The special-product id just below it is 2147383646.
    ''' </summary>
    Public Shared gProductSetCategID As Integer = Integer.MaxValue - 100000
    Public Shared gSpecialProductCategID As Integer = gProductSetCategID - 1

#Region "Product Category Table..."

    Private m_ProductCategoryTbl As CProductCategoryTbl
    Public ReadOnly Property ProductCategoryTbl() As CProductCategoryTbl
        Get
            ' Built once on first read, enquiry style, and reused by CheckImportValidated for
            ' every imported row.
            If m_ProductCategoryTbl Is Nothing Then m_ProductCategoryTbl = New CProductCategoryTbl(Me.App, True)
            Return m_ProductCategoryTbl
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Chooses which price NodeText shows for all records of this table. The default is the sales
    ''' price.
    ''' </summary>
    Public TextDisplayMode As lbeTextDisplayMode = lbeTextDisplayMode.ShowSalesPrice

End Class

End Namespace
