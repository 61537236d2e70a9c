' Replacement of the maker's framework (lbDataAccessHelper), written from the library's callers.
' A table: its fields (schema plus one shared row buffer), its loaded rows and the SQL built from them.
Imports lbDataAccessHelper.lbnUtilities

Namespace lbDataAccessHelper.lbnDataAccess

    Public MustInherit Class TTableBase
        Implements IEnquiryNavigate

        Protected m_App As TApplicationBase
        ''' <summary>Select-list cache of subclasses; reset whenever the fields or the alias change.</summary>
        Protected m_OldFieldList As String = ""
        Protected m_HasDateRangeLtd As Boolean = False
        Protected m_RgStartDate As Date
        Protected m_RgEndDate As Date
        Private m_TableName As String
        Private m_TableAlias As String = ""
        Private m_Fields As TFieldList
        Private m_Rows As TRecordList
        Private ReadOnly m_UniqueConstraints As New MyListBase(Of CUniqueConstraint)
        Private ReadOnly m_GridOpArgs As New CGridOpArgs
        Public TableText As String = ""
        ''' <summary>Extra condition ANDed into the select-all filter.</summary>
        Public UserFilterWhere As String = ""
        ''' <summary>Include image columns in the select list.</summary>
        Public AllowLoadBigData As Boolean = False

        Public Sub New(ByVal oApp As TApplicationBase, ByVal sTableName As String)
            m_App = oApp
            m_TableName = sTableName
            m_Fields = New TFieldList(Me)
            m_Rows = New TRecordList(Me)
        End Sub

        Public ReadOnly Property App() As TApplicationBase
            Get
                Return m_App
            End Get
        End Property
        Public ReadOnly Property DB() As lbnDB.lbcDBBase
            Get
                Return m_App.DB
            End Get
        End Property
        ''' <summary>The connection reads go through.</summary>
        Public ReadOnly Property SelectDB() As lbnDB.lbcDBBase
            Get
                Return DB
            End Get
        End Property
        ''' <summary>The connection writes go through.</summary>
        Public ReadOnly Property ActionDB() As lbnDB.lbcDBBase
            Get
                Return DB
            End Get
        End Property
        Public ReadOnly Property TableName() As String
            Get
                Return m_TableName
            End Get
        End Property
        ''' <summary>Alias of the main table in selects ("" or "a").</summary>
        Public Property TableAlias() As String
            Get
                Return m_TableAlias
            End Get
            Set(ByVal s As String)
                If s <> m_TableAlias Then OnFieldsChanged()
                m_TableAlias = s
            End Set
        End Property
        Public ReadOnly Property FdPrefix() As String
            Get
                Return If(Len(m_TableAlias) > 0, m_TableAlias & ".", "")
            End Get
        End Property
        Public ReadOnly Property Fields() As TFieldList
            Get
                Return m_Fields
            End Get
        End Property
        Public ReadOnly Property Rows() As TRecordList
            Get
                Return m_Rows
            End Get
        End Property
        Public ReadOnly Property MainTable() As TTableBase Implements IEnquiryNavigate.MainTable
            Get
                Return Me
            End Get
        End Property
        Public ReadOnly Property UniqueConstraints() As MyListBase(Of CUniqueConstraint)
            Get
                Return m_UniqueConstraints
            End Get
        End Property
        Public ReadOnly Property GridOpArgs() As CGridOpArgs
            Get
                Return m_GridOpArgs
            End Get
        End Property
        ''' <summary>Numeric id of the table (expand tables return their Sys_Table id).</summary>
        Public Overridable ReadOnly Property TableID() As Integer
            Get
                Return 0
            End Get
        End Property
        Friend Sub OnFieldsChanged()
            m_OldFieldList = ""
        End Sub
        Public Overridable Sub AddDateRangeLtd(ByVal bHasDateRangeLtd As Boolean, ByVal dRgStartDate As Date, ByVal dRgEndDate As Date)
            m_HasDateRangeLtd = bHasDateRangeLtd
            m_RgStartDate = dRgStartDate
            m_RgEndDate = dRgEndDate
        End Sub
        ''' <summary>Adds the stamp columns Insert_Date and Modify_Date, hidden.</summary>
        Protected Sub AddInsertModifyTimeFds()
            For Each s As String() In {New String() {"Insert_Date", "创建时间"}, New String() {"Modify_Date", "修改时间"}}
                With m_Fields.AddDateTimeField(s(0), s(1), False)
                    .Hidden = True
                    .ShowInGrid = False
                    .TextFormat = "yyyy-MM-dd HH:mm"
                End With
            Next
        End Sub

        '--- factories
        Public MustOverride Function NewTable() As TTableBase
        Protected MustOverride Function OnNewRecord() As TRecordBase
        ''' <summary>A new record in the given state; it is not added to Rows.</summary>
        Public Function NewRecord(Optional ByVal eState As lbeRecordState = lbeRecordState.Added) As TRecordBase
            Dim oRec As TRecordBase = OnNewRecord()
            If oRec IsNot Nothing Then oRec.m_State = eState
            Return oRec
        End Function
        ''' <summary>Grid add/modify callback; the base generates nothing.</summary>
        Public Overridable Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
            Return False
        End Function
        ''' <summary>Called by a record's submit after its values are in Fields, before any SQL.</summary>
        Public Overridable Sub OnBoforeSubmit(ByVal oRecord As TRecordBase)
        End Sub

        '--- SQL segment helpers
        Public Shared Function ValidatedWhere(ByVal sWhere As String) As String
            Return mdlSqlSegments.ValidatedWhere(sWhere)
        End Function
        Public Shared Function ValidatedOrderBy(ByVal sOrderBy As String) As String
            Return mdlSqlSegments.ValidatedOrderBy(sOrderBy)
        End Function
        Public Shared Function ValidatedFrom(ByVal sFrom As String) As String
            Return mdlSqlSegments.ValidatedFrom(sFrom)
        End Function
        Public Shared Function MergeWhere_And(ByVal sWhere1 As String, ByVal sWhere2 As String) As String
            Return mdlSqlSegments.MergeWhere_And(sWhere1, sWhere2)
        End Function
        Public Shared Function MergeWhere_Or(ByVal sWhere1 As String, ByVal sWhere2 As String) As String
            Return mdlSqlSegments.MergeWhere_Or(sWhere1, sWhere2)
        End Function

        '--- select all
        ''' <summary>FROM body: the main table with its alias, or the whole join.</summary>
        Public Overridable Function OnGetConnectSegment() As String
            Return Trim(TableName & " " & TableAlias)
        End Function
        Public Overridable Function OnGetFieldList(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
            Return OnGetFieldList(oFields, lbeFieldGetOption.All, sTableAlias)
        End Function
        ''' <summary>Every selectable field: stored ones with the alias, joined ones with b..f, formulas as written.</summary>
        Public Function OnGetFieldList(ByVal oFields As TFieldList, ByVal eOption As lbeFieldGetOption, ByVal sTableAlias As String) As String
            Dim oList As New List(Of String)
            For i As Integer = 0 To oFields.UBound
                Dim s As String = GetFieldSelectRef(oFields(i), sTableAlias)
                If Len(s) > 0 Then oList.Add(s)
            Next
            Return String.Join(",", oList)
        End Function
        Private Function GetFieldSelectRef(ByVal oFld As TField, ByVal sTableAlias As String) As String
            If oFld.IsTableField() Then
                If oFld.IsImage() AndAlso Not AllowLoadBigData Then Return ""
                Return oFld.GetSelectRef(sTableAlias)
            End If
            Select Case oFld.FieldCategory
                Case lbeFieldCategory.RelatedFromTypeTable1 To lbeFieldCategory.RelatedFromTypeTable5
                    Return oFld.GetSelectRef(Chr(AscW("b"c) + oFld.FieldCategory - lbeFieldCategory.RelatedFromTypeTable1))
                Case lbeFieldCategory.IsInTable, lbeFieldCategory.NotVisible
                    Return oFld.GetSelectRef(sTableAlias)
                Case lbeFieldCategory.JustLink
                    Return oFld.GetSelectRef("")
            End Select
            Return ""
        End Function
        Public Function GetFieldList(ByVal sTableAlias As String) As String
            Return OnGetFieldList(Fields, sTableAlias)
        End Function
        ''' <summary>Columns a partial select list always needs.</summary>
        Public Overridable Function GetMustSelectedFieldList() As String
            Return ""
        End Function
        ''' <summary>The table's own select-all filter, without "where".</summary>
        Public Overridable Function OnGetWhereSegment_SelectAll() As String
            Return ""
        End Function
        Public Function GetWhereSegment_SelectAll() As String
            Return MergeWhere_And(OnGetWhereSegment_SelectAll(), UserFilterWhere)
        End Function
        ''' <summary>Filter of EmptyTable, without "where".</summary>
        Public Overridable Function OnGetWhereSegment_DeleteAll() As String
            Return ""
        End Function
        ''' <summary>Bare order-by list, or "".</summary>
        Protected Overridable Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
            Return ""
        End Function
        Protected Function OnGetOrderBySegment(ByVal sTableAlias As String) As String
            Return OnGetOrderBySegment(Fields, sTableAlias)
        End Function
        Public Overridable Function GetSelectAllSql() As String
            Return GetSelectAllSql(Fields)
        End Function
        Public Overridable Function GetSelectAllSql(ByVal oFields As TFieldList) As String
            ' The connect hook runs first: some set TableAlias there, which the other hooks use.
            Dim sFrom As String = OnGetConnectSegment()
            Return pSelectSql(OnGetFieldList(oFields, TableAlias), sFrom, oFields)
        End Function
        ''' <summary>The select-all with a literal column list; the must-selected columns are added.</summary>
        Public Function GetSelectAllSql(ByVal sFieldList As String) As String
            Dim sFrom As String = OnGetConnectSegment()
            Dim oHave As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each s As String In Split(sFieldList, ",")
                s = Trim(s)
                Dim n As Integer = InStrRev(s, " as ", -1, CompareMethod.Text)
                If n > 0 Then s = Mid(s, n + 4)
                oHave.Add(Trim(Mid(s, InStrRev(s, ".") + 1)))
            Next
            For Each s As String In Split(GetMustSelectedFieldList(), ",")
                s = Trim(s)
                If Len(s) > 0 AndAlso Not oHave.Contains(s) Then sFieldList &= "," & FdPrefix & s
            Next
            Return pSelectSql(sFieldList, sFrom, Fields)
        End Function
        Private Function pSelectSql(ByVal sFields As String, ByVal sFrom As String, ByVal oFields As TFieldList) As String
            Dim sWhere As String = GetWhereSegment_SelectAll()
            Dim sOrder As String = OnGetOrderBySegment(oFields, TableAlias)
            Return DB.SelectHead & sFields & ValidatedFrom(sFrom) & vbCrLf & ValidatedWhere(sWhere) & vbCrLf & ValidatedOrderBy(sOrder)
        End Function
        ''' <summary>Loads the select-all into Rows (replacing them); returns the row count.</summary>
        Public Function LoadFromTable() As Integer
            Rows.LoadFromTable(SelectDB.GetDataTable(GetSelectAllSql()))
            Return Rows.Count()
        End Function
        Public Overridable Function GetEnquiryRecordCount() As Long
            Dim sSql As String = DB.SelectHead & "count(*)" & ValidatedFrom(OnGetConnectSegment()) & ValidatedWhere(GetWhereSegment_SelectAll())
            Return pFirstCellAsLong(SelectDB.GetDataTable(sSql))
        End Function
        Private Shared Function pFirstCellAsLong(ByVal dt As DataTable) As Long
            If dt Is Nothing OrElse dt.Rows.Count < 1 OrElse dt.Columns.Count < 1 OrElse IsDBNull(dt.Rows(0)(0)) Then Return 0
            Return CLng(dt.Rows(0)(0))
        End Function

        ''' <summary>Runs a query of the subclass's own; an empty table when it fails.</summary>
        Protected Function OnExecSqlReturnDataTbl(ByVal sSql As String) As DataTable
            Return SelectDB.GetDataTable(sSql)
        End Function

        '--- grid
        Public Overridable Sub FillGrid(ByVal oGrid As Object, Optional ByVal bGetRecordCount As Boolean = True)
            Dim dt As DataTable = DB.GetDataTable(GetSelectAllSql())
            DB.DisplayErrorMsgIfExist()
            OnFillGrid(oGrid, dt)
        End Sub
        Public Sub FillGrid(ByVal oGrid As Object, ByVal dt As DataTable)
            OnFillGrid(oGrid, dt)
        End Sub
        ''' <summary>Hands the data to the host's grid service.</summary>
        Protected Overridable Sub OnFillGrid(ByVal oGrid As Object, ByVal dt As DataTable)
            If App.GridOP IsNot Nothing Then App.GridOP.FillGrid(oGrid, Me, dt)
        End Sub

        '--- key filter and row-level helpers
        ''' <summary>"pk1=v1 and pk2=v2" from the Fields buffer.</summary>
        Public Function GetWhereSegment(Optional ByVal sTableAlias As String = "") As String
            Dim sWhere As String = ""
            Dim sPrefix As String = If(Len(sTableAlias) > 0, sTableAlias & ".", "")
            For i As Integer = 0 To Fields.UBound
                With Fields(i)
                    If .IsPrimaryKey Then
                        sWhere &= If(Len(sWhere) > 0, " and ", "") & sPrefix & .Name & "=" & .AddCValue()
                    End If
                End With
            Next
            Return sWhere
        End Function
        ''' <summary>Deletes every row that OnGetWhereSegment_DeleteAll selects.</summary>
        Public Overridable Function EmptyTable() As Boolean
            ActionDB.NonQuery(DB.DeleteHead & TableName & ValidatedWhere(OnGetWhereSegment_DeleteAll()))
            Return DB.Errors.Count() < 1
        End Function
        Public Overridable Function Exists(ByVal sConditionNoWhere As String) As Boolean
            Return ActionDB.CheckExist(DB.SelectHead & DB.TopKeyWords(1) & " * from " & TableName & ValidatedWhere(sConditionNoWhere))
        End Function
        ''' <summary>True when some row still holds vValue in sField.</summary>
        Public Function InUsing(ByVal sField As String, ByVal vValue As Object) As Boolean
            Dim sSql As String = OnInUsingSql(sField, vValue)
            Return Len(sSql) > 0 AndAlso ActionDB.CheckExist(sSql)
        End Function
        Public Overridable Function OnInUsingSql(ByVal sField As String, ByVal vFieldValue As Object) As String
            Return DB.SelectHead & DB.TopKeyWords(1) & " * from " & TableName & " where " & sField & "=" & DB.AddC(vFieldValue)
        End Function
        ''' <summary>Largest value of a column or expression; 0 when there is none.</summary>
        Public Function GetMaxID(ByVal sFieldExpr As String) As Long
            Return pFirstCellAsLong(SelectDB.GetDataTable(OnGetMaxIDSql(sFieldExpr)))
        End Function
        Public Overridable Function OnGetMaxIDSql(ByVal sID_Field As String) As String
            Return DB.SelectHead & "max(" & sID_Field & ") from " & TableName
        End Function
        ''' <summary>A new ID, ready to use.</summary>
        Public Overridable Function GetMaxIDExtend(ByVal sFieldName As String) As Long
            Return GetMaxID(sFieldName) + 1
        End Function

        '--- IEnquiryNavigate: a table passed as an enquiry
        Private Function GetEnquiryWhereSegment() As String Implements IEnquiryNavigate.GetWhereSegment
            Return GetWhereSegment_SelectAll()
        End Function
        Public Function GetEnquiryField(ByVal sFieldName As String) As TFieldBase Implements IEnquiryNavigate.GetEnquiryField
            If Fields.ContainsKey(sFieldName) Then Return Fields(sFieldName)
            Return Nothing
        End Function
        Public Sub PickOutOverdueAndNewFields(ByVal oGridFields As TIntKeyValueList, ByRef oOverdue As TIntKeyValueList, ByRef oNew As TIntKeyValueList) Implements IEnquiryNavigate.PickOutOverdueAndNewFields
            PickOutFields(oGridFields, AddressOf Fields.ContainsKey, Enumerable.Range(0, Fields.Count()).Select(Function(i) Fields(i)), oOverdue, oNew)
        End Sub
        ''' <summary>
        ''' Compares a grid's saved columns with fields: oOverdue gets the names the fields no longer have,
        ''' oNew the shown fields the grid lacks (keys 1, 2, ...). Tables and enquiries share it.
        ''' </summary>
        Friend Shared Sub PickOutFields(ByVal oGridFields As TIntKeyValueList, ByVal oHas As Func(Of String, Boolean), ByVal oFields As IEnumerable(Of TField), ByRef oOverdue As TIntKeyValueList, ByRef oNew As TIntKeyValueList)
            oOverdue = New TIntKeyValueList()
            oNew = New TIntKeyValueList()
            Dim oInGrid As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For i As Integer = 0 To oGridFields.UBound
                Dim sName As String = oGridFields(i).Value
                oInGrid.Add(sName)
                If Not oHas(sName) Then oOverdue.Add(oOverdue.Count() + 1, sName)
            Next
            For Each oField As TField In oFields
                If oField.ShowInGrid AndAlso Not oInGrid.Contains(oField.Name) Then oNew.Add(oNew.Count() + 1, oField.Name)
            Next
        End Sub
        Public Sub AdjustFieldShowPosition(ByVal oPositions As TIntKeyValueList) Implements IEnquiryNavigate.AdjustFieldShowPosition
            Dim oSorted As New List(Of TKeyValue(Of Integer))(oPositions.Values)
            oSorted.Sort(Function(a, b) a.Key.CompareTo(b.Key))
            For Each o As TKeyValue(Of Integer) In oSorted
                If Fields.ContainsKey(o.Value) Then Fields.Insert(o.Value, Fields(o.Value), Math.Max(o.Key - 1, 0))
            Next
        End Sub
    End Class

End Namespace
