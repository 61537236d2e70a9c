' Defines two table and record pairs plus a small value structure for products: a per-shop
' inventory table whose records change stock with relative SQL updates, and a detail table of
' sub-product rows tied to a parent product record. Each record copies its public fields to and
' from the table's field collection in SyncWithFields. Each table declares its columns in its
' constructor and creates records through OnNewRecord. Stock changes go through UpdateCoreData,
' which loads the record into the fields, takes the table's WHERE segment and runs one UPDATE with
' increments rather than absolute values.
Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Sales

Namespace Products
''' <summary>
''' Stock table "Prod_SubProductInventory". SubProductID and ShopID are both primary keys, so each
''' sub-product has one stock row per shop.
''' </summary>
Public Class CSubProductInventoryTbl
    Inherits TVIPCardTable

    '库存记录（含该店铺之前的库存量）
    Public Class CSubProductInventoryRecord
        Inherits TVIPCardRecord

        Public SubProductID As Integer
        Public ShopID As Integer
        ''' <summary>
        ''' Only UpdateCoreData moves these three counters. Positive deltas add to TotalQty and
        ''' Quantity. Negative deltas lower Quantity and add their absolute value to SalesQty.
        ''' </summary>
        Public TotalQty As Double
        Public Quantity As Single
        Public SalesQty As Single '销量
        '库存位
        'fld=Shelf+str(Bin) 位置=filed1+filed2
        Public Shelf As String = ""
        Public Bin As Integer

        Private m_IncreaseData As CIncreaseData = Nothing
        ''' <summary>
        ''' Created on first access and kept for the record's lifetime. The parameterless
        ''' UpdateCoreData applies its StoredValueAmount as the stock delta.
        ''' </summary>
        Public ReadOnly Property IncreaseData() As CIncreaseData
            Get
                If m_IncreaseData Is Nothing Then m_IncreaseData = New CIncreaseData
                Return m_IncreaseData
            End Get
        End Property

        Public Sub UpdateCoreData()
            Call OnUpdateCoreData(IncreaseData)
        End Sub

        Public Sub OnUpdateCoreData(ByVal oIncreaseData As CIncreaseData)
            If Me.SubProductID > 0 Then
                ' The fields are filled from this record before GetWhereSegment runs, so the WHERE
                ' clause is built from this record's keys and not from whatever the fields held
                ' before.
                SetValuesToFields()
                Dim sWhere As String = Me.Table.GetWhereSegment()
                Dim sSet As String = ""
                ' Example: an amount of -3 gives "Quantity=Quantity + (-3),SalesQty=SalesQty +
                ' (3)", and 5 gives "Quantity=Quantity + (5),TotalQty=TotalQty + (5)". Zero takes
                ' the else branch and adds nothing. The in-memory TotalQty, Quantity and SalesQty
                ' fields are not changed here.
                If oIncreaseData.StoredValueAmount < 0 Then
                    sSet = " set Quantity=Quantity + (" & oIncreaseData.StoredValueAmount & "),SalesQty=SalesQty + (" & System.Math.Abs(oIncreaseData.StoredValueAmount) & ")"
                Else
                    sSet = " set Quantity=Quantity + (" & oIncreaseData.StoredValueAmount & "),TotalQty=TotalQty + (" & oIncreaseData.StoredValueAmount & ")"
                End If

                Dim sSQL As String = DB.UpdateHead() & Table.TableName & sSet & vbCrLf & " " & TTableBase.ValidatedWhere(sWhere)
                DB.ExecSql(sSQL)
            Else
                ' This branch runs only when SubProductID is below 1, so error 1 is always
                ' recorded here. The shop check that follows is independent, so both errors can be
                ' added together.
                If Me.SubProductID < 1 Then DB.Errors.Add(1, "OnUpdateCoreData", "产品编号为空")

                If Len(App.ShopOwnerUserID) < 1 Then DB.Errors.Add(2, "OnUpdateCoreData", "操作店铺为空.")
            End If
        End Sub
        ''' <summary>
        ''' Same update as OnUpdateCoreData, but the delta is passed in directly. Its errors are
        ''' logged under the name "OnUpdateCoreData" as well.
        ''' </summary>
        Public Sub UpdateCoreData(ByVal fQtyOrdered As Single)
            If Me.SubProductID > 0 Then
                SetValuesToFields()
                Dim sWhere As String = Me.Table.GetWhereSegment()
                Dim sSet As String = ""
                If fQtyOrdered < 0 Then
                    sSet = " set Quantity=Quantity + (" & fQtyOrdered & "),SalesQty=SalesQty + (" & System.Math.Abs(fQtyOrdered) & ")"
                Else
                    sSet = " set Quantity=Quantity + (" & fQtyOrdered & "),TotalQty=TotalQty + (" & fQtyOrdered & ")"
                End If

                Dim sSQL As String = DB.UpdateHead() & Table.TableName & sSet & vbCrLf & " " & TTableBase.ValidatedWhere(sWhere)
                DB.ExecSql(sSQL)
            Else
                If Me.SubProductID < 1 Then DB.Errors.Add(1, "OnUpdateCoreData", "产品编号为空")

                If Len(App.ShopOwnerUserID) < 1 Then DB.Errors.Add(2, "OnUpdateCoreData", "操作店铺为空.")
            End If
        End Sub

        Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' Loads the stored row for this sub-product and shop through GetDetail. The keys are then
        ''' set again, so the record keeps the requested keys even if loading changed them.
        ''' </summary>
        Sub New(ByVal oTable As TTableBase, ByVal nSubProductID As Integer, ByVal nShopID As Integer)
            MyBase.New(oTable)
            Me.SubProductID = nSubProductID
            Me.ShopID = nShopID
            Call Me.GetDetail()

            Me.SubProductID = nSubProductID
            Me.ShopID = nShopID
        End Sub

        ''' <summary>
        ''' True copies the record into the table fields; False reads the fields back into the
        ''' record. All seven columns are handled both ways.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)

            With Me.Table.Fields
                If bRecordToField Then
                    .Item("SubProductID").Value = Me.SubProductID
                    .Item("ShopID").Value = Me.ShopID
                    .Item("TotalQty").Value = Me.TotalQty
                    .Item("Quantity").Value = Me.Quantity
                    .Item("SalesQty").Value = Me.SalesQty
                    .Item("Shelf").Value = Me.Shelf
                    .Item("Bin").Value = Me.Bin
                Else
                    Me.SubProductID = .Item("SubProductID").Value
                    Me.ShopID = .Item("ShopID").Value
                    Me.TotalQty = .Item("TotalQty").Value
                    Me.Quantity = .Item("Quantity").Value
                    Me.SalesQty = .Item("SalesQty").Value
                    Me.Shelf = .Item("Shelf").Value
                    Me.Bin = .Item("Bin").Value
                End If
            End With
        End Sub
        Public Overloads Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
        End Sub
        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()

        End Sub

    End Class

    ''' <summary>
    ''' Column order here defines the table layout. The two primary-key fields form the composite
    ''' key used by GetWhereSegment.
    ''' </summary>
    Private Sub pAddFields()
        With Me.Fields
            Dim oField As TField
            oField = .AddNumericField("SubProductID", "SubProductID", MyNumericDataType.tpNumber_Integer)
            oField.IsPrimaryKey = True
            oField.ShowInGrid = False

            '按店铺设分库存
            oField = .AddNumericField("ShopID", "店铺", MyNumericDataType.tpNumber_Integer)
            oField.IsPrimaryKey = True

            oField = .AddNumericField("TotalQty", "总进货量", MyNumericDataType.tpNumber_Single)
            oField = .AddNumericField("Quantity", "库存量", MyNumericDataType.tpNumber_VariableSingle)
            oField = .AddNumericField("SalesQty", "总销售量", MyNumericDataType.tpNumber_VariableSingle)

            oField = .AddTextField("Shelf", "框", 10)
            oField = .AddNumericField("Bin", "格", MyNumericDataType.tpNumber_Integer)
        End With
    End Sub

    Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Prod_SubProductInventory")

        Call Me.pAddFields()
    End Sub

    ''' <summary>
    ''' Has no body, so it always returns False, the Boolean default.
    ''' </summary>
    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean
    End Function

    Protected Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase
        Return New CSubProductInventoryRecord(Me)
    End Function

    Public Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
        Return New CSubProductInventoryTbl(Me.App)
    End Function

End Class

''' <summary>
''' Detail table "Prod_SubProduct": each row is one sub-product of the parent product record passed
''' to the constructor.
''' </summary>
Public Class CSubProductTbl
    Inherits TDetailTable

    Public Class CSubProductRecord
        Inherits TVIPCardRecord

        'Detail table should have two unique key fields! 
        Public SubProductID As Integer
        ''' <summary>
        ''' Not stored on the record. It always comes from the owning table's parent product, so the
        ''' read branch of SyncWithFields never loads it from the fields.
        ''' </summary>
        Public ReadOnly Property ProductID() As Integer
            Get
                Return CType(Me.Table, CSubProductTbl).ProductRecord.ProductID
            End Get
        End Property
        '下面两个字段为适应二维系统的第二产品属性。
        'Second Level Property ,Such As Sweet, Sour, Hot，等，产品口味等属性，
        'Relationship should check before this field is assigned.
        Public RowKeyID As Integer
        ''' <summary>
        ''' Second-level attribute key, stored with RowKeyID as plain integers. Nothing here checks
        ''' the relationship before assignment.
        ''' </summary>
        Public ColumnKeyID As Integer
        Public Note As String = ""

        Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)

            With Me.Table.Fields
                If bRecordToField Then
                    .Item("SubProductID").Value = Me.SubProductID
                    .Item("ProductID").Value = Me.ProductID
                    .Item("RowKeyID").Value = Me.RowKeyID
                    .Item("ColumnKeyID").Value = Me.ColumnKeyID
                    .Item("Note").Value = Me.Note
                Else
                    Me.SubProductID = .Item("SubProductID").Value
                    Me.RowKeyID = .Item("RowKeyID").Value
                    Me.ColumnKeyID = .Item("ColumnKeyID").Value
                    Me.Note = .Item("Note").Value
                End If
            End With
        End Sub
        Public Overloads Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()

            'SubProductID为主键自增
            If Me.SubProductID < 1 Then Me.SubProductID = Me.Table.GetMaxIDExtend("SubProductID")
        End Sub
        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()

        End Sub

    End Class

    ''' <summary>
    ''' Returns the parent record given to the constructor. ProductID, the delete SQL and the select
    ''' filter all read it, so it must not be Nothing.
    ''' </summary>
    ReadOnly Property ProductRecord() As CProductTbl.CProductRecord
        Get
            Return m_ParentRecord
        End Get
    End Property

    '上层为ProductTbl中的ProductID
    Sub New(ByVal oApp As TCommonApplicationLib, ByVal oProductRecord As CProductTbl.CProductRecord)
        MyBase.New(oApp, "Prod_SubProduct", oProductRecord)

        With Me.Fields
            Dim oField As TField
            oField = .AddNumericField("SubProductID", "SubProductID", MyNumericDataType.tpNumber_Integer)
            oField.IsPrimaryKey = True
            ' Declared not-null, and filled on write from the parent product rather than from
            ' record data.
            oField = .AddNumericField("ProductID", "ProductID", MyNumericDataType.tpNumber_Integer)
            oField.IsAllowNull = False

            oField = .AddNumericField("RowKeyID", "RowKeyID", MyNumericDataType.tpNumber_Integer)
            oField = .AddNumericField("ColumnKeyID", "ColumnKeyID", MyNumericDataType.tpNumber_Integer)
            oField = .AddTextField("Note", "备注", 25)
        End With
    End Sub

    Public Overrides Sub SetLineNumbers()
        '因为没有LineNumber字段，所以这个方法可以为空。
    End Sub

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean
    End Function

    Protected Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase
        Return New CSubProductRecord(Me)
    End Function

    Public Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
        ' The copy is built with the same parent record, so it stays scoped to the same product.
        Return New CSubProductTbl(Me.App, Me.ParentRecord)
    End Function

    Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
        ' For example, RegisterID 7 and ProductID 12 give DeleteHead & "Prod_SubProduct where
        ' RegisterID=7 and ProductID=12", which empties only this product's sub-products for the
        ' owner.
        Return oApp.DB.DeleteHead() & Me.TableName & " where RegisterID=" _
            & Me.RegisterID & " and ProductID=" & Me.ProductRecord.ProductID
    End Function

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim sWhere As String
        ' Restricts select-all to the parent product. The result is ANDed with the base class's
        ' own WHERE segment.
        sWhere = "ProductID=" & Me.ProductRecord.ProductID

        Return Me.MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, sWhere)
    End Function

End Class

''' <summary>
''' One sale line: product, quantity, unit price and the staff member credited with it.
''' </summary>
Public Structure TProductQtyOnly
    Public ProductID As Integer
    Public Qty As Single
    Public UnitPrice As Single
    Public SalesWorkerID As Integer
    '分销点击的职员编号
    '强行指定
    Public SalesWorkerPointed As Boolean

    Public Tag As Object
    ''' <summary>
    ''' Note the argument order: price comes before quantity. The worker ID is reset to 0,
    ''' SalesWorkerPointed to False and Tag to Nothing.
    ''' </summary>
    Sub New(ByVal nProductID As Integer, ByVal fUnitPrice As Single, ByVal fQty As Single)
        Me.ProductID = nProductID
        Me.UnitPrice = fUnitPrice
        Me.Qty = fQty
        SalesWorkerID = 0
        SalesWorkerPointed = False

        Tag = Nothing
    End Sub
End Structure

End Namespace
