' Defines the gift-category table and its record type, stored as a tree where each row points to
' its parent through ParentID. The table constructor registers the columns, a unique constraint on
' CategoryName and a browse-state current record, and the nested record class copies its public
' fields to and from those columns through SyncWithFields. New records get the next ID after the
' current maximum, deletes are refused while any gift still references the category, and the
' record exposes its ID, parent ID and name as tree-node key, parent key and text.
' CreateDefaultRecords seeds one top-level category when the table has no rows.
Imports lbDataAccessHelper.lbnDragTree
Namespace Products
Public Class CGiftCategoryTbl
    Inherits TMainTable
    Public Shared C_GiftCategoryMaxID As Integer = 900000
#Region "初始化"
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        ' The second argument is the table name that the base class works against.
        MyBase.New(oApp, "Prod_GiftCategory")
        Me.TableText = "礼品类别"
        ' The field names registered here are the names SyncWithFields reads and writes, so the
        ' two must be renamed together.
        With Fields
            With .AddNumericField("GiftCategoryID", "产品类别编号", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.重复序号, 0)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
            With .AddNumericField("ParentID", "父类别", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.重复序号, 0)
                .ShowInGrid = False
            End With
            With .AddTextField("CategoryName", "类别名称", 50)
                .IsAllowNull = False
            End With
            With .AddNumericField("CategoryType", "类别种类", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.一字节整数, 0)
                .ShowInGrid = False
            End With
            .AddTextField("CategoryNote", "备注", 70).ShowInGrid = True
        End With

        ' Two categories may not share a CategoryName.
        With Me.UniqueConstraints
            .AddObject(New TVIPCardUniqueConstraint(Me, "CategoryName"))
        End With
        ' Starting with a record in Browse state gives CurRecord a value from construction onward.
        Me.m_CurRecord = Me.NewRecord(lbDataAccessHelper.lbnDataAccess.lbeRecordState.Browse)
    End Sub
    Public Overrides Function GenValuesForRecAddModify(sender As Object, e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean
    End Function


    Protected Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase
        Return New CGiftCategoryRecord(Me)
    End Function

    Public Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
        Return New CGiftCategoryTbl(Me.App)
    End Function

    ''' <summary>
    ''' Sorting puts siblings together and orders them by ID; rows (ID 5, parent 1), (ID 2, parent
    ''' 0) and (ID 3, parent 1) come back as 2, 3, 5. The alias and field list passed in are not
    ''' used.
    ''' </summary>
    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As lbDataAccessHelper.lbnDataAccess.TFieldList, ByVal sTableAlias As String) As String
        Return "ParentID,GiftCategoryID"
    End Function
#End Region
#Region "CurRecord"
    ''' <summary>
    ''' Typed view of the base CurRecord; reading it fails with a cast error if CurRecord holds a
    ''' record of another type.
    ''' </summary>
    Public Overloads Property CurGiftCategoryRecord() As CGiftCategoryRecord
        Get
            Return CurRecord
        End Get
        Set(ByVal value As CGiftCategoryRecord)
            CurRecord = value
        End Set
    End Property
#End Region

    Public Overrides Function GetRecycleFieldList() As String
        ' Extends the base list rather than replacing it, so any fields the base adds are kept.
        Return MyBase.GetRecycleFieldList() & ",GiftCategoryID,CategoryName"
    End Function
#Region "GiftCategoryID ComboBox"
    ''' <summary>
    ''' Rows whose name is empty after NZZ are skipped, and the remaining ID/name pairs are kept in
    ''' ascending ID order.
    ''' </summary>
    Public Function CategIDComboBoxFillItems() As lbDataAccessHelper.lbnDataAccess.TIntKeyValueList
        Dim sSql As String = GetSelectAllSql("GiftCategoryID,CategoryName")
        Dim oDataTbl As DataTable = SelectDB.GetDataTable(sSql)
        SelectDB.DisplayErrorMsgIfExist()

        Dim oList As New lbDataAccessHelper.lbnDataAccess.TIntKeyValueList(lbDataAccessHelper.lbnDataAccess.TIntKeyValueList.SortByMode.ByKeyAscending, False)

        Dim sName As String = ""
        Dim i As Integer
        With oList
            For i = 0 To oDataTbl.Rows.Count - 1
                With oDataTbl.Rows(i)
                    sName = NZZ(.Item("CategoryName"))
                    If Len(sName) > 0 Then
                        oList.Add(.Item("GiftCategoryID"), .Item("CategoryName"))
                    End If
                End With
            Next
        End With

        Return oList
    End Function
#End Region
#Region "预定义的记录"
    ''' <summary>
    ''' Runs only on an empty table, so calling it again after any row exists does nothing.
    ''' </summary>
    Public Sub CreateDefaultRecords()
        If Rows.Count < 1 Then
            Dim oRec As CGiftCategoryRecord = NewRecord(lbDataAccessHelper.lbnDataAccess.lbeRecordState.EditNew)
            ' The ID is preset to 1, so the ID generation in GenerateValuesForNewRecord, which
            ' only acts below 1, leaves it alone; ParentID 0 makes it a top-level node.
            oRec.GiftCategoryID = 1
            oRec.ParentID = 0
            oRec.CategoryName = "默认类型"
            oRec.CategoryType = 1
            ' The record is added to Rows before Submit is called.
            Rows.AddObject(oRec)
            oRec.Submit()
        End If
    End Sub
#End Region
    Public Class CGiftCategoryRecord
        Inherits TMainTableRecord
        Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode

#Region "初始化"
        Public GiftCategoryID As Integer = 0
        Public ParentID As Integer = 0
        Public CategoryName As String = ""
        Public CategoryType As Byte = 0
        Public CategoryNote As String = ""
        Public Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase)
            MyBase.New(oTable)
        End Sub
        ''' <summary>
        ''' Sets the key first so GetDetail can load the remaining fields for that category.
        ''' </summary>
        Public Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase, ByVal nCategID As Integer)
            MyBase.New(oTable)
            GiftCategoryID = nCategID
            GetDetail()
        End Sub
#Region "同步Record和Field的值"
        ''' <summary>
        ''' True pushes the record's fields into the table's field values and False pulls them back;
        ''' the base call runs first in both directions.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)

            With Me.Table.Fields
                If bRecordToField Then
                    .Item("GiftCategoryID").Value = GiftCategoryID
                    .Item("ParentID").Value = ParentID
                    .Item("CategoryName").Value = CategoryName
                    .Item("CategoryType").Value = CategoryType
                    .Item("CategoryNote").Value = CategoryNote
                Else
                    GiftCategoryID = .Item("GiftCategoryID").Value
                    ParentID = .Item("ParentID").Value
                    CategoryName = .Item("CategoryName").Value
                    CategoryType = .Item("CategoryType").Value
                    CategoryNote = .Item("CategoryNote").Value
                End If
            End With
        End Sub
#End Region
#End Region
#Region "删除之前要判断是否被使用."
        Protected Overrides Function OnBeforeDelete() As Boolean
            ' The record being deleted becomes the table's current record before the usage check.
            With CType(Me.Table, TMainTable)
                .CurRecord = Me
            End With
            ' Returning False cancels the delete after the message box is shown, whenever the gift
            ' table reports this GiftCategoryID as in use.
            If CGiftTbl.DefaultTbl(Me.App).InUsing("GiftCategoryID", GiftCategoryID) Then
                MsgBox(CategoryName & " 正在使用，禁止删除!", MsgBoxStyle.Critical)
                Return False
            Else
                Return True
            End If
        End Function
#End Region
#Region "插入一条记录时自动生成GiftCategoryID的值"
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' Only a missing ID is generated; with a current maximum of 7 the new category gets 8,
            ' while a preset ID such as 1 is kept.
            If GiftCategoryID < 1 Then
                GiftCategoryID = Table.GetMaxID("GiftCategoryID") + 1
            End If
        End Sub
#End Region
#Region "修改一条记录"
        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub
#End Region


#Region "ITreeViewMgrTreeNode"
        Public ReadOnly Property NodeForeColor() As System.Drawing.Color Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeForeColor
            Get
                Return System.Drawing.Color.Black
            End Get
        End Property

        Public ReadOnly Property NodeHidden() As Boolean Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeHidden
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property NodeImgIndex() As Integer Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeImgIndex
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' The integer ID converts implicitly to text, so ID 12 gives key "12"; NodeParentKey is
        ''' built the same way from ParentID, which is how nodes attach to their parents.
        ''' </summary>
        Public ReadOnly Property NodeKey() As String Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeKey
            Get
                Return Me.GiftCategoryID
            End Get
        End Property

        Public ReadOnly Property NodeParentKey() As String Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeParentKey
            Get
                Return Me.ParentID
            End Get
        End Property

        Public ReadOnly Property NodeSelectedImgIndex() As Integer Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeSelectedImgIndex
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property NodeText() As String Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeText
            Get
                Return CategoryName
            End Get
        End Property
        Public ReadOnly Property AutoExpanded() As Boolean Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.AutoExpanded
            Get
                Return True
            End Get
        End Property

#End Region

    End Class

End Class
End Namespace
