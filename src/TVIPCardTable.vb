' Base table for data owned by one registered shop. It scopes nearly every SQL statement it builds
' to the current RegisterID and hides soft-deleted rows. The constructor adds the shared
' RegisterID, DeleteFlag, insert/modify time and OpUserID columns. Reads filter on DeleteFlag=0,
' and the recycle grid reads DeleteFlag=1. EmptyTable, DeleteByDateRange and BackupAndDelete do
' nothing and return False unless RegisterID is positive. ChangeRegisterID overrides the owner
' taken from App, and every later statement uses the new value. Existence checks, max-ID queries,
' bulk empty/recycle statements and synchronization loads all build their conditions from the same
' RegisterID.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports lbDataAccessHelper.lbnDB

Public MustInherit Class TVIPCardTable
    Inherits TTableBase
    ''' <summary>
    ''' -1 means "not set": the RegisterID property then falls back to App.RegisterID. Any value of
    ''' 0 or more set through ChangeRegisterID takes over.
    ''' </summary>
    Private m_RegisterID% = -1
    Public BindingGrid As Object = Nothing
    Public MustOverride Overrides Function NewTable() As TTableBase
    Protected MustOverride Overrides Function OnNewRecord() As TRecordBase
    Public Sub ChangeRegisterID(ByVal nRegisterID As Integer)
        m_RegisterID = nRegisterID
    End Sub
    Public ReadOnly Property RegisterID() As Integer
        Get
            ' A negative override, such as the initial -1, yields the application's owner, so
            ' calling ChangeRegisterID(-1) restores the default.
            If (m_RegisterID < 0) Then
                Return App.RegisterID
            End If
            Return m_RegisterID
        End Get
    End Property
    Public ReadOnly Property ShopOwnerUserID() As Integer
        Get
            Return App.ShopOwnerUserID
        End Get
    End Property
    Public Shadows ReadOnly Property App() As TCommonApplicationLib
        Get
            Return CType(m_App, TCommonApplicationLib)
        End Get
    End Property
    '清空当前商家的所有记录,RegisterID 对所有表均为必须字段
    Public Overrides Function EmptyTable() As Boolean
        ' A zero or negative owner returns False without issuing any SQL, which keeps an unset
        ' owner from matching other shops' rows.
        If RegisterID > 0 Then
            Dim sSQL$
            Dim sWhere$ = ValidatedWhere(OnGetWhereSegment_DeleteAll())
            sSQL = DB.DeleteHead & " " & TableName & " " & sWhere
            ActionDB.NonQuery(sSQL, CommandType.Text, Nothing)
            Return DB.Errors.Count() < 1
        End If
        Return False
    End Function
    ''' <summary>
    ''' Unlike EmptyTable, this uses the literal RegisterID condition rather than the overridable
    ''' OnGetWhereSegment_DeleteAll.
    ''' </summary>
    Public Function EmptyByRegisterID() As Boolean
        If (RegisterID > 0) Then
            Dim sSQL$
            Dim sWhere$ = ValidatedWhere("RegisterID=" & RegisterID)
            sSQL = DB.DeleteHead & " " & TableName & " " & sWhere
            ActionDB.NonQuery(sSQL, CommandType.Text, Nothing)
            Return DB.Errors.Count() < 1
        End If
        Return False
    End Function

    '删除某日期范围内创建的当前商家的所有记录,RegisterID 对所有表均为必须字段
    Public Overridable Function DeleteByDateRange(ByVal dStartDate As Date, ByVal dEndDate As Date) As Boolean
        ' Runs only when the table has a Modify_Date field. The range itself filters Insert_Date
        ' and is ANDed with the owner condition from OnGetWhereSegment_DeleteAll.
        If RegisterID > 0 AndAlso Fields.ContainsKey("Modify_Date") Then
            Dim sSQL$, sRangeSQL$, sWhere$
            sRangeSQL = "(Insert_Date between " & DB.AddC(dStartDate) & _
            " and " & DB.AddC(dEndDate) & ")"
            sRangeSQL = MergeWhere_And(OnGetWhereSegment_DeleteAll(), sRangeSQL)
            sWhere = ValidatedWhere(sRangeSQL)
            sSQL = DB.DeleteHead & " " & TableName & " " & sWhere
            ActionDB.NonQuery(sSQL, CommandType.Text, Nothing)
            Return DB.Errors.Count() < 1
        End If
        Return False
    End Function
    '备份符合日期范围的记录，然后删除实际表中相应的记录
    Public Overridable Function BackupAndDelete(ByVal dStartDate As Date, ByVal dEndDate As Date) As Boolean
        If RegisterID > 0 AndAlso Fields.ContainsKey("Modify_Date") Then
            ' For example, Sales_SalesOrderHeader is backed up into Sales_SalesOrderHeader_HIS.
            ' The copy uses insert ... select *, so the history table needs the same column
            ' layout.
            Dim TableName_His$ = TableName & "_HIS"
            Dim sSQL$, sRangeOrDeleteSQL$, sWhereDelete$
            sRangeOrDeleteSQL = "(Modify_Date between " & DB.AddC(dStartDate) & _
            " and " & DB.AddC(dEndDate) & ")"
            sRangeOrDeleteSQL = MergeWhere_And(OnGetWhereSegment_DeleteAll(), sRangeOrDeleteSQL)
            sWhereDelete = ValidatedWhere(sRangeOrDeleteSQL)
            ' The backup and the delete share the same where clause, so both touch exactly the
            ' rows in the owner's Modify_Date range.
            sSQL = DB.InsertHead & " " & TableName_His & " " & DB.SelectHead & " * from " & TableName & " " & sWhereDelete
            DB.NonQuery(sSQL, CommandType.Text, Nothing)
            If DB.Errors.Count() > 0 Then
                Return False
            End If
            sSQL = DB.DeleteHead & " " & TableName & " " & sWhereDelete
            DB.NonQuery(sSQL, CommandType.Text, Nothing)
            ' The delete runs only if the copy raised no error; errors from the delete are checked here.
            Return DB.Errors.Count() < 1
        End If
        Return False
    End Function
    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
        Return True
    End Function
    Public Overrides Function GetMaxIDExtend(ByVal sFieldName As String) As Long
        ' New IDs come from the shared ID generator keyed by table and field name.
        Return CIDGeneratorTbl.gGenerateID(App, TableName, sFieldName)
    End Function
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim sFdPrefix$ = FdPrefix
        ' With FdPrefix "a." and RegisterID 5 this gives "a.RegisterID=5 and a.DeleteFlag=0". When
        ' a date range limit is on, a between condition on the table's partition date field is
        ' appended.
        Dim sSql$ = sFdPrefix & "RegisterID=" & RegisterID & " and " & sFdPrefix & "DeleteFlag=0"
        If m_HasDateRangeLtd Then
            sSql &= " and (" & sFdPrefix & GetPartitionDateFdName() & _
            " between " & DB.AddC(m_RgStartDate) & " and " & _
            DB.AddC(m_RgEndDate) & ")"
        End If
        Return sSql
    End Function
    Public Function GetPartitionDateFdName() As String
        ' Picks the column that date-range limits apply to: OrderDate for order headers,
        ' StoredDate for the two stored-value histories, and Insert_Date for everything else.
        Select Case TableName
            Case "Sales_SalesOrderHeader"
                Return "OrderDate"
            Case "Human_EmployeeStoredValHistory"
                Return "StoredDate"
            Case "Sales_MemberStoredValHistory"
                Return "StoredDate"
            Case "Sales_SalesOrderDetail"
                Return "Insert_Date"
            Case Else
                Return "Insert_Date"
        End Select
    End Function
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String)
        MyBase.New(oApp, sTableName)
        With Fields
            Dim oFd As TField
            ' RegisterID is part of the primary key and is kept out of the grid and the editor.
            ' DeleteFlag and OpUserID are hidden the same way until EnVisibleOpUserID shows the
            ' operator column.
            oFd = .AddNumericField("RegisterID", "注册编号", MyNumericDataType.[Integer], 0, 0)
            With oFd
                .IsPrimaryKey = True
                .ShowInGrid = False
                .Hidden = True
            End With
            oFd = .AddNumericField("DeleteFlag", "删除标记", MyNumericDataType.[Integer], 0, 0)
            With oFd
                .ShowInGrid = False
                .Hidden = True
            End With
            AddInsertModifyTimeFds()
            oFd = .AddNumericField("OpUserID", "操作员", MyNumericDataType.[Integer], 0, 0)
            With oFd
                .ShowInGrid = False
                .Hidden = True
            End With
        End With
    End Sub
    Public Sub EnVisibleOpUserID()
        If Fields.ContainsKey("OpUserID") Then
            With Fields.Item("OpUserID")
                .ShowInGrid = True
                .Hidden = False
            End With
        End If
    End Sub
    Public Overrides Function OnGetMaxIDSql(ByVal sID_Field As String) As String
        Dim sSql$
        ' The maximum is taken only over the current owner's rows, so IDs produced this way count
        ' per RegisterID.
        sSql = DB.SelectHead & " max(" & sID_Field & ") from " & TableName & " where RegisterID=" & RegisterID
        Return sSql
    End Function
    Public Overridable Function GetRecycleWhereSql() As String
        Dim sFdPrefix$ = FdPrefix
        Dim sSql$ = sFdPrefix & "RegisterID=" & RegisterID & " and " & sFdPrefix & "DeleteFlag=1"
        Return sSql
    End Function
    ''' <summary>
    ''' The recycle grid lists the modification time, plus the operator when the table has an
    ''' OpUserID column.
    ''' </summary>
    Public Overridable Function GetRecycleFieldList() As String
        If Fields.ContainsKey("OpUserID") Then
            Return FdPrefix & "Modify_Date," & FdPrefix & "OpUserID"
        Else
            Return FdPrefix & "Modify_Date"
        End If
    End Function
    Public Overridable Sub FillGridRecycle(ByVal oGrid As Object)
        ' Recycled rows are shown newest first, using the same joins as normal reads but filtered
        ' to DeleteFlag=1.
        Dim sFrom$ = ValidatedFrom(OnGetConnectSegment)
        Dim sSQL = DB.SelectHead & GetRecycleFieldList() & " " & vbCrLf & " " & sFrom & _
            vbCrLf & ValidatedWhere(GetRecycleWhereSql) & vbCrLf & ValidatedOrderBy(FdPrefix & "Modify_Date desc")
        Dim dt As DataTable = DB.GetDataTable(sSQL)
        FillGrid(oGrid, dt)
    End Sub
    Public Overrides Function OnInUsingSql(ByVal sField As String, ByVal vFieldValue As Object) As String
        ' An unknown field name yields an empty string instead of a query.
        If Not Fields.ContainsKey(sField) Then
            Return ""
        End If
        With Fields(sField)
            ' The value is assigned to the field first so that AddCValue formats it by that
            ' field's own type when the condition is built.
            .Value = vFieldValue
            Dim sCondition$
            Dim sSQL$
            sCondition = "RegisterID=" & RegisterID & " and " & .Name & " = " & .AddCValue()
            sSQL = ActionDB.SelectHead & " " & DB.TopKeyWords(1) & " * from " & TableName & " where " & sCondition
            Return sSQL
        End With
    End Function
    Public Overrides Function OnGetFieldList(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        Dim sFdList$
        Dim sRerFd$
        ' The list is cached in m_OldFieldList. Once it is non-empty it is returned as is, and the
        ' field loop runs again only while the cache is empty.
        If (Len(m_OldFieldList) > 0) Then
            Return m_OldFieldList
        End If
        sFdList = ""
        sRerFd = ""
        With oFields
            Dim I%
            For I = 0 To .UBound
                With .Item(I)
                    sRerFd = ""
                    If .IsTableField() Then
                        Select Case .MyDataCategory
                            Case MyDataCategory.Image32K, MyDataCategory.ImageUnLimited
                                ' Image columns are selected only when AllowLoadBigData is set;
                                ' otherwise they are left out of the list.
                                sRerFd = IIf(AllowLoadBigData, .GetSelectRef(sTableAlias), "")
                            Case Else
                                sRerFd = .GetSelectRef(sTableAlias)
                        End Select
                    Else
                        Select Case .FieldCategory
                            ' Fields from related type tables 1 to 5 are read through the aliases
                            ' b to f. Expand-merge fields add nothing to the select list.
                            Case lbeFieldCategory.RelatedFromTypeTable1
                                sRerFd = .GetSelectRef("b")
                            Case lbeFieldCategory.RelatedFromTypeTable2
                                sRerFd = .GetSelectRef("c")
                            Case lbeFieldCategory.RelatedFromTypeTable3
                                sRerFd = .GetSelectRef("d")
                            Case lbeFieldCategory.RelatedFromTypeTable4
                                sRerFd = .GetSelectRef("e")
                            Case lbeFieldCategory.RelatedFromTypeTable5
                                sRerFd = .GetSelectRef("f")
                            Case lbeFieldCategory.IsInTable
                                sRerFd = .GetSelectRef(sTableAlias)
                            Case lbeFieldCategory.ExpandMergeDisplay
                                sRerFd = ""
                            Case lbeFieldCategory.ExpandMergeEdit
                                sRerFd = ""
                        End Select
                    End If
                    ' Non-empty references are joined with commas; for example, "a.ID" and
                    ' "a.Name" become "a.ID,a.Name".
                    If Len(sRerFd) > 0 Then
                        If Len(sFdList) < 1 Then
                            sFdList = sRerFd
                        Else
                            sFdList &= "," & sRerFd
                        End If
                    End If
                End With
            Next
        End With
        m_OldFieldList = sFdList
        Return sFdList
    End Function

    Public Overrides Function GetMustSelectedFieldList() As String
        Return "RegisterID"
    End Function
    Public Overrides Function OnGetWhereSegment_DeleteAll() As String
        Dim sWhere$ = FdPrefix & "RegisterID=" & RegisterID
        Return sWhere
    End Function

    Public Overrides Function Exists(ByVal sConditionNoWhere As String) As Boolean
        Dim sSQL$, sWhere$
        sSQL = ""
        sWhere = ""
        ' If the condition mentions RegisterID anywhere (case-insensitive), it is used unchanged.
        ' Otherwise the owner is prepended: "Code='A'" with RegisterID 5 becomes "RegisterID=5 and
        ' Code='A'". Providers other than Access and SqlServer always return False.
        If InStr(sConditionNoWhere, "RegisterID", CompareMethod.Text) > 0 Then
            sWhere = sConditionNoWhere
        Else
            sWhere = "RegisterID=" & RegisterID & " and " & sConditionNoWhere
        End If
        Select Case DB.ProviderType
            Case lbeProviderType.Access
                sSQL = "select * from " & TableName & " " & ValidatedWhere(sWhere) & vbCrLf & "rows 1 to 1"
                Return ActionDB.CheckExist(sSQL)
            Case lbeProviderType.SqlServer
                sSQL = "select top 1 RegisterID from " & TableName & " " & ValidatedWhere(sWhere)
                Return ActionDB.CheckExist(sSQL)
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Works like Exists, but takes the application and table name directly, so no table object is
    ''' needed.
    ''' </summary>
    Public Shared Function gExists(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String, ByVal sConditionNoWhere As String) As Boolean
        Dim sSQL$, sWhere$
        sSQL = ""
        sWhere = ""
        If InStr(sConditionNoWhere, "RegisterID", CompareMethod.Text) > 0 Then
            sWhere = sConditionNoWhere
        Else
            sWhere = "RegisterID=" & oApp.RegisterID & " and " & sConditionNoWhere
        End If
        Select Case oApp.DB.ProviderType
            Case lbeProviderType.Access
                sSQL = "select * from " & sTableName & " " & ValidatedWhere(sWhere) & vbCrLf & "rows 1 to 1"
                Return oApp.DB.CheckExist(sSQL)
            Case lbeProviderType.SqlServer
                sSQL = "select top 1 RegisterID from " & sTableName & " " & ValidatedWhere(sWhere)
                Return oApp.DB.CheckExist(sSQL)
            Case Else
                Return False
        End Select
    End Function
    Public Sub EmptyByOwner()
        Dim sSQL$
        ' Success raises an EmptyTable notification so other parts of the application can react to
        ' the bulk delete.
        sSQL = OnEmptyByOwnerSQL(App)
        DB.ExecSql(sSQL)
        If (DB.Errors.Count() < 1) Then
            Dim e As New CRecordSubmittedArgs(Me, lbeExpandEditStatus.EmptyTable)
            App.OnRecordSubmitted(Me, e)
        End If

    End Sub
    Public Sub PutToRecycleByOwner()
        Dim sSQL$
        sSQL = OnPutToRecycleByOwnerSQL(App)
        DB.ExecSql(sSQL)
        If Not DB.HasError() Then
            Dim e As New CRecordSubmittedArgs(Me, lbeExpandEditStatus.PutAllToRecycle)
            App.OnRecordSubmitted(Me, e)
        End If

    End Sub
    Public Overridable Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
        Dim sSQL$ = oApp.DB.DeleteHead & TableName & " where RegisterID=" & RegisterID
        Return sSQL
    End Function
    Public Overridable Function OnPutToRecycleByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
        Dim sSQL$ = ""
        Dim sSQLDelByCompany$ = OnEmptyByOwnerSQL(oApp)
        Dim sWhere$ = RightString(sSQLDelByCompany, "where ")
        ' The owner condition from OnEmptyByOwnerSQL is reused, so an override there also scopes
        ' the recycle update. Rows whose DeleteFlag is already 1 are left out of the update.
        sWhere &= " and DeleteFlag<>1"
        sSQL = oApp.DB.UpdateHead & TableName & " set DeleteFlag=1 " & ValidatedWhere(sWhere)
        Return sSQL
    End Function
    Public Overridable Sub LoadSynchronizeRecords(ByVal oApp As TCommonApplicationLib, _
        ByVal dStartDate As Date, ByVal dEndDate As Date)
        Dim sSql$ = "select * from " & TableName
        Dim sWhere$ = ""
        Dim sTimeRagneSql$
        ' Pushes the inclusive upper bound forward by one second; an end of 12:00:00 becomes
        ' 12:00:01.
        dEndDate = DateAdd(DateInterval.Second, 1, dEndDate)
        sTimeRagneSql = "(LastEditDate between " & oApp.DB.AddC(dStartDate) & " and " & oApp.DB.AddC(dEndDate) & ")"
        ' The owner filter is applied only when the table has a RegisterID field; otherwise only
        ' the LastEditDate range filters.
        If Fields.ContainsKey("RegisterID") Then
            sWhere = "RegisterID=" & RegisterID & " and " & sTimeRagneSql
        Else
            sWhere = sTimeRagneSql
        End If
        sSql &= vbCrLf & " " & ValidatedWhere(sWhere) & " order by LastEditDate"
        Dim dt As DataTable = oApp.DB.GetDataTable(sSql)
        ' Existing rows are discarded and replaced by the loaded rows, ordered by LastEditDate.
        Rows.Clear()
        Rows.LoadFromTable(dt)
    End Sub
End Class
