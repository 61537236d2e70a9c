' Defines the inventory table Prod_ProductInventory, aliased a and joined to the product view
' aliased b, for inventory enquiry. pAddFields declares the columns: ProductID and ShopID form the
' key, descriptive and price columns are marked as system fields, and two formula fields compute
' amounts from b's prices and a.Quantity. The join and where overrides limit rows to the current
' shop owner, to one category type and, when the ShopID combo list yields keys, to the listed
' shops. The nested record class holds one row in public members and copies them to and from the
' table's fields in SyncWithFields.
Imports lbDataAccessHelper.lbnDataAccess

Namespace Products
Public Class CProductInventoryEnquiryTbl
    Inherits TVIPCardTable

    ''' <summary>
    ''' The optional flag decides whether the UnitID and ShopID combo lists are filled.
    ''' OnGetWhereSegment_SelectAll builds its shop filter from the ShopID list, and when that
    ''' list's key list comes back empty, no shop limit is added.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, Optional ByVal bFillComboBoxItems As Boolean = False)
        MyBase.New(oApp, "Prod_ProductInventory")
        Me.pAddFields(bFillComboBoxItems) '加字段
        ' The alias is set to a because the join, the formulas and the where clauses all name the
        ' inventory table as a.
        Me.TableAlias = "a"
    End Sub

    Private Sub pAddFields(ByVal bFillComboBoxItems As Boolean)
        Dim oField As TField
        Dim oFields As TFieldList
        Dim oUnitTbl As CUnitTbl

        oFields = Me.Fields
        oField = oFields.AddNumericField("ProductID", "ProductID", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.lbgLongNo, 0, 0)
        ' ProductID and ShopID are both marked as primary key, so a row is identified by the pair.
        oField.IsPrimaryKey = True
        oField.ShowInGrid = False
        oField = oFields.AddTextField("ProductCode", "产品代码", 25)
        oField.FieldCategory = lbeFieldCategory.lbgSystemField

        oField = oFields.AddTextField("ProductName", "产品名称", 50)
        oField.FieldCategory = lbeFieldCategory.lbgSystemField

        oField = oFields.AddTextField("Specification", "品名规格", 50)
        oField.FieldCategory = lbeFieldCategory.lbgSystemField

        oField = oFields.AddNumericField("CategoryID", "CategoryID", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.lbgLongNo, 0, 0)
        oField.FieldCategory = lbeFieldCategory.lbgSystemField
        oField.ShowInGrid = False

        oField = oFields.AddNumericField("UnitID", "单位", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.lbgLongNo, 0, 0)
        oField.FieldCategory = lbeFieldCategory.lbgSystemField
        If bFillComboBoxItems Then
            ' CUnitTbl is created with True so that its unit combo items exist to copy into
            ' UnitID.
            oUnitTbl = New CUnitTbl(App, True)
            oField.ComboBoxFillItems.AddFrom(oUnitTbl.UnitIDComboBoxFillItems, True)
        End If
        oField = oFields.AddNumericField("ShopID", "店铺", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.lbgLongNo, 0, 0)
        oField.IsPrimaryKey = True
        If bFillComboBoxItems Then
            oField.ComboBoxFillItems.AddFrom(Me.App.UserShopComboBoxFillItems(False), True)
        End If
        oField = oFields.AddNumericField("TotalQty", "总进货量", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.lbgDouble, 0, 0)
        oField.ShowInGrid = False

        ' Quantity is lbgFloat while TotalQty is lbgDouble, matching the Single and Double members
        ' of the record class.
        oField = oFields.AddNumericField("Quantity", "库存量", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.lbgFloat, 0, 0)
        oField.TextFormat = "0.0" '设置Quantity的TextFormat属性

        oField = oFields.AddNumericField("SalesQty", "总销售量", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.lbgFloat, 0, 0)
        oField.ShowInGrid = False


        oField = oFields.AddNumericField("PurchasePrice", "成本价", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.lbgFloat, 0, 0)
        oField.FieldCategory = lbeFieldCategory.lbgSystemField
        oField.ShowInGrid = True
        oField.TextFormat = "0.00"

        ' The formula multiplies the view's purchase price by the stock quantity. A price of 2.50
        ' and a quantity of 4 give 10, shown as 10.0 by the 0.0 format.
        oField = oFields.AddFormulaField("StdCostAmount", _
                "成本金额", _
                "b.PurchasePrice*a.Quantity as StdCostAmount", _
                "b.PurchasePrice*a.Quantity as StdCostAmount")
        oField.ShowInGrid = True
        oField.TextFormat = "0.0"
        oField.DataLength = 18

        oField = oFields.AddNumericField("SalePrice", "销售价", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.lbgFloat, 0, 0)
        oField.FieldCategory = lbeFieldCategory.lbgSystemField
        oField.TextFormat = "0.00"

        ' Same pattern with the sale price. Both formulas resolve only while b is joined as in
        ' OnGetConnectSegment.
        oField = oFields.AddFormulaField("SalePriceAmount", _
           "销售金额", _
           "b.SalePrice*a.Quantity as SalePriceAmount", _
           "b.SalePrice*a.Quantity as SalePriceAmount")
        oField.TextFormat = "0.0"
        oField.DataLength = 18

        oField = oFields.AddTextField("Shelf", "框", 10)
        oField.ShowInGrid = False


        oField = oFields.AddNumericField("Bin", "格", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.lbgLongNo, 0, 0)
        oField.ShowInGrid = False


        oFields = Nothing

    End Sub

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean

    End Function

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CProductInventoryEnquiryRecord(Me)
    End Function
    ''' <summary>
    ''' NewTable passes only the application, so the copy uses the default False and its combo lists
    ''' are not filled.
    ''' </summary>
    Public Overrides Function NewTable() As TTableBase
        Return New CProductInventoryEnquiryTbl(Me.App)
    End Function

    Public Overrides Function OnGetConnectSegment() As String
        Me.TableAlias = "a"
        ' The inner join drops inventory rows whose product is missing from the view for this
        ' owner.
        Return Me.TableName & " a inner join lbvProductWithCategory b" & _
               " on a.RegisterID=b.RegisterID and a.ProductID=b.ProductID and " & _
               "b.ShopOwnerUserID=" & Me.App.ShopOwnerUserID
    End Function

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim sWhere As String
        Dim sShopList As String
        Dim eTypeId As lbeCategoryType

        ' The shop list becomes an IN clause on ShopID, qualified with the alias when one is set.
        ' A key list of 1,2 gives a.ShopID in (1,2).
        sShopList = Me.Fields("ShopID").ComboBoxFillItems.GetWhereKeyList

        If Len(sShopList) > 0 Then
            If Len(Me.TableAlias) > 0 Then
                sShopList = Me.TableAlias & ".ShopID in (" & sShopList & ")"
            Else
                sShopList = "ShopID in (" & sShopList & ")"
            End If
        End If

        ' The enum value is concatenated as its number into the category test on b.
        eTypeId = lbeCategoryType.普通项目
        sWhere = Me.MainTable.MergeWhere_And("b.CategoryType=" & eTypeId & " and " & _
                                            "b.ShopOwnerUserID=" & Me.App.ShopOwnerUserID, _
                                            sShopList)
        ' The base select-all condition is combined with the category, owner and shop limits.
        Return MyBase.MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, sWhere)
    End Function


    Function GetProductFilterWhere(ByVal sSearchText As String) As String
        Dim sWhere As String = ""
        Dim sLikeString As String = ""

        ' Same search as in the adjustment enquiry, but on the view's columns under alias b. Empty
        ' text gives an empty condition, Chinese text searches name and specification, and other
        ' text searches code, upper-cased shortcut and specification.
        If Len(sSearchText) < 1 Then
            Return ""
        End If
        If IfExistChinaWord(sSearchText) Then
            sLikeString = MainTable.DB.AddNCLike(sSearchText)
            sWhere = "( b.ProductName like " & sLikeString & _
                     " or b.Specification like " & sLikeString & ")"
        Else
            sLikeString = MainTable.DB.AddCLike(sSearchText)
            sWhere = "(b.ProductCode like " & sLikeString & _
                     " or b.ShortCut like " & UCase(sLikeString) & _
                     " or b.Specification like " & sLikeString & ")"
        End If
        Return sWhere
    End Function

    ''' <summary>
    ''' Holds one inventory row in public members named after the table fields. ProductCode through
    ''' SalePriceAmount come from the joined view or the formulas rather than from the inventory
    ''' table itself.
    ''' </summary>
    Public Class CProductInventoryEnquiryRecord
        Inherits TVIPCardRecord
        Public ProductID As Integer = 0
        Public ShopID As Integer = 0
        Public TotalQty As Double = 0
        Public Quantity As Single = 0
        Public SalesQty As Single = 0
        Public Shelf As String = ""
        Public Bin As Integer = 0
        Public ProductCode As String = ""
        Public ProductName As String = ""
        Public Specification As String = ""
        Public UnitID As Integer = 0
        Public StdCostAmount As Single
        Public PurchasePrice As Single = 0
        Public SalePrice As Single = 0
        Public SalePriceAmount As Single = 0


        Public Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase)
            MyBase.New(oTable)
        End Sub

        Public Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase, ByVal nProductID As Integer, ByVal nShopID As Integer)
            MyBase.New(oTable)
            Me.ProductID = nProductID
            Me.ShopID = nShopID

            ' The keys are set before GetDetail and assigned again afterwards, so the record keeps
            ' the requested ProductID and ShopID whatever GetDetail leaves in them.
            Call Me.GetDetail()
            Me.ProductID = nProductID
            Me.ShopID = nShopID
        End Sub

        ''' <summary>
        ''' True writes each member into the field of the same name. False reads the fields back
        ''' with CInt, CDbl, CSng and CStr, so each field must hold a value those conversions
        ''' accept. Both branches cover the same fifteen fields, and a field added in pAddFields
        ''' needs a line in each branch.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            Dim oFields As TFieldList = Me.Table.Fields
            If bRecordToField Then
                oFields("ProductID").Value = Me.ProductID
                oFields("ShopID").Value = Me.ShopID
                oFields("TotalQty").Value = Me.TotalQty
                oFields("Quantity").Value = Me.Quantity
                oFields("SalesQty").Value = Me.SalesQty
                oFields("Shelf").Value = Me.Shelf
                oFields("Bin").Value = Me.Bin
                'ForeginKey fields to display but did'not save
                oFields("ProductCode").Value = Me.ProductCode
                oFields("ProductName").Value = Me.ProductName
                oFields("Specification").Value = Me.Specification
                oFields("UnitID").Value = Me.UnitID
                oFields("PurchasePrice").Value = Me.PurchasePrice
                oFields("SalePrice").Value = Me.SalePrice
                oFields("StdCostAmount").Value = Me.StdCostAmount
                oFields("SalePriceAmount").Value = Me.SalePriceAmount
            Else
                Me.ProductID = CInt(oFields("ProductID").Value)
                Me.ShopID = CInt(oFields("ShopID").Value)
                Me.TotalQty = CDbl(oFields("TotalQty").Value)
                Me.Quantity = CSng(oFields("Quantity").Value)
                Me.SalesQty = CSng(oFields("SalesQty").Value)
                Me.Shelf = CStr(oFields("Shelf").Value)
                Me.Bin = CInt(oFields("Bin").Value)

                Me.ProductCode = CStr(oFields("ProductCode").Value)
                Me.ProductName = CStr(oFields("ProductName").Value)
                Me.Specification = CStr(oFields("Specification").Value)
                Me.UnitID = CInt(oFields("UnitID").Value)
                Me.PurchasePrice = CSng(oFields("PurchasePrice").Value)
                Me.SalePrice = CSng(oFields("SalePrice").Value)
                Me.StdCostAmount = CSng(oFields("StdCostAmount").Value)
                Me.SalePriceAmount = CSng(oFields("SalePriceAmount").Value)
            End If
            oFields = Nothing
        End Sub


        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
        End Sub

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub
    End Class

End Class
End Namespace
