' Defines a list of shops that reads the Sales_Shop table (alias a) left-joined to Sales_ShopData
' (alias b), and a record type that holds one shop row. The table's constructor declares the
' columns, while the record copies them to and from its public fields in SyncWithFields. GetDetail
' reloads a single shop by narrowing the table's own select SQL for a moment. Each record also
' feeds a drag tree: NodeKey and NodeParentKey link every shop under its parent shop, and the shop
' with ShopID 1 is the one expanded node.
Imports VIPCardLibrary.Enums
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnDragTree
Imports VIPCardLibrary.HumanResources

Namespace Sales
Public Class CShopDataView
    Inherits TVIPCardTable

    Protected m_UserRecord As CUserTbl.CUserRecord = Nothing
    ''' <summary>
    ''' Field names passed here must match the names used in SyncWithFields, because the record
    ''' looks each field up by that string.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sales_Shop")

        With Fields
            Dim oFld As lbDataAccessHelper.lbnDataAccess.TField
            oFld = .AddTextField("ShopName", "店面名称", 50)

            oFld = .AddNumericField("ShopID", "ShopID", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Int)
            oFld.IsPrimaryKey = True
            oFld.ShowInGrid = False

            ' Only the codes 0 and 2 get combo text, so a State value outside these has no display
            ' label.
            oFld = .AddNumericField("State", "状态", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Byte)
            oFld.ComboBoxFillItems.Add(0, "正常")
            oFld.ComboBoxFillItems.Add(2, "冻结")

            oFld = .AddNumericField("ShopOwnerUserID", "店铺拥有者", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Int)
            oFld.ShowInGrid = True

            oFld = .AddNumericField("ParentShopID", "所属联盟商", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Int)
            oFld.ShowInGrid = False

            oFld = .AddNumericField("StoredValueAmount", "储值金额", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Money)
            oFld.FieldCategory = lbDataAccessHelper.lbnDataAccess.lbeFieldCategory.StoredValueInfo

            oFld = .AddNumericField("StoredScoreQty", "积分数量", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Int)
            oFld.FieldCategory = lbDataAccessHelper.lbnDataAccess.lbeFieldCategory.StoredValueInfo

            oFld = .AddNumericField("StoredMsgCount", "短信数量", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Int)
            oFld.FieldCategory = lbDataAccessHelper.lbnDataAccess.lbeFieldCategory.StoredValueInfo

            oFld = .AddTextField("ContactPerson", "联系人", 25)
            oFld = .AddTextField("PhoneNo", "联系电话", 25)
            oFld = .AddTextField("Note", "备注", 70)
        End With
        ' The alias must stay "a", because OnGetConnectSegment, OnGetOrderBySegment and the filter
        ' in GetDetail all refer to columns as a.xxx.
        Me.TableAlias = "a"
    End Sub
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CShopDataViewRecord(Me)
    End Function
    Public Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
        Return New CShopDataView(Me.App)
    End Function
    ''' <summary>
    ''' The outer join keeps shops that have no Sales_ShopData row. The join matches on both
    ''' RegisterID and ShopID, so data is taken only from the same register.
    ''' </summary>
    Public Overrides Function OnGetConnectSegment() As String
        Return Me.TableName & " a left outer join Sales_ShopData b on a.RegisterID=b.RegisterID and a.ShopID=b.ShopID"
    End Function
    ''' <summary>
    ''' Rows are grouped by parent first. Shops with ParentShopID 0 sort ahead of child shops, whose
    ''' parent IDs are positive, and shops with the same parent are ordered by name.
    ''' </summary>
    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As lbDataAccessHelper.lbnDataAccess.TFieldList, ByVal sTableAlias As String) As String
        Return "a.ParentShopID,a.ShopName"
    End Function

    Public Class CShopDataViewRecord
        Inherits TVIPCardRecord
        Implements ITreeViewMgrTreeNode

        Public ShopID As Integer = 0
        Public ParentShopID As Integer = 0
        Public ShopName As String = ""
        Public ShopOwnerUserID As Integer = 0
        Public State As lbeState = lbeState.Enabled
        Public StoredValueAmount As Double = 0
        Public StoredScoreQty As Integer = 0
        Public StoredMsgCount As Integer = 0
        Public ContactPerson As String = ""
        Public PhoneNo As String = ""
        Public Note As String = ""

        ''' <summary>
        ''' Loads this shop's row by pointing the table's user filter at the current ShopID,
        ''' building the full select SQL, and then putting the caller's filter back before the data
        ''' is read.
        ''' </summary>
        Public Overrides Function GetDetail() As Boolean
            Dim nShopID As Integer = Me.ShopID

            Dim dt As DataTable
            Dim sOldWhere As String = Me.Table.UserFilterWhere
            Me.Table.UserFilterWhere = "a.ShopID=" & Me.ShopID
            Dim sSQL As String = Me.Table.GetSelectAllSql
            dt = ActionDB.GetDataTable(sSQL)
            ' The filter is restored right after the SQL is built, so later list queries on the
            ' shared table are not left limited to this one shop.
            Me.Table.UserFilterWhere = sOldWhere

            If dt.Rows.Count > 0 Then
                GetValuesFromDataTbl(dt, 0)
                Return True
            Else
                EmptyValues()
                Me.ShopID = nShopID
                Return False
            End If
        End Function

        ''' <summary>
        ''' The integer key is converted to a string by implicit conversion, so ShopID 12 gives
        ''' "12".
        ''' </summary>
        Public Overrides Function UniqueKey() As String
            Return Me.ShopID
        End Function

        Public Function IsTopShop() As Boolean
            Return Me.ShopID = 1
        End Function

        ''' <summary>
        ''' A shop with no positive parent counts as a top-level union shop. This same test picks
        ''' the tree image in NodeImgIndex.
        ''' </summary>
        Public Function IsUnionShop() As Boolean
            Return (Me.ParentShopID <= 0)
        End Function

        Public Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' Always False, so OnBeforeDelete refuses every delete of a shop.
        ''' </summary>
        Public Overrides Function CanDelete() As Boolean
            Return False
        End Function

        Protected Overrides Function OnBeforeDelete() As Boolean
            Return CanDelete()
        End Function
        ''' <summary>
        ''' The base class syncs its own fields first. Then True pushes this record's values into
        ''' the table fields, and False reads the field values back into the record through implicit
        ''' conversion.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Me.Table.Fields
                If bRecordToField Then
                    .Item("ShopID").Value = Me.ShopID
                    .Item("ParentShopID").Value = Me.ParentShopID
                    .Item("ShopName").Value = Me.ShopName
                    .Item("ShopOwnerUserID").Value = Me.ShopOwnerUserID
                    .Item("State").Value = Me.State
                    .Item("StoredValueAmount").Value = Me.StoredValueAmount
                    .Item("StoredScoreQty").Value = Me.StoredScoreQty
                    .Item("StoredMsgCount").Value = Me.StoredMsgCount
                    .Item("ContactPerson").Value = Me.ContactPerson
                    .Item("PhoneNo").Value = Me.PhoneNo
                    .Item("Note").Value = Me.Note
                Else
                    Me.ShopID = .Item("ShopID").Value
                    Me.ParentShopID = .Item("ParentShopID").Value
                    Me.ShopName = .Item("ShopName").Value
                    Me.ShopOwnerUserID = .Item("ShopOwnerUserID").Value
                    Me.State = .Item("State").Value
                    Me.StoredValueAmount = .Item("StoredValueAmount").Value
                    Me.StoredScoreQty = .Item("StoredScoreQty").Value
                    Me.StoredMsgCount = .Item("StoredMsgCount").Value
                    Me.ContactPerson = .Item("ContactPerson").Value
                    Me.PhoneNo = .Item("PhoneNo").Value
                    Me.Note = .Item("Note").Value
                End If
            End With
        End Sub

        ''' <summary>
        ''' Only the node for shop 1, the same ID IsTopShop tests, opens expanded when the tree is
        ''' shown.
        ''' </summary>
        Public ReadOnly Property AutoExpanded As Boolean Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.AutoExpanded
            Get
                If Me.ShopID = 1 Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property
        Public ReadOnly Property NodeForeColor As System.Drawing.Color Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeForeColor
            Get
                Return System.Drawing.Color.Black
            End Get
        End Property
        Public ReadOnly Property NodeHidden As Boolean Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeHidden
            Get
                Return False
            End Get
        End Property
        ''' <summary>
        ''' -2 marks "not yet looked up". The image index is found on the first read and reused
        ''' after that, so a later change to ParentShopID does not change the image.
        ''' </summary>
        Private m_NodeImgIndex As Integer = -2
        Public ReadOnly Property NodeImgIndex As Integer Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeImgIndex
            Get
                If Me.m_NodeImgIndex = -2 Then
                    Me.m_NodeImgIndex = Me.App.AppService.ImgKeyToImageIdx(lbeMenuImgList.ShopTree, IIf(Me.IsUnionShop, "ParentShop", "ChildShop"))
                End If
                Return Me.m_NodeImgIndex
            End Get
        End Property
        ''' <summary>
        ''' Keys are the ShopID as text. The tree places a node under the node whose NodeKey equals
        ''' its NodeParentKey: ShopID 5 with ParentShopID 1 gives key "5" under parent key "1".
        ''' </summary>
        Public ReadOnly Property NodeKey As String Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeKey
            Get
                Return Me.ShopID
            End Get
        End Property
        Public ReadOnly Property NodeParentKey As String Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeParentKey
            Get
                Return Me.ParentShopID
            End Get
        End Property
        ''' <summary>
        ''' The selected image is the same as the normal image, so a node looks the same when it is
        ''' selected.
        ''' </summary>
        Public ReadOnly Property NodeSelectedImgIndex As Integer Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeSelectedImgIndex
            Get
                Return NodeImgIndex
            End Get
        End Property
        Public ReadOnly Property NodeText As String Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeText
            Get
                Return Me.ShopName
            End Get
        End Property

    End Class
End Class
End Namespace
