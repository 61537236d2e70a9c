' Keeps a history of rule-based stored-value top-ups, one row per member and RuleStoreID, through
' a table class with a nested record class. The table can be scoped to one member record and one
' sales order header record. Then select-all filters on both, and records report the scope's
' OrderID and MemberID. It can also be built with no scope, in which case records keep the IDs
' read from each row. A record takes its rule terms from a grade rule record through CopyRuleFrom.
' It gets its ID, time and shop when it is new, and is marked completed by comparing GaveCount
' with GiveTotalCount. Removal sets DeleteFlag on the row instead of deleting it.
Imports VipCardLibrary.Sales.Settings
Imports System.ComponentModel
Imports VIPCardLibrary.HumanResources
Imports VIPCardLibrary.Sales.Order


Namespace Sales.Order

Public Class CRuleStoredValHistoryTbl
    Inherits TVIPCardTable

    ''' <summary>
    ''' Scope of the table: when it is Nothing, MemberID comes from each row. NewTable passes it on
    ''' to copies.
    ''' </summary>
    Protected m_MemberRecord As CMemberTbl.CMemberRecord = Nothing
    Protected m_SalesOrderHeaderRecord As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord

    ''' <summary>
    ''' The names added here are the same names SyncWithFields looks up through Fields.Item, so a
    ''' field renamed here must be renamed there as well.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oMemberRecord As CMemberTbl.CMemberRecord, ByVal oSalesOrderHeaderRecord As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord)
        MyBase.New(oApp, "Sales_RuleStoredValHistory")
        TableText = "规则充值表"
        m_MemberRecord = oMemberRecord
        m_SalesOrderHeaderRecord = oSalesOrderHeaderRecord

        Dim oField As lbDataAccessHelper.lbnDataAccess.TField
        With Me.Fields
            ' MemberID and RuleStoreID are both marked IsPrimaryKey, so together they make a
            ' composite key.
            oField = .AddNumericField("MemberID", "MemberID", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Integer, 0, 0)
            oField.IsPrimaryKey = True
            oField = .AddNumericField("RuleStoreID", "RuleStoreID", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Integer, 0, 0)
            oField.IsPrimaryKey = True
            oField = .AddNumericField("OrderID", "OrderID", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Integer, 0, 0)
            oField = .AddNumericField("ShopID", "ShopID", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Integer, 0, 0)
            oField = .AddNumericField("Completed", "Completed", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Byte, 0, 0)
            ' The two combo items cover the only values CheckIfCompleted ever assigns to
            ' Completed, which are 0 and 1.
            oField.ComboBoxFillItems.Add(0, "未完成", "")
            oField.ComboBoxFillItems.Add(1, "完成", "")
            oField = .AddDateTimeField("StoreTime", "StoreTime", False)
            oField = .AddNumericField("StoredValueAmount", "充值", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Single, 0, 0)
            oField = .AddNumericField("FirstGiveAmount", "首次充值", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Single, 0, 0)
            oField = .AddNumericField("FirstGiveScoreQty", "赠送", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Single, 0, 0)
            oField = .AddNumericField("FirstGiveSysScoreQty", "FirstGiveSysScoreQty", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Single, 0, 0)
            ' FirstGiveSysScoreQty is still loaded and saved, but it does not show as a grid
            ' column.
            oField.ShowInGrid = False
            oField = .AddNumericField("SeperateDays", "后续每隔", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Single, 0, 0)
            oField = .AddNumericField("GiveAmountEveryTime", "每次增送", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Single, 0, 0)
            oField = .AddNumericField("GiveTotalCount", "共返赠", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Single, 0, 0)
            oField = .AddTextField("StoreWorkerNo", "充值员", 50)
            oField = .AddNumericField("GaveCount", "已充次数", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Integer, 0, 0)
            oField = .AddNumericField("Ignored", "Ignored", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.Byte, 0, 0)
        End With
    End Sub

    ''' <summary>
    ''' All rule top-ups of the merchant, each carrying its own member and order (the auto tasks).
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        ' Passing Nothing for both records leaves the table unscoped, so
        ' OnGetWhereSegment_SelectAll adds no member or order filter.
        Me.New(oApp, Nothing, Nothing)
    End Sub

    Public ReadOnly Property MemberRecord() As CMemberTbl.CMemberRecord
        Get
            Return m_MemberRecord
        End Get
    End Property
    Public ReadOnly Property SalesOrderHeaderRecord() As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord
        Get
            Return m_SalesOrderHeaderRecord
        End Get
    End Property

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean

    End Function

    Protected Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase
        ' Each record keeps this table as its Table, and the record properties cast it back to
        ' CRuleStoredValHistoryTbl to read the member and order scope.
        Return New CRuleStoredValHistoryRecord(Me)
    End Function

    Public Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
        ' The copy gets the same member and order records, so it keeps this table's scope and
        ' filter.
        Dim oTable As New CRuleStoredValHistoryTbl(Me.App, MemberRecord, SalesOrderHeaderRecord)
        Return oTable
    End Function

    Public Overrides Function GetRecycleFieldList() As String
        ' These columns are appended to the base class's list with a leading comma.
        Return MyBase.GetRecycleFieldList & ",MemberID,RuleStoreID,StoreTime,StoredValueAmount,FirstGiveAmount"
    End Function

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim sSegment As String = ""
        ' The filter is added only when both records are set. For example, OrderID 12 and MemberID
        ' 5 give "OrderID=12 and MemberID=5". If only one record is set, no scope filter is added.
        If Not Me.m_SalesOrderHeaderRecord Is Nothing AndAlso Not Me.m_MemberRecord Is Nothing Then
            sSegment = "OrderID=" & Me.SalesOrderHeaderRecord.OrderID & " and MemberID=" & Me.MemberRecord.MemberID
        End If
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, sSegment)
    End Function


    Public Class CRuleStoredValHistoryRecord

        Inherits TVIPCardRecord

        Public RuleStoreID As Integer = 0
        Public ShopID As Integer = 0
        Public Completed As Byte = 0
        Public StoreTime As Date = CFormat.ZeroDate
        Public StoredValueAmount As Single = 0
        Public FirstGiveAmount As Single = 0
        Public FirstGiveScoreQty As Single = 0
        Public FirstGiveSysScoreQty As Single = 0
        Public SeperateDays As Single = 0
        Public GiveAmountEveryTime As Single = 0
        Public GiveTotalCount As Single = 0
        Public StoreWorkerNo As String = ""
        Public GaveCount As Integer = 0
        Public Ignored As Byte = 0

        ''' <summary>
        ''' This is filled only when a row is read, and is used only while the table has no order
        ''' record.
        ''' </summary>
        Private m_OrderID As Long = 0
        Private m_MemberID As Integer = 0
        Public ReadOnly Property OrderID() As Long
            Get
                ' OrderID and MemberID come from the records the table was built with; a table
                ' built without them (all rows) keeps the values read from each row.
                If DirectCast(Me.Table, CRuleStoredValHistoryTbl).SalesOrderHeaderRecord Is Nothing Then Return m_OrderID
                ' When the table is scoped, every record reports the table's order, whatever value
                ' the row holds.
                Return DirectCast(Me.Table, CRuleStoredValHistoryTbl).SalesOrderHeaderRecord.OrderID
            End Get
        End Property
        Public ReadOnly Property MemberID() As Integer
            Get
                ' MemberID checks only the member record, independently of OrderID. A table with a
                ' member but no order therefore mixes the scoped MemberID with the OrderID read
                ' from the row.
                If Me.MemberRecord Is Nothing Then Return m_MemberID
                Return Me.MemberRecord.MemberID
            End Get
        End Property
        Public ReadOnly Property MemberRecord() As CMemberTbl.CMemberRecord
            Get
                Return DirectCast(Me.Table, CRuleStoredValHistoryTbl).MemberRecord
            End Get
        End Property

        Public Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase)
            MyBase.New(oTable)
        End Sub
        ''' <summary>
        ''' Only the seven rule terms are copied. RuleStoreID, ShopID, StoreTime, GaveCount and
        ''' Completed stay as they were, and the caller or GenerateValuesForNewRecord sets them.
        ''' </summary>
        Public Sub CopyRuleFrom(ByVal oMemberGradeStoreValueRuleRecord As CMemberGradeStoreValueRuleTbl.CMemberGradeStoreValueRuleRecord)
            With oMemberGradeStoreValueRuleRecord
                Me.StoredValueAmount = .StoredValueAmount
                Me.FirstGiveAmount = .FirstGiveAmount
                Me.FirstGiveScoreQty = .FirstGiveScoreQty
                Me.FirstGiveSysScoreQty = .FirstGiveSysScoreQty
                Me.SeperateDays = .SeperateDays
                Me.GiveAmountEveryTime = .GiveAmountEveryTime
                Me.GiveTotalCount = .GiveTotalCount
            End With
        End Sub

        ''' <summary>
        ''' When bRecordToField is True, values go from the record to the fields before saving.
        ''' OrderID and MemberID are written through the properties, so a scoped table stamps its
        ''' own member and order onto every row it saves.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Me.Table.Fields

                If bRecordToField Then
                    .Item("OrderID").Value = Me.OrderID
                    .Item("MemberID").Value = Me.MemberID
                    .Item("RuleStoreID").Value = Me.RuleStoreID
                    .Item("ShopID").Value = Me.ShopID
                    .Item("Completed").Value = Me.Completed
                    .Item("StoreTime").Value = Me.StoreTime
                    .Item("StoredValueAmount").Value = Me.StoredValueAmount
                    .Item("FirstGiveAmount").Value = Me.FirstGiveAmount
                    .Item("FirstGiveScoreQty").Value = Me.FirstGiveScoreQty
                    .Item("FirstGiveSysScoreQty").Value = Me.FirstGiveSysScoreQty
                    .Item("SeperateDays").Value = Me.SeperateDays
                    .Item("GiveAmountEveryTime").Value = Me.GiveAmountEveryTime
                    .Item("GiveTotalCount").Value = Me.GiveTotalCount
                    .Item("StoreWorkerNo").Value = Me.StoreWorkerNo
                    .Item("GaveCount").Value = Me.GaveCount
                    .Item("Ignored").Value = Me.Ignored
                Else
                    ' OrderID and MemberID are kept for tables built without a member and order.
                    Me.m_OrderID = .Item("OrderID").Value
                    Me.m_MemberID = .Item("MemberID").Value
                    Me.RuleStoreID = .Item("RuleStoreID").Value
                    Me.ShopID = .Item("ShopID").Value
                    Me.Completed = .Item("Completed").Value
                    Me.StoreTime = .Item("StoreTime").Value
                    Me.StoredValueAmount = .Item("StoredValueAmount").Value
                    Me.FirstGiveAmount = .Item("FirstGiveAmount").Value
                    Me.FirstGiveScoreQty = .Item("FirstGiveScoreQty").Value
                    Me.FirstGiveSysScoreQty = .Item("FirstGiveSysScoreQty").Value
                    Me.SeperateDays = .Item("SeperateDays").Value
                    Me.GiveAmountEveryTime = .Item("GiveAmountEveryTime").Value
                    Me.GiveTotalCount = .Item("GiveTotalCount").Value
                    Me.StoreWorkerNo = .Item("StoreWorkerNo").Value
                    Me.GaveCount = .Item("GaveCount").Value
                    Me.Ignored = .Item("Ignored").Value
                End If

            End With
        End Sub

        Public Sub CheckIfCompleted()
            ' GaveCount is an Integer compared with the Single GiveTotalCount. For example, with 3
            ' gifts in total, GaveCount 2 gives 0 and GaveCount 3 gives 1. With a total of 0, the
            ' record is completed straight away.
            If Me.GaveCount >= Me.GiveTotalCount Then
                Me.Completed = 1
            Else
                Me.Completed = 0
            End If
        End Sub

        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' A RuleStoreID already set by the caller is kept. Only a value below 1 is replaced
            ' from GetMaxIDExtend on the RuleStoreID column.
            If Me.RuleStoreID < 1 Then
                Me.RuleStoreID = Me.Table.GetMaxIDExtend("RuleStoreID")
            End If
            ' StoreTime and ShopID are always overwritten for a new record. ShopID is taken from
            ' the current user's OpShopID.
            Me.StoreTime = Now()
            With DirectCast(Me.App, TVIPCardApplicationLib).CurrentUser
                Me.ShopID = .OpShopID
            End With
        End Sub

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub

        Public Overrides Function PutToRecycle() As Boolean
            ' The record's values are pushed into the fields first, so the key fields hold this
            ' record's values when the where segment is built from them.
            SetValuesToFields()
            If CanDelete() Then
                Dim sSql As String
                With Me.Table
                    Dim sModifyDate As String = DB.AddC(CStr(Now))
                    ' The row is kept, with DeleteFlag set to 1 and Modify_Date set to the current
                    ' time as a quoted string. Success means the DB reported no errors. When
                    ' CanDelete fails, nothing is run and False is returned.
                    sSql = .DB.UpdateHead & " " & .TableName & " set DeleteFlag=1,Modify_Date=" & sModifyDate & ValidatedWhere(Me.Table.GetWhereSegment(""))
                    .DB.ExecSql(sSql)
                    Return .DB.Errors.Count < 1
                End With
            End If
            Return False
        End Function

    End Class

End Class


End Namespace
