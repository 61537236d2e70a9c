' Defines two table classes over the data-access framework: one for gifts exchanged against a
' required score, and one for a history of inventory adjustments. Each table class declares its
' columns in its constructor and supplies a nested record class through OnNewRecord. That record
' copies its public fields to and from the table's field list in SyncWithFields. Gift records also
' serve as tree nodes under their category nodes, using offset keys so gift and category keys do
' not collide, and UpdateCoreData moves stock from Quantity to SalesQty directly in the database.
' The adjustment history joins each row to its product row to show product details.
Imports lbDataAccessHelper.lbnDataAccess
Imports System.ComponentModel
Imports lbDataAccessHelper
Imports System.Data


Namespace Products
''' <summary>
''' Gift table bound to Prod_Gift; its nested CGiftRecord holds one row, and a shared default
''' instance is available through DefaultTbl.
''' </summary>
Public Class CGiftTbl
    Inherits TMainTable

    ''' <summary>
    ''' bFillComboBoxItems controls only the shop lookup list. The category list is always loaded,
    ''' so a CGiftCategoryTbl is built each time a gift table is constructed, including from
    ''' NewTable and DefaultTbl.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal bFillComboBoxItems As Boolean)
        MyBase.New(oApp, "Prod_Gift")

        Me.TableText = "礼品"
        With Me.Fields
            With .AddNumericField("GiftID", "GiftID", MyNumericDataType.lbnInt, 0, 0)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With

            With .AddNumericField("ShopID", "店铺名称", MyNumericDataType.lbnInt, 0, 0)
                .IsPrimaryKey = False
                .IsAllowNull = False
                If bFillComboBoxItems Then
                    .ComboBoxFillItems.AddFrom(oApp.UserShopComboBoxFillItems(False), True)
                End If
            End With
            With .AddNumericField("GiftCategoryID", "礼品类型", MyNumericDataType.lbnSmallInt, 0, 0)
                .IsAllowNull = False
                Dim oTbl As New CGiftCategoryTbl(oApp)
                .ComboBoxFillItems.AddFrom(oTbl.CategIDComboBoxFillItems(), True)
            End With
            With .AddTextField("GiftName", "礼品名称", 50)
                .IsAllowNull = False
            End With
            With .AddNumericField("NeedScoreQty", "所需积分", MyNumericDataType.lbnSmallInt, 0, 0)
            End With
            With .AddDateTimeField("CutOffDate", "最后日期", False)
            End With
            With .AddNumericField("TotalQty", "总数量", MyNumericDataType.lbnSmallInt, 0, 0)
                .ShowInGrid = False
            End With
            With .AddNumericField("Quantity", "存库数量", MyNumericDataType.lbnSingle, 0, 0)
            End With
            With .AddNumericField("SalesQty", "兑换数量", MyNumericDataType.lbnSingle, 0, 0)
            End With
            With .AddTextField("Shelf", "Shelf", 10)
                .ShowInGrid = False
            End With
            With .AddNumericField("Bin", "Bin", MyNumericDataType.lbnInt, 0, 0)
                .ShowInGrid = False
            End With
            With .AddFileIDField("PhotoFileID", "PhotoFileID", MyFileType.lbnImage)
            End With
            ' The MinLtd of 1 keeps the per-person exchange limit at least one, and CGiftRecord
            ' starts this field at 1 so a new record meets it.
            With .AddNumericField("MaxExchangeQty", "每人允许兑换量", MyNumericDataType.lbnInt, 0, 0)
                With .MinLtd
                    .Value = 1
                End With
            End With
        End With

        ' The current record is created in adding state only after the fields exist, because the
        ' record's SyncWithFields addresses them by name. CGiftRecord inherits TVIPCardRecord, so
        ' the cast holds.
        Me.m_CurRecord = CType(Me.NewRecord(lbeRecordState.lbnAdding), TVIPCardRecord)
    End Sub
    ''' <summary>
    ''' Ordering is fixed to GiftID, ignoring the passed fields and alias.
    ''' </summary>
    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        Return "GiftID"
    End Function

    ''' <summary>
    ''' Appends the gift's key, shop, name and stock columns, comma-joined, to whatever the base
    ''' recycle field list returns.
    ''' </summary>
    Public Overrides Function GetRecycleFieldList() As String
        Return MyBase.GetRecycleFieldList() + ",GiftID,ShopID,GiftName,Quantity"
    End Function
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CGiftRecord(Me)
    End Function
    ''' <summary>
    ''' Copies made through NewTable skip the shop combo lookup by passing False.
    ''' </summary>
    Public Overrides Function NewTable() As TTableBase
        Return New CGiftTbl(Me.App, False)
    End Function
    ''' <summary>
    ''' Extra condition merged into the select-all WHERE; empty means no category filter. It
    ''' persists across calls until SearchByCategID changes it.
    ''' </summary>
    Private m_GetSelectAll_WhereSql As String = ""
    ''' <summary>
    ''' A category ID of zero or less clears the filter so every category is shown; otherwise the
    ''' filter becomes GiftCategoryID=n, e.g. 3 gives "GiftCategoryID=3". The grid is refilled at
    ''' once.
    ''' </summary>
    Public Sub SearchByCategID(ByVal nCategID As Integer, ByVal oGrid As Object)
        If nCategID <= 0 Then
            m_GetSelectAll_WhereSql = ""
        Else
            Me.m_GetSelectAll_WhereSql = "GiftCategoryID=" & nCategID
        End If
        Me.FillGrid(oGrid, True)
    End Sub
    ''' <summary>
    ''' Combines the base select-all condition with the category filter using AND; the filter part
    ''' is an empty string when no category is chosen.
    ''' </summary>
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), m_GetSelectAll_WhereSql)
    End Function
    ''' <summary>
    ''' Builds a GiftID-to-GiftName list for combo boxes from the select-all query. Database errors
    ''' are displayed after the query rather than thrown, and rows whose name is null or empty are
    ''' left out.
    ''' </summary>
    Public Function GiftIDComboBoxFillItems() As lbDataAccessHelper.lbnDataAccess.TIntKeyValueList
        Dim sSql As String = Me.GetSelectAllSql("GiftID,GiftName")
        Dim dt As System.Data.DataTable = Me.SelectDB.GetDataTable(sSql)
        Me.SelectDB.DisplayErrorMsgIfExist()

        Dim oItems As New lbDataAccessHelper.lbnDataAccess.TIntKeyValueList(lbDataAccessHelper.lbnDataAccess.TIntKeyValueList.SortByMode.lbnKeyValue, False)
        Dim sTemp As String = ""

        With oItems
            Dim i As Integer
            For i = 0 To dt.Rows.Count - 1
                Dim dr As DataRow = dt.Rows(i)
                ' NZZ turns a null name into text so Len can test it.
                sTemp = NZZ(dr("GiftName"))
                If Len(sTemp) > 0 Then
                    .Add(CInt(dr("GiftID")), sTemp, "")
                End If
            Next
        End With
        Return oItems
    End Function
    ''' <summary>
    ''' Category IDs and gift node keys share one key space in the tree; this bound separates them.
    ''' </summary>
    Public Function GiftCategoryMaxID() As Integer
        Return CGiftCategoryTbl.C_GiftCategoryMaxID
    End Function
    ''' <summary>
    ''' Reverses the NodeKey offset: with a bound of 100, key 107 gives gift 7, while 42 is at or
    ''' below the bound and comes back unchanged.
    ''' </summary>
    Public Function GetGiftID(ByVal nGiftID As Integer) As Integer
        If nGiftID > Me.GiftCategoryMaxID Then
            Return nGiftID - Me.GiftCategoryMaxID
        Else
            Return nGiftID
        End If
    End Function
    ''' <summary>
    ''' One gift row, also usable as a tree node whose parent is its category node.
    ''' </summary>
    Public Class CGiftRecord
        Inherits TVIPCardRecord
        Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode
        Public GiftID As Integer = 0
        Public ShopID As Integer = 0
        Public GiftCategoryID As Double = 0
        Public GiftName As String = ""
        Public NeedScoreQty As Double = 0
        ''' <summary>
        ''' The cutoff defaults to the current date, so a new gift stays valid through today unless
        ''' changed.
        ''' </summary>
        Public CutOffDate As DateTime = CFormat.CurrentDate()
        Public TotalQty As Double = 0
        Public Quantity As Single = 0
        Public SalesQty As Single = 0
        Public Shelf As String = ""
        Public Bin As Integer = 0
        Public PhotoFileID As Long = 0
        Public MaxExchangeQty As Integer = 1

        ''' <summary>
        ''' New gifts default to the application's current operating shop.
        ''' </summary>
        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
            Me.ShopID = Me.App.OpShopID
        End Sub
        ''' <summary>
        ''' bRecordToField True pushes these public fields into the table's field list, and False
        ''' reads them back. The names must match those added in the CGiftTbl constructor.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)

            With Me.Table.Fields
                If bRecordToField Then
                    .Item("GiftID").Value = Me.GiftID
                    .Item("ShopID").Value = Me.ShopID
                    .Item("GiftCategoryID").Value = Me.GiftCategoryID
                    .Item("GiftName").Value = Me.GiftName
                    .Item("NeedScoreQty").Value = Me.NeedScoreQty
                    .Item("CutOffDate").Value = Me.CutOffDate
                    .Item("TotalQty").Value = Me.TotalQty
                    .Item("Quantity").Value = Me.Quantity
                    .Item("SalesQty").Value = Me.SalesQty
                    .Item("Shelf").Value = Me.Shelf
                    .Item("Bin").Value = Me.Bin
                    .Item("PhotoFileID").Value = Me.PhotoFileID
                    .Item("MaxExchangeQty").Value = Me.MaxExchangeQty
                Else
                    Me.GiftID = .Item("GiftID").Value
                    Me.ShopID = .Item("ShopID").Value
                    Me.GiftCategoryID = .Item("GiftCategoryID").Value
                    Me.GiftName = .Item("GiftName").Value
                    Me.NeedScoreQty = .Item("NeedScoreQty").Value
                    Me.CutOffDate = .Item("CutOffDate").Value
                    Me.TotalQty = .Item("TotalQty").Value
                    Me.Quantity = .Item("Quantity").Value
                    Me.SalesQty = .Item("SalesQty").Value
                    Me.Shelf = .Item("Shelf").Value
                    Me.Bin = .Item("Bin").Value
                    Me.PhotoFileID = .Item("PhotoFileID").Value
                    Me.MaxExchangeQty = .Item("MaxExchangeQty").Value
                End If
            End With
        End Sub
        ''' <summary>
        ''' A cutoff at or before the zero date means no expiry. Otherwise only calendar dates are
        ''' compared, so a gift whose cutoff falls on the 10th stays valid until the 10th ends.
        ''' </summary>
        Public Function TodayIsValid() As Boolean
            If Me.CutOffDate <= CFormat.ZeroDate() Then Return True
            Return CFormat.CurrentDate().Date <= Me.CutOffDate.Date
        End Function
        Protected Overrides Function OnBeforeDelete() As Boolean
            Return MyBase.OnBeforeDelete()
        End Function
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' Only IDs below 1 are replaced; the new ID is the table's current maximum GiftID plus
            ' one, e.g. a maximum of 41 gives 42.
            If Me.GiftID < 1 Then
                Me.GiftID = CInt(Me.Table.GetMaxID("GiftID") + 1)
            End If
        End Sub
        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub
        ''' <summary>
        ''' Moves nExchangedQty units from stock to the exchanged count in one UPDATE against this
        ''' gift's row. The sign is dropped, so -3 and 3 both subtract 3 from Quantity and add 3 to
        ''' SalesQty. The arithmetic runs on the database values, with nulls read as 0, not on this
        ''' object's Quantity and SalesQty, which keep their old values.
        ''' </summary>
        Public Sub UpdateCoreData(ByVal nExchangedQty As Integer)
            ' A record without a saved ID has no row to update.
            If Me.GiftID <= 0 Then Return
            nExchangedQty = Math.Abs(nExchangedQty)

            ' Pushing the values into the fields first lets GetWhereSegment build the WHERE from
            ' this record's key.
            Me.SetValuesToFields()
            Dim sWhere As String = Me.Table.GetWhereSegment("")
            Dim sSqlAdded As String = ""
            sSqlAdded = " set Quantity=" & DB.AddIsNull("Quantity", 0) & " - " & nExchangedQty & ",SalesQty=" & DB.AddIsNull("SalesQty", 0) & " + " & nExchangedQty
            Dim sUpdate As String = DB.UpdateHead() & Table.TableName & sSqlAdded & vbCrLf & " " & TTableBase.ValidatedWhere(sWhere)
            DB.ExecSql(sUpdate)
        End Sub

        Public Function GiftCategoryMaxID() As Integer
            Return CGiftCategoryTbl.C_GiftCategoryMaxID
        End Function
        Public Function GetGiftID(ByVal nGiftID As Integer) As Integer
            If nGiftID > Me.GiftCategoryMaxID Then
                Return nGiftID - Me.GiftCategoryMaxID
            Else
                Return nGiftID
            End If
        End Function
        ''' <summary>
        ''' Expired gifts are drawn in red and valid ones in black.
        ''' </summary>
        Public ReadOnly Property NodeForeColor() As System.Drawing.Color Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeForeColor
            Get
                If Me.TodayIsValid() Then
                    Return System.Drawing.Color.Black
                End If
                Return System.Drawing.Color.Red
            End Get
        End Property
        Public ReadOnly Property NodeHidden() As Boolean Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeHidden
            Get
                Return False
            End Get
        End Property
        Public ReadOnly Property NodeImgIndex() As Integer Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeImgIndex
            Get
                Return 2
            End Get
        End Property
        Public ReadOnly Property NodeSelectedImgIndex() As Integer Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeSelectedImgIndex
            Get
                Return 2
            End Get
        End Property
        ''' <summary>
        ''' Gift keys are offset by the category bound so they do not equal a category key: with a
        ''' bound of 100, gift 7 gets key "107".
        ''' </summary>
        Public ReadOnly Property NodeKey() As String Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeKey
            Get
                Return CStr(Me.GiftCategoryMaxID + Me.GiftID)
            End Get
        End Property
        ''' <summary>
        ''' The parent is the category ID as text, which places each gift under its category node.
        ''' </summary>
        Public ReadOnly Property NodeParentKey() As String Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeParentKey
            Get
                Return CStr(Me.GiftCategoryID)
            End Get
        End Property
        ''' <summary>
        ''' Valid gifts show the name with the required score and stock quantity; expired ones show
        ''' the name with an expiry marker instead.
        ''' </summary>
        Public ReadOnly Property NodeText() As String Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeText
            Get
                If Me.TodayIsValid() Then
                    Return Me.GiftName & "(" & Me.NeedScoreQty & " 量:" & Me.Quantity & ")"
                End If
                Return Me.GiftName & "(已过期)"
            End Get
        End Property
        Public ReadOnly Property AutoExpanded() As Boolean Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.AutoExpanded
            Get
                Return True
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Lazily created shared table, built without shop combo items.
    ''' </summary>
    Private Shared gDefaultGiftTbl As CGiftTbl = Nothing
    ''' <summary>
    ''' The oApp argument matters only on the first call; later calls return the same instance
    ''' whatever application is passed.
    ''' </summary>
    Public Shared ReadOnly Property DefaultTbl(ByVal oApp As TCommonApplicationLib) As CGiftTbl
        Get
            If gDefaultGiftTbl Is Nothing Then
                gDefaultGiftTbl = New CGiftTbl(oApp, False)
            End If
            Return gDefaultGiftTbl
        End Get
    End Property


End Class
''' <summary>
''' Inventory adjustment history table; the base TWithShopTbl supplies the ShopID and Insert_Date
''' fields used below.
''' </summary>
Public Class CInventoryAdjustHistoryTbl
    Inherits TWithShopTbl

    ''' <summary>
    ''' Fields are added after the base constructor so the base fields exist for Item("Insert_Date")
    ''' and MoveFieldTo.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, Optional ByVal bFillComboBoxItems As Boolean = False)
        MyBase.New(oApp, "Prod_InventoryAdjustHistory", bFillComboBoxItems)
        pAddFields(bFillComboBoxItems)
    End Sub
    Private Sub pAddFields(ByVal bFillComboBoxItems As Boolean)
        With Me.Fields
            With .AddNumericField("AdjustID", "AdjustID", MyNumericDataType.lbnBigInt, 0, 0)
                .ShowInGrid = False
                .IsPrimaryKey = True
            End With
            With .AddNumericField("ProductID", "产品名称", MyNumericDataType.lbnInt, 0, 0)
            End With
            ' Join fields come from Prod_Product through OnGetConnectSegment and are not written
            ' back by the record class.
            With .AddTextField("ProductCode", "产品代码", 25)
                .FieldCategory = lbeFieldCategory.lbnJoinField
            End With
            With .AddTextField("ProductName", "产品名称", 50)
                .FieldCategory = lbeFieldCategory.lbnJoinField
            End With
            With .AddTextField("Specification", "品名规格", 50)
                .FieldCategory = lbeFieldCategory.lbnJoinField
            End With
            With .AddNumericField("UnitID", "单位", MyNumericDataType.lbnInt, 0, 0)
                .FieldCategory = lbeFieldCategory.lbnJoinField
                ' The unit lookup is filled only when requested by the constructor argument.
                If bFillComboBoxItems Then
                    .ComboBoxFillItems.AddFrom(Me.App.ObjectManager.EnumComboItems.AllUnitItems(), True)
                End If
            End With
            With .AddNumericField("QtyBeforeAdjust", "调整前库存", MyNumericDataType.lbnSingle, 0, 0)
            End With
            With .AddNumericField("QtyAfterAdjust", "调整后库存", MyNumericDataType.lbnSingle, 0, 0)
            End With
            With .AddNumericField("QtyAdjusted", "调整数量", MyNumericDataType.lbnSingle, 0, 0)
            End With
            With .AddTextField("AdjustNote", "调整原因", 35)
            End With
            ' Insert_Date serves as the adjustment time, made visible in the grid and formatted to
            ' the minute.
            With .Item("Insert_Date")
                .Hidden = False
                .ShowInGrid = True
                .Text = "调整日期"
                .TextFormat = "yyyy-MM-dd HH:mm"
            End With
            ' Changes ShopID's place in the field order, using AdjustID as the reference field.
            .MoveFieldTo("ShopID", "AdjustID")
        End With
    End Sub
    ''' <summary>
    ''' Returns False for every add and modify event without generating any values here.
    ''' </summary>
    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
        Return False
    End Function
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CInventoryAdjustHistoryRecord(Me)
    End Function
    Public Overrides Function NewTable() As TTableBase
        Return New CInventoryAdjustHistoryTbl(Me.App, False)
    End Function
    ''' <summary>
    ''' Sets the alias as a side effect so other segments qualify columns with "a". Product rows
    ''' must match on both RegisterID and ProductID, so an adjustment whose product row is missing
    ''' drops out of the inner join.
    ''' </summary>
    Public Overrides Function OnGetConnectSegment() As String
        Me.TableAlias = "a"
        Return Me.TableName & " a inner join Prod_Product b on a.RegisterID=b.RegisterID and a.ProductID=b.ProductID"
    End Function
    Public Class CInventoryAdjustHistoryRecord
        Inherits TWithShopRecord
        Public AdjustID As Long = 0
        Public ProductID As Integer = 0
        Public QtyBeforeAdjust As Single = 0
        Public QtyAfterAdjust As Single = 0
        Public QtyAdjusted As Single = 0
        Public AdjustNote As String = ""

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TWithShopTbl))
        End Sub
        ''' <summary>
        ''' Only the table's own columns are synced; ProductCode, ProductName, Specification and
        ''' UnitID stay in the field list.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Me.Table.Fields
                If bRecordToField Then
                    .Item("AdjustID").Value = Me.AdjustID
                    .Item("ShopID").Value = Me.ShopID
                    .Item("ProductID").Value = Me.ProductID
                    .Item("QtyBeforeAdjust").Value = Me.QtyBeforeAdjust
                    .Item("QtyAfterAdjust").Value = Me.QtyAfterAdjust
                    .Item("QtyAdjusted").Value = Me.QtyAdjusted
                    .Item("AdjustNote").Value = Me.AdjustNote
                Else
                    Me.AdjustID = .Item("AdjustID").Value
                    Me.ShopID = .Item("ShopID").Value
                    Me.ProductID = .Item("ProductID").Value
                    Me.QtyBeforeAdjust = .Item("QtyBeforeAdjust").Value
                    Me.QtyAfterAdjust = .Item("QtyAfterAdjust").Value
                    Me.QtyAdjusted = .Item("QtyAdjusted").Value
                    Me.AdjustNote = .Item("AdjustNote").Value
                End If
            End With
        End Sub
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' An ID below 1 is replaced by a generated long ID, so unlike gifts no maximum lookup
            ' on the table is needed.
            If Me.AdjustID < 1 Then
                Me.AdjustID = TUniqueIDGenerator.gGenerateLongID()
            End If

        End Sub
        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub
        ''' <summary>
        ''' No record-level checks are made; returning Nothing reports no error.
        ''' </summary>
        Protected Overrides Function OnValidated() As CError
            Return Nothing
        End Function
    End Class

End Class
End Namespace
