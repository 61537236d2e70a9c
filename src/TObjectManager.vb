Imports System.Reflection
Imports lbDataAccessHelper.lbnDataAccess

''' <summary>
''' Objects the tables share through App.ObjectManager, each built on first use.
''' </summary>
Public Class TObjectManager
    Inherits TObjectContainer
    Private m_EnumComboItems As TEnumComboItems = Nothing
    Private m_BackupSetupRecord As Sys.CBackupSetupTbl.CBackupSetupRecord = Nothing
    Private m_IntroducerRuleTbl As Sales.CIntroducerRuleTbl = Nothing

    Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp)
    End Sub

    Public ReadOnly Property EnumComboItems() As TEnumComboItems
        Get
            If m_EnumComboItems Is Nothing Then m_EnumComboItems = New TEnumComboItems(App)
            Return m_EnumComboItems
        End Get
    End Property
    ''' <summary>
    ''' The register's backup setup; without a stored row it is a new record marked added, so a
    ''' save inserts it.
    ''' </summary>
    Public ReadOnly Property BackupSetupRecord() As Sys.CBackupSetupTbl.CBackupSetupRecord
        Get
            If m_BackupSetupRecord Is Nothing Then
                m_BackupSetupRecord = New Sys.CBackupSetupTbl(App).NewRecord(lbeRecordState.Readonly)
                If m_BackupSetupRecord.GetDetail() Then m_BackupSetupRecord.SetModified() Else m_BackupSetupRecord.SetAdded()
            End If
            Return m_BackupSetupRecord
        End Get
    End Property
    ''' <summary>The introducer (referral) rules, shared by the order formulas.</summary>
    Public ReadOnly Property IntroducerRuleTbl() As Sales.CIntroducerRuleTbl
        Get
            If m_IntroducerRuleTbl Is Nothing Then m_IntroducerRuleTbl = New Sales.CIntroducerRuleTbl(App, True)
            Return m_IntroducerRuleTbl
        End Get
    End Property
End Class

''' <summary>
''' The key/text lists that fields offer (ComboBoxFillItems), read afresh from the tables or enums on
''' every call so they always show the current rows.
''' </summary>
Public Class TEnumComboItems
    Inherits TObjectContainer

    Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp)
    End Sub

    Public Function AllUnitItems() As TIntKeyValueList
        Return New Products.CUnitTbl(App, False).UnitIDComboBoxFillItems()
    End Function
    ''' <summary>Grid layouts' access rules: registrant, shop owner, then 100 + each user group.</summary>
    Public Function GridAccessRuleFillItems() As TIntKeyValueList
        Return New HumanResources.CUserTbl(App, False).GridAccessRuleFillItems()
    End Function
    Public Function OrderTypeItems() As TIntKeyValueList
        Return pEnumItems(GetType(Enums.lbeSalesOrderType))
    End Function
    Public Function StoredValReasonIDItems() As TIntKeyValueList
        Return pEnumItems(GetType(Enums.lbeStoredValReasonID))
    End Function

    ''' <summary>All product categories as CategoryID/CategoryName items.</summary>
    Public Function ProductCategItems() As TIntKeyValueList
        Return pCategItems("")
    End Function
    ''' <summary>
    ''' The categories the operating shop sells (its Prod_ProductCategoryShop rows); a shop without
    ''' such rows sells them all.
    ''' </summary>
    Public Function ShopProductCategoryItems() As TIntKeyValueList
        If Not pShopHasCategories() Then Return pCategItems("")
        Return pCategItems("CategoryID in (" & pShopCategorySql() & ")")
    End Function
    ''' <summary>
    ''' The categories hidden from the current user: for anyone but the registrant, those the operating
    ''' shop does not sell (none when the shop has no category rows).
    ''' </summary>
    Public Function LimitedCategoryItems() As TIntKeyValueList
        If App.CurrentUser Is Nothing OrElse App.CurrentUser.IsRegistryUser() OrElse Not pShopHasCategories() Then
            Return New TIntKeyValueList(TIntKeyValueList.SortByMode.ByKey, False)
        End If
        Return pCategItems("CategoryID not in (" & pShopCategorySql() & ")")
    End Function

    Private Function pShopCategorySql() As String
        Return "select CategoryID from Prod_ProductCategoryShop where RegisterID=" & App.RegisterID & _
               " and DeleteFlag=0 and ShopID=" & App.OpShopID
    End Function
    Private Function pShopHasCategories() As Boolean
        Return App.DB.CheckExist(pShopCategorySql())
    End Function
    Private Function pCategItems(ByVal sWhere As String) As TIntKeyValueList
        Dim oTbl As New Products.CProductCategoryTbl(App, True)
        If Len(sWhere) > 0 Then oTbl.UserFilterWhere = oTbl.FdPrefix & sWhere
        Dim oDataTbl As DataTable = App.DB.GetDataTable(oTbl.GetSelectAllSql("CategoryID,CategoryName"))
        Dim oList As New TIntKeyValueList(TIntKeyValueList.SortByMode.ByKey, False)
        For i As Integer = 0 To oDataTbl.Rows.Count - 1
            oList.Add(oDataTbl.Rows(i).Item("CategoryID"), NZZ(oDataTbl.Rows(i).Item("CategoryName")), "")
        Next
        Return oList
    End Function
    ''' <summary>
    ''' The members of an enum as value/name items in declaration order, the first name of a value
    ''' winning (later names are other spellings of it); Unknown and UBound are left out.
    ''' </summary>
    Private Function pEnumItems(ByVal oEnumType As Type) As TIntKeyValueList
        Dim oList As New TIntKeyValueList(TIntKeyValueList.SortByMode.ByKey, False)
        Dim oSeen As New HashSet(Of Integer)
        For Each oField As FieldInfo In oEnumType.GetFields(BindingFlags.Public Or BindingFlags.Static)
            Dim nValue As Integer = Convert.ToInt32(oField.GetValue(Nothing))
            If oField.Name <> "Unknown" AndAlso oField.Name <> "UBound" AndAlso oSeen.Add(nValue) Then oList.Add(nValue, oField.Name, "")
        Next
        Return oList
    End Function
End Class

''' <summary>
''' The register's shops (parent shop and owner of each), read once from Sales_Shop; a ShopID not
''' yet known reads them again, so shops added since are found.
''' </summary>
Public Class TCacheContainer
    Inherits TObjectContainer
    Private m_Shops As Dictionary(Of Integer, Sales.CShopDataView.CShopDataViewRecord) = Nothing

    Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp)
    End Sub

    ''' <summary>The parent shop of a shop; 0 for a top shop or an unknown one.</summary>
    Public Function GetShopParentID(ByVal nShopID As Integer) As Integer
        Dim oShop As Sales.CShopDataView.CShopDataViewRecord = pGetShop(nShopID)
        If oShop Is Nothing Then Return 0
        Return oShop.ParentShopID
    End Function
    ''' <summary>The owner (UserID) of a shop; 0 for an unknown one.</summary>
    Public Function GetShopOwnerUserID(ByVal nShopID As Integer) As Integer
        Dim oShop As Sales.CShopDataView.CShopDataViewRecord = pGetShop(nShopID)
        If oShop Is Nothing Then Return 0
        Return oShop.ShopOwnerUserID
    End Function

    Private Function pGetShop(ByVal nShopID As Integer) As Sales.CShopDataView.CShopDataViewRecord
        If m_Shops Is Nothing OrElse Not m_Shops.ContainsKey(nShopID) Then
            Dim oTbl As New Sales.CShopDataView(App)
            oTbl.LoadFromTable()
            m_Shops = New Dictionary(Of Integer, Sales.CShopDataView.CShopDataViewRecord)
            For i As Integer = 0 To oTbl.Rows.UBound
                Dim oShop As Sales.CShopDataView.CShopDataViewRecord = oTbl.Rows(i)
                m_Shops(oShop.ShopID) = oShop
            Next
        End If
        If m_Shops.ContainsKey(nShopID) Then Return m_Shops(nShopID)
        Return Nothing
    End Function
End Class
