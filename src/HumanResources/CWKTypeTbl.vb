' Maps the Human_WKType table of positions, grouped by shop, onto fields named PosiID, PosiName,
' PosiCatg and PosiEngName. Its record class copies values between those fields and public
' members. Position lists for combo boxes are built by loading rows into key/value lists, either
' all rows or one shop's rows. The shop overload is also reachable through a lazily created shared
' table instance. Records assign the next ID on insert and refuse deletion while three other
' tables still use the position. They also supply tree-node properties that place each position
' under its shop's node.
Imports lbDataAccessHelper.lbnDataAccess
Namespace HumanResources
Public Class CWKTypeTbl
    Inherits TWithShopTbl

    ''' <summary>
    ''' Created on the first call to gPosiComboBoxFillItems with combo filling off, then reused; its
    ''' UserFilterWhere stays set between calls.
    ''' </summary>
    Public Shared gWkTypeTbl As CWKTypeTbl = Nothing

    Sub New(ByVal oApp As TCommonApplicationLib, Optional ByVal bComboBoxFillItems As Boolean = True)
        MyBase.New(oApp, "Human_WKType", bComboBoxFillItems)
        Dim f As lbDataAccessHelper.lbnDataAccess.TField
        Dim uct As TVIPCardUniqueConstraint
        With Me.Fields
            ' TINYINT primary key hidden from the grid; GenerateValuesForNewRecord fills it when
            ' the record's value is below 1.
            f = .AddNumericField("PosiID", "职位编号", MyNumericDataType.TINYINT, 0, 0)
            f.IsPrimaryKey = True
            f.ShowInGrid = False

            f = .AddTextField("PosiName", "职位名称", 35)
            f.IsAllowNull = False

            ' Category codes 1 to 5 are shown as Roman numerals; the record's default PosiCatg of
            ' 1 matches the first item.
            f = .AddNumericField("PosiCatg", "职位类别", MyNumericDataType.TINYINT, 0, 0)
            f.ComboBoxFillItems.Add(1, "I", "")
            f.ComboBoxFillItems.Add(2, "II", "")
            f.ComboBoxFillItems.Add(3, "III", "")
            f.ComboBoxFillItems.Add(4, "IV", "")
            f.ComboBoxFillItems.Add(5, "V", "")

            f = .AddTextField("PosiEngName", "英文名称", 50)

            .MoveFieldTo("ShopID", "PosiCatg")
        End With
        ' Uniqueness is per shop, so the same PosiName may appear in different shops but not twice
        ' in one.
        uct = New TVIPCardUniqueConstraint(Me, "ShopID,PosiName")
        Me.UniqueConstraints.AddObject(uct, -1)
    End Sub
    ''' <summary>
    ''' Does not reset UserFilterWhere, so a filter set earlier by the shop overload on the same
    ''' instance is still in place when LoadFromTable runs.
    ''' </summary>
    Public Function PosiComboBoxFillItems() As TIntKeyValueList
        Dim oBookList As New TIntKeyValueList(TIntKeyValueList.SortByMode.ByKeyWordAsc, False)
        Dim oRec As CWKTypeTblRecord
        Me.LoadFromTable()
        For i As Integer = 0 To Me.Rows.UBound
            oRec = CType(Me.Rows(i), CWKTypeTblRecord)
            ' Key is PosiID and display text is PosiName; the list is ordered by key ascending.
            oBookList.Add(oRec.PosiID, oRec.PosiName, "")
        Next
        Return oBookList
    End Function

    Public Function PosiComboBoxFillItems(ByVal nShopID As Integer) As TIntKeyValueList
        Dim oBookList As New TIntKeyValueList(TIntKeyValueList.SortByMode.ByKeyWordAsc, False)
        Dim oRec As CWKTypeTblRecord
        ' Built from an Integer, so the filter is a plain numeric comparison, for example shop 3
        ' gives ShopID=3.
        Me.UserFilterWhere = "ShopID=" & nShopID
        Me.LoadFromTable()
        For i As Integer = 0 To Me.Rows.UBound
            oRec = CType(Me.Rows(i), CWKTypeTblRecord)
            oBookList.Add(oRec.PosiID, oRec.PosiName, "")
        Next
        Return oBookList
    End Function

    Public Shared Function gPosiComboBoxFillItems(ByVal oApp As TCommonApplicationLib, ByVal nShopID As Integer) As TIntKeyValueList
        ' Only the first caller's oApp is used; later calls reuse the existing instance whatever
        ' oApp they pass.
        If CWKTypeTbl.gWkTypeTbl Is Nothing Then CWKTypeTbl.gWkTypeTbl = New CWKTypeTbl(oApp, False)
        Return CWKTypeTbl.gWkTypeTbl.PosiComboBoxFillItems(nShopID)
    End Function

    Protected Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase
        Return New CWKTypeTblRecord(Me)
    End Function
    Public Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
        Return New CWKTypeTbl(Me.App, True)
    End Function
    Public Class CWKTypeTblRecord
        Inherits TWithShopRecord
        Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode
        Public PosiID As Short = 0
        Public PosiName As String = ""
        Public PosiCatg As Short = 1
        Public PosiEngName As String = ""

        Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase)
            MyBase.New(CType(oTable, TWithShopTbl))
        End Sub
        ''' <summary>
        ''' Loads the row for nPosiID. PosiID is assigned again after GetDetail so the record keeps
        ''' the requested ID even if GetDetail changed it.
        ''' </summary>
        Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase, ByVal nPosiID As Short)
            MyBase.New(CType(oTable, TWithShopTbl))
            Me.PosiID = nPosiID
            Me.GetDetail()
            Me.PosiID = nPosiID
        End Sub
        ''' <summary>
        ''' True pushes member values into the table's fields, and False reads them back with
        ''' CShort/CStr conversions. The base class syncs its own members first.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Me.Table.Fields
                If bRecordToField Then
                    .Item("PosiID").Value = Me.PosiID
                    .Item("PosiName").Value = Me.PosiName
                    .Item("PosiCatg").Value = Me.PosiCatg
                    .Item("PosiEngName").Value = Me.PosiEngName
                Else
                    Me.PosiID = CShort(.Item("PosiID").Value)
                    Me.PosiName = CStr(.Item("PosiName").Value)
                    Me.PosiCatg = CShort(.Item("PosiCatg").Value)
                    Me.PosiEngName = CStr(.Item("PosiEngName").Value)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Returning False from CanDelete stops the delete.
        ''' </summary>
        Protected Overrides Function OnBeforeDelete() As Boolean
            Return Me.CanDelete()
        End Function
        ''' <summary>
        ''' Checks three referencing tables in turn and stops at the first match. On a match it adds
        ''' error 1001 with the position name to DB.Errors and returns False.
        ''' </summary>
        Public Overrides Function CanDelete() As Boolean
            Dim bFind As Boolean
            bFind = CEmployeeConsumeMentionTbl.gCheckExistOfPosiID(Me.App, Me.PosiID)
            If bFind Then
                Me.DB.Errors.Add(1001, "CanDelete", "职位:" & Me.PosiName & " 正在使用，禁止删除！")
                Return False
            End If
            bFind = CEmployeeSaleCardMentionTbl.gCheckExistOfPosiID(Me.App, Me.PosiID)
            If bFind Then
                Me.DB.Errors.Add(1001, "CanDelete", "职位:" & Me.PosiName & " 正在使用，禁止删除！")
                Return False
            End If

            bFind = CEmployeeStoreValMentionTbl.gCheckExistOfPosiID(Me.App, Me.PosiID)
            If bFind Then
                Me.DB.Errors.Add(1001, "CanDelete", "职位:" & Me.PosiName & " 正在使用，禁止删除！")
                Return False
            End If

            Return True
        End Function

        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' Only fills a missing ID, for example with a current maximum of 7 the new record gets
            ' 8; the sum is narrowed to Short.
            If Me.PosiID < 1 Then Me.PosiID = CType(Me.Table.GetMaxID("PosiID") + 1L, Short)
        End Sub

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub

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
                ' NodeSelectedImgIndex returns the same index, so the icon does not change on
                ' selection.
                Return 3
            End Get
        End Property

        Public ReadOnly Property NodeKey() As String Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeKey
            Get
                ' For ShopID 2 and PosiID 5 the key is "2_5", and NodeParentKey returns "2", which
                ' places the node under its shop.
                Return CStr(Me.ShopID) & "_" & CStr(CInt(Me.PosiID))
            End Get
        End Property

        Public ReadOnly Property NodeParentKey() As String Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeParentKey
            Get
                Return CStr(Me.ShopID)
            End Get
        End Property

        Public ReadOnly Property NodeSelectedImgIndex() As Integer Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeSelectedImgIndex
            Get
                Return 3
            End Get
        End Property

        Public ReadOnly Property NodeText() As String Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeText
            Get
                Return Me.PosiName
            End Get
        End Property

        Public ReadOnly Property AutoExpanded() As Boolean Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.AutoExpanded
            Get
                Return False
            End Get
        End Property
    End Class
End Class
End Namespace
