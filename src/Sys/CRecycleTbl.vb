' Maintains one summary row per source table in Sys_Recycle, filtered by RegisterID, and counts
' how many of that table's records sit in the recycle state. The three AfterRecord_ methods share
' the same steps. Each creates an unchanged record and looks up the existing row by table name
' with GetDetailExtend. It then marks the row added or modified, adjusts DeletedRecordCount and
' submits. CreateTableByName turns a stored table name into a new object of the matching table
' class. The nested record also serves as a tree node; every node hangs under key "0", which gives
' a flat list.
Imports lbDataAccessHelper.lbnDataAccess

Namespace Sys
Public Class CRecycleTbl
    Inherits TVIPCardTable

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sys_Recycle")
        With Fields
            Dim oField As TField
            ' RecycleID is the primary key, assigned in GenerateValuesForNewRecord; it, TableName
            ' and DeleteFlag are hidden from the grid.
            oField = .AddNumericField("RecycleID", "RecycleID", MyNumericDataType.Bytes4, 0, 0)
            oField.IsPrimaryKey = True
            oField.ShowInGrid = False

            oField = .AddTextField("TableName", "表名称", 50)
            oField.ShowInGrid = False

            oField = .AddTextField("TableText", "表描述", 50)
            oField = .AddNumericField("DeletedRecordCount", "删除记录数", MyNumericDataType.Bytes4, 0, 0)
            oField = .AddNumericField("DeleteFlag", "DeleteFlag", MyNumericDataType.Bytes1, 0, 0)
            oField.ShowInGrid = False
        End With
    End Sub
    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, _
                                                       ByVal e As CUserFuncArgs) As Boolean
        Return Nothing

    End Function
    Protected Overrides Function OnNewRecord() As TRecordBase
        Dim oRecord As New CRecycleTblRecord(Me)
        Return oRecord
    End Function
    Public Overrides Function NewTable() As TTableBase
        Return New CRecycleTbl(App)
    End Function
    ''' <summary>
    ''' 将记录放入回收站表
    ''' </summary>
    Public Sub AfterRecord_PutToRecycle(ByVal oRecord As TRecordBase)
        ' The record starts Unchanged; its real state is chosen only after GetDetailExtend shows
        ' whether a summary row already exists.
        Dim oMe As CRecycleTblRecord = CType(NewRecord(lbeRecordState.Unchanged), CRecycleTblRecord)
        With oMe
            oMe.TableName = oRecord.Table.TableName
            If oMe.GetDetailExtend(oMe.TableName) = False Then
                ' GetDetailExtend has just overwritten the members with the loaded or emptied
                ' field values, so TableName is set again before the new row is added.
                oMe.TableName = oRecord.Table.TableName
                oMe.SetAdded()
            Else
                oMe.SetModified()
            End If
            ' Set in both branches, so an existing row also picks up the table's current
            ' description.
            oMe.TableText = oRecord.Table.TableText
            ' One more recycled record; an existing row holding 3 becomes 4.
            oMe.DeletedRecordCount += 1
            ' Writes the row as an insert or an update according to the state chosen above.
            oMe.SubmitExtend(True)
        End With
    End Sub
    ''' <summary>
    ''' 将记录还原
    ''' </summary>
    Public Sub AfterRecord_RestoreFromRecycle(ByVal oRecord As TRecordBase)
        ' Same lookup as AfterRecord_PutToRecycle, but the count goes down and TableText is filled
        ' only when a new row is created.
        Dim oMe As CRecycleTblRecord = CType(NewRecord(lbeRecordState.Unchanged), CRecycleTblRecord)
        With oMe
            oMe.TableName = oRecord.Table.TableName
            If oMe.GetDetailExtend(oMe.TableName) = False Then
                oMe.TableName = oRecord.Table.TableName
                oMe.TableText = oRecord.Table.TableText
                oMe.SetAdded()
            Else
                oMe.SetModified()
            End If
            ' The guard keeps the count from going negative: a row at 2 becomes 1, while a row at
            ' 0 stays at 0 instead of -1.
            If oMe.DeletedRecordCount > 0 Then
                oMe.DeletedRecordCount -= 1
            End If
            oMe.SubmitExtend(True)
        End With
    End Sub
    ''' <summary>
    ''' 将记录彻底删除，无法恢复
    ''' </summary>
    Public Sub AfterRecord_DeleteFromRecycle(ByVal oRecord As TRecordBase)
        ' Repeats the steps of AfterRecord_RestoreFromRecycle: a record removed for good also
        ' leaves the recycle count, so both lower it by one.
        Dim oMe As CRecycleTblRecord = CType(NewRecord(lbeRecordState.Unchanged), CRecycleTblRecord)
        With oMe
            oMe.TableName = oRecord.Table.TableName
            If oMe.GetDetailExtend(oMe.TableName) = False Then
                oMe.TableName = oRecord.Table.TableName
                oMe.TableText = oRecord.Table.TableText
                oMe.SetAdded()
            Else
                oMe.SetModified()
            End If
            If oMe.DeletedRecordCount > 0 Then
                oMe.DeletedRecordCount -= 1
            End If
            oMe.SubmitExtend(True)
        End With
    End Sub
    ''' <summary>
    ''' 字符串转换表
    ''' </summary>
    Public Function CreateTableByName(ByVal sTableName As String) As TVIPCardTable
        ' Each case builds the table class for one stored name, with the constructor arguments
        ' that class needs; a table that can be recycled needs its own case here.
        Select Case sTableName
            Case "Sales_MemberGrade" : Return New VIPCardLibrary.Sales.CMemberGradeTbl(Me.App)
            Case "Sales_Member" : Return New VIPCardLibrary.Sales.CMemberTbl(Me.App, True, False)
            Case "Sales_MemberUpgrade" : Return New VIPCardLibrary.Sales.CMemberUpgradeTbl(Me.App)
            Case "Prod_ProductCategory" : Return New VIPCardLibrary.Products.CProductCategoryTbl(Me.App, True)
            Case "Prod_Product" : Return New VIPCardLibrary.Products.CProductTbl(Me.App, VIPCardLibrary.Products.lbeProductType.Normal, False)
            Case "Prod_Unit" : Return New VIPCardLibrary.Products.CUnitTbl(Me.App, True)
            Case "Prod_ProductParam" : Return New VIPCardLibrary.Products.CProductParamTbl(Me.App, Me.App.OpShopID)
            Case "Purch_Vendor" : Return New VIPCardLibrary.Purchase.CVendorTbl(Me.App, VIPCardLibrary.Enums.lbeVendorType.Vendor, True)
            Case "Prod_Gift" : Return New VIPCardLibrary.Products.CGiftTbl(Me.App, False)
            Case "Prod_GiftCategory" : Return New VIPCardLibrary.Products.CGiftCategoryTbl(Me.App)
            Case "Human_EmployeeConsumeMention" : Return New VIPCardLibrary.HumanResources.CEmployeeConsumeMentionTbl(Me.App)
            Case "Human_EmployeeConsumeMention" : Return New VIPCardLibrary.HumanResources.CEmployeeConsumeMentionTbl(Me.App)
            Case "Human_EmployeeSaleCardMention" : Return New VIPCardLibrary.HumanResources.CEmployeeSaleCardMentionTbl(Me.App)
            Case "Human_EmployeeStoreValMention" : Return New VIPCardLibrary.HumanResources.CEmployeeStoreValMentionTbl(Me.App)
            Case "Human_EmployeeCntCsmMention" : Return New VIPCardLibrary.HumanResources.CEmployeeCountConsumeMentionTbl(Me.App)
            Case "Human_Worker" : Return New VIPCardLibrary.HumanResources.CWorkerTbl(Me.App, False, Nothing, True)
            Case "Sys_Perio" : Return New CPerioTbl(Me.App)
            Case "Sys_TemplateFile" : Return New CTemplateFileTbl(Me.App)
            Case "Sales_IntroducerRule" : Return New VIPCardLibrary.Sales.CIntroducerRuleTbl(Me.App, True)
            Case "Sales_SalesOrderHeader" : Return New VIPCardLibrary.Sales.Order.CSalesOrderHeaderTbl(App, False, Enums.lbeSalesOrderType.Unknown)
            Case "Sales_MemberInvestRule" : Return New VIPCardLibrary.Sales.CMemberInvestRuleTbl(Me.App)
            Case "Sales_MemberInvestHistory" : Return New VIPCardLibrary.Sales.CMemberInvestHistoryTbl(Me.App)
            ' An unlisted name shows a critical message box and returns Nothing, so callers must
            ' handle a missing table.
            Case Else
                MsgBox("请修改 CRecycleTbl.CreateTableByName 函数", MsgBoxStyle.Critical)
                Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' A Sys_Recycle summary row; it also implements ITreeViewMgrTreeNode so the rows can be shown
    ''' in a tree view.
    ''' </summary>
    Public Class CRecycleTblRecord
        Inherits TVIPCardRecord
        Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode
        Public RecycleID As Int32
        Public TableName As String
        Public TableText As String
        Public DeletedRecordCount As Int32

        ''' <summary>
        ''' 获取已删除记录
        ''' </summary>
        Public Function GetDetailExtend(ByVal sDeletedTableName As String) As Boolean
            Dim oTBL As System.Data.DataTable
            Dim sSQL As String

            'Check duplicated record
            sSQL = "select * from " & Table.TableName & _
                " where RegisterID=" & CStr(RegisterID) & _
                " and TableName=" & DB.AddNC(sDeletedTableName)
            ' The query matches this record's RegisterID and the given name, passed through
            ' DB.AddNC. Only the first matching row is loaded into Table.Fields. With no match the
            ' fields are emptied, so values from an earlier lookup do not carry over.
            oTBL = DB.GetDataTable(sSQL)
            If oTBL.Rows.Count > 0 Then
                Table.Fields.GetValuesFromDataTbl(oTBL, 0)
            Else
                Table.Fields.EmptyValues(lbeControlOption.None)
            End If
            'Copy values from Table.Fields to ThisRecord
            GetValuesFromFields()
            ' True only when a matching row was found; in either case the members now reflect the
            ' fields.
            Return oTBL IsNot Nothing AndAlso oTBL.Rows.Count > 0
        End Function
        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
            RecycleID = 0
            TableName = ""
            TableText = ""
            DeletedRecordCount = 0
        End Sub
        ''' <summary>
        ''' True pushes the members, including the inherited DeleteFlag, into Table.Fields; False
        ''' pulls them back after the base class has synced its own members.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("RecycleID").Value = RecycleID
                    .Item("TableName").Value = TableName
                    .Item("TableText").Value = TableText
                    .Item("DeletedRecordCount").Value = DeletedRecordCount
                    .Item("DeleteFlag").Value = DeleteFlag
                Else
                    RecycleID = .Item("RecycleID").Value
                    TableName = .Item("TableName").Value
                    TableText = .Item("TableText").Value
                    DeletedRecordCount = .Item("DeletedRecordCount").Value
                    DeleteFlag = .Item("DeleteFlag").Value
                End If
            End With
        End Sub
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' Only a record without an ID gets one, the next number after the current maximum: a
            ' highest RecycleID of 7 gives 8. An ID that is already set, such as one on a row
            ' loaded by GetDetailExtend, is kept.
            If RecycleID < 1 Then
                RecycleID = Table.GetMaxID("RecycleID") + 1
            End If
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
                Return 0
            End Get
        End Property
        ''' <summary>
        ''' Nodes are keyed by RecycleID, and since NodeParentKey is fixed at "0", every row is a
        ''' top-level node.
        ''' </summary>
        Public ReadOnly Property NodeKey() As String Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeKey
            Get
                Return CStr(RecycleID)
            End Get
        End Property
        Public ReadOnly Property NodeParentKey() As String Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeParentKey
            Get
                Return CStr(0)
            End Get
        End Property
        Public ReadOnly Property NodeSelectedImgIndex() As Integer Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeSelectedImgIndex
            Get
                Return 0
            End Get
        End Property
        Public ReadOnly Property NodeText() As String Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.NodeText
            Get
                ' Falls back to the table name when no description is stored, e.g. an empty
                ' TableText with TableName "Prod_Unit" shows "Prod_Unit".
                Return IIf(Len(TableText) < 1, TableName, TableText)
            End Get
        End Property
        ReadOnly Property AutoExpanded() As Boolean Implements lbDataAccessHelper.lbnDragTree.ITreeViewMgrTreeNode.AutoExpanded
            Get
                Return True
            End Get
        End Property
    End Class

End Class
End Namespace
