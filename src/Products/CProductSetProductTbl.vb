' Stores the component products of a product set as detail rows under a parent set record, each
' row holding a product, a quantity and a sales amount. The table is built around that parent
' record, and every record reads its SetProductID through the table from the parent's ProductID,
' so the set key is never kept on the record itself. Reads join Prod_Product to fill code, name
' and price, filtered to the current set. Emptying by owner deletes every row of the same register
' and set.
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess

Namespace Products
Public Class CProductSetProductTbl
    Inherits TDetailTable

#Region " CProductSetProductRecord Class"
    Public Class CProductSetProductRecord
        Inherits TVIPCardRecord

#Region " Methods "
        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub
        ''' <summary>
        ''' Public fields mirror the editable columns; SyncWithFields moves them to and from the
        ''' table's Fields.
        ''' </summary>
        Public ProductID As Integer = 0
        Public Qty As Single = 0
        Public SalesAmount As Single = 0
        Public ShopID As Integer = 0
        ''' <summary>
        ''' True pushes record values into Fields, False pulls them back; SetProductID is only
        ''' written, since it is derived from the parent, and the lookup columns are not synced
        ''' because they come from the join in GetSelectAllSql.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField = True Then
                    .Item("SetProductID").Value = Me.SetProductID
                    .Item("ProductID").Value = Me.ProductID
                    .Item("Qty").Value = Me.Qty
                    .Item("SalesAmount").Value = Me.SalesAmount

                Else

                    Me.ProductID = .Item("ProductID").Value
                    Me.Qty = .Item("Qty").Value
                    Me.SalesAmount = .Item("SalesAmount").Value

                End If
            End With
        End Sub
        ''' <summary>
        ''' Evaluated on every call, so the record follows whatever parent the table holds; the cast
        ''' fails if the record's table is not a CProductSetProductTbl.
        ''' </summary>
        Public ReadOnly Property SetProductID() As Integer
            Get

                Return DirectCast(Me.Table, CProductSetProductTbl).ProductSetRecord.ProductID
            End Get
        End Property
        ''' <summary>
        ''' These overrides only delegate to the base class.
        ''' </summary>
        Protected Overrides Function OnBeforeDelete() As Boolean
            Return MyBase.OnBeforeDelete()
        End Function
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
        End Sub

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub

#End Region

    End Class
#End Region


#Region " CProductSetProductTbl Class"
    ''' <summary>
    ''' SetProductID and ProductID are both flagged as primary key, making the pair the row's key.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oProductSetRecord As CProductTbl.CProductSetRecord)
        MyBase.New(oApp, "Prod_ProductSetProduct", oProductSetRecord)
        Dim fld As lbnDataAccess.TField
        With Me.Fields
            fld = .AddNumericField("SetProductID", "SetProductID", MyNumericDataType.Normal)
            fld.IsPrimaryKey = True
            fld.ShowInGrid = False
            fld = .AddNumericField("ProductID", "ProductID", MyNumericDataType.Normal)
            fld.IsPrimaryKey = True
            fld.ShowInGrid = False
            ' Lookups fields are not columns of this table; their values come from the joined
            ' Prod_Product row.
            fld = .AddTextField("ProductCode", "产品代码", 25)
            fld.FieldCategory = lbeFieldCategory.Lookups
            fld = .AddTextField("ProductName", "产品名称", 50)
            fld.FieldCategory = lbeFieldCategory.Lookups
            fld = .AddNumericField("SalePrice", "单价", MyNumericDataType.SinglePrecision)
            fld.FieldCategory = lbeFieldCategory.Lookups
            fld.TextFormat = "0.00"
            fld = .AddNumericField("Qty", "产品数量", MyNumericDataType.SinglePrecision)
            fld = .AddNumericField("SalesAmount", "销售金额", MyNumericDataType.SinglePrecision)

        End With

    End Sub
    ''' <summary>
    ''' Left empty, so no line numbering is applied to these rows.
    ''' </summary>
    Public Overrides Sub SetLineNumbers()

    End Sub

    Public ReadOnly Property ProductSetRecord() As CProductTbl.CProductSetRecord
        Get
            Return DirectCast(Me.m_ParentRecord, CProductTbl.CProductSetRecord)
        End Get

    End Property

    Protected Overrides Function OnNewRecord() As lbnDataAccess.TRecordBase
        Dim oRecord As New CProductSetProductRecord(Me)
        Return oRecord
    End Function
    ''' <summary>
    ''' The copy is bound to the same parent set record as this table.
    ''' </summary>
    Public Overrides Function NewTable() As lbnDataAccess.TTableBase
        Dim newTbl As New CProductSetProductTbl(Me.App, ProductSetRecord)
        Return newTbl
    End Function
    ''' <summary>
    ''' With RegisterID 3 and a parent ProductID of 12 this gives DeleteHead followed by
    ''' "Prod_ProductSetProduct where RegisterID=3 and SetProductID=12".
    ''' </summary>
    Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
        Dim str As String = oApp.DB.DeleteHead & Me.TableName & " where RegisterID=" & Me.RegisterID & " and SetProductID=" & ProductSetRecord.ProductID
        Return str
    End Function
    ''' <summary>
    ''' The alias is set first so the "a." prefix used here and in GetSelectAllSql refers to this
    ''' table.
    ''' </summary>
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Me.TableAlias = "a"

        Dim firstWhere As String
        firstWhere = "a.SetProductID=" & ProductSetRecord.ProductID
        Dim WhereSegment As String = MyBase.OnGetWhereSegment_SelectAll
        WhereSegment = Me.MergeWhere_And(WhereSegment, firstWhere)
        Return WhereSegment
    End Function
    Public Overrides Function GetSelectAllSql(ByVal oFields As TFieldList) As String
        Dim whereClause As String
        whereClause = lbnDataAccess.TTableBase.ValidatedWhere(Me.GetWhereSegment_SelectAll)
        ' The inner join drops any row whose product has no matching Prod_Product row in the same
        ' register.
        Dim sSQL As String = "select a.RegisterID,a.SetProductID,a.ProductID,b.ProductCode,b.ProductName,b.SalePrice,a.Qty,a.SalesAmount " & _
        "from " & Me.TableName & " a inner join Prod_Product b on a.RegisterID=b.RegisterID And a.ProductID = b.ProductID " & whereClause & " order by a.SetProductID"


        Return sSQL
    End Function
#End Region
End Class
End Namespace
