' Replacement of the maker's framework (lbDataAccessHelper), written from the library's callers.
' Enquiries: a SELECT over a main table (and the tables joined to it) built from overridable
' segments, narrowed by UserFilterWhere and navigated by the grid settings (IEnquiryNavigate).

Namespace lbDataAccessHelper.lbnDataAccess

    ''' <summary>
    ''' Ordered list of the fields an enquiry selects and shows (TEnquiry.EnquiryFields). Names are
    ''' matched without case.
    ''' </summary>
    Public Class TFieldRange
        Protected m_Items As New List(Of TField)

        Public Sub Clear()
            m_Items.Clear()
        End Sub

        Public Sub Add(ByVal oField As TField)
            m_Items.Add(oField)
        End Sub

        ''' <summary>Adds the named fields ("A,B,C") of oFields, in the order of the list.</summary>
        Public Sub AddRange(ByVal oFields As TFieldList, ByVal sNameList As String)
            For Each sName As String In Split(sNameList, ",")
                sName = Trim(sName)
                If Len(sName) > 0 Then Add(oFields(sName))
            Next
        End Sub

        ''' <summary>Adds the fields of oTable (alias already set) that the option selects.</summary>
        Public Sub AddFrom(ByVal oTable As TTableBase, ByVal eOption As lbeEnquiryFieldGetOption)
            For i As Integer = 0 To oTable.Fields.UBound
                If TakesField(oTable.Fields(i), eOption) Then Add(oTable.Fields(i))
            Next
        End Sub

        ''' <summary>
        ''' Option flags: none = every field; FieldGetSaveValue = stored columns; FieldGetChangeValue =
        ''' joined, formula and other unstored fields (both = every field); ShowGridField/Visible = only
        ''' fields shown in the grid. Detail adds no condition.
        ''' </summary>
        Private Shared Function TakesField(ByVal oField As TField, ByVal eOption As lbeEnquiryFieldGetOption) As Boolean
            Dim eKind As lbeEnquiryFieldGetOption = eOption And (lbeEnquiryFieldGetOption.FieldGetSaveValue Or lbeEnquiryFieldGetOption.FieldGetChangeValue)
            If eKind <> 0 Then
                If oField.IsTableField() Then
                    If (eKind And lbeEnquiryFieldGetOption.FieldGetSaveValue) = 0 Then Return False
                ElseIf (eKind And lbeEnquiryFieldGetOption.FieldGetChangeValue) = 0 Then
                    Return False
                End If
            End If
            If (eOption And lbeEnquiryFieldGetOption.ShowGridField) <> 0 AndAlso Not oField.ShowInGrid Then Return False
            Return True
        End Function

        Public Function ContainsKey(ByVal sName As String) As Boolean
            Return IndexOfKey(sName) >= 0
        End Function

        ''' <summary>0-based position of the field, -1 when absent.</summary>
        Public Function IndexOfKey(ByVal sName As String) As Integer
            For i As Integer = 0 To m_Items.Count - 1
                If String.Equals(m_Items(i).Name, sName, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>The field of that name, or Nothing.</summary>
        Public Function ItemByName(ByVal sName As String) As TField
            Dim n As Integer = IndexOfKey(sName)
            If n < 0 Then Return Nothing
            Return m_Items(n)
        End Function

        ''' <summary>
        ''' Comma list for a multi-table SELECT. Stored columns take their own table's alias, fields of
        ''' the related categories the fixed aliases b..f, formula fields their expression; unstored
        ''' fields inserted into a table (CardNo, MemberName ...) stay bare, since they live in a joined
        ''' table. Image columns only when their table allows big data; merged expand fields never.
        ''' </summary>
        Public Function GetSelectList() As String
            Dim sList As String = ""
            For Each oField As TField In m_Items
                Dim sRef As String = GetSelectRef(oField)
                If Len(sRef) > 0 Then sList &= IIf(Len(sList) > 0, ",", "") & sRef
            Next
            Return sList
        End Function

        Private Shared Function GetSelectRef(ByVal oField As TField) As String
            Select Case oField.FieldCategory
                Case lbeFieldCategory.ExpandMergeDisplay, lbeFieldCategory.ExpandMergeEdit
                    Return ""
                Case lbeFieldCategory.RelatedFromTypeTable1 To lbeFieldCategory.RelatedFromTypeTable5
                    Return oField.GetSelectRef(Mid("bcdef", oField.FieldCategory - lbeFieldCategory.RelatedFromTypeTable1 + 1, 1))
            End Select
            If Not oField.IsTableField() Then Return oField.GetSelectRef("")
            Select Case oField.MyDataCategory
                Case MyDataCategory.Image32K, MyDataCategory.ImageUnLimited
                    If Not oField.Table.AllowLoadBigData Then Return ""
            End Select
            Return oField.GetSelectRef(oField.Table.TableAlias)
        End Function

        ''' <summary>Moves the fields named in oPositions (key = 1-based position) to the front, in key order.</summary>
        Public Sub AdjustPositions(ByVal oPositions As TIntKeyValueList)
            Dim oOrder As New SortedList(Of Integer, String)
            For i As Integer = 0 To oPositions.UBound
                If Not oOrder.ContainsKey(oPositions(i).Key) Then oOrder.Add(oPositions(i).Key, oPositions(i).Value)
            Next
            Dim oNew As New List(Of TField)
            For Each sName As String In oOrder.Values
                Dim oField As TField = ItemByName(sName)
                If oField IsNot Nothing AndAlso Not oNew.Contains(oField) Then oNew.Add(oField)
            Next
            For Each oField As TField In m_Items
                If Not oNew.Contains(oField) Then oNew.Add(oField)
            Next
            m_Items = oNew
        End Sub

        ''' <summary>The grid's saved columns against the enquiry's fields (see TTableBase.PickOutFields).</summary>
        Public Sub PickOutOverdueAndNewFields(ByVal oGridFields As TIntKeyValueList, ByRef oOverdue As TIntKeyValueList, ByRef oNew As TIntKeyValueList)
            TTableBase.PickOutFields(oGridFields, AddressOf ContainsKey, m_Items, oOverdue, oNew)
        End Sub
    End Class

    ''' <summary>The fields of a multi-table enquiry; each field keeps its own table and alias.</summary>
    Public Class TMultiTblFieldList
        Inherits TFieldRange
    End Class

    ''' <summary>
    ''' What the three enquiries share: the main table, the caller's filter, the segment hooks and the
    ''' grid navigation over the enquiry's fields.
    ''' </summary>
    Public MustInherit Class TEnquiryBase
        Implements IEnquiryNavigate

        Protected m_MainTable As TTableBase
        Protected m_Fields As TFieldRange
        Private m_UserFilterWhere As String = ""

        Protected Sub New(ByVal oMainTable As TTableBase, ByVal oFields As TFieldRange)
            m_MainTable = oMainTable
            m_Fields = oFields
        End Sub

        Public ReadOnly Property MainTable() As TTableBase Implements IEnquiryNavigate.MainTable
            Get
                Return m_MainTable
            End Get
        End Property

        Public ReadOnly Property App() As TApplicationBase
            Get
                Return m_MainTable.App
            End Get
        End Property

        Public ReadOnly Property DB() As lbnDB.lbcDBBase
            Get
                Return m_MainTable.DB
            End Get
        End Property

        ''' <summary>Extra condition from the caller, without "where".</summary>
        Public Property UserFilterWhere() As String
            Get
                Return m_UserFilterWhere
            End Get
            Set(ByVal value As String)
                m_UserFilterWhere = If(value, "")
            End Set
        End Property

        Public Function MergeWhere_And(ByVal sWhere1 As String, ByVal sWhere2 As String) As String
            Return mdlSqlSegments.MergeWhere_And(sWhere1, sWhere2)
        End Function

#Region "segments"
        Protected Overridable Function OnGetSelectAllSql() As String
            ' The FROM segment is built first: connect hooks set the aliases the field list uses.
            Dim sFrom As String = GetConnectedTableList()
            OnUpdateTableAlias()
            Return DB.SelectHead & GetSelectedFieldList() & ValidatedFrom(sFrom) & vbCrLf & _
                ValidatedWhere(GetWhereSegment()) & vbCrLf & ValidatedOrderBy(GetOrderBySegment())
        End Function

        ''' <summary>Select list without "select".</summary>
        Protected Overridable Function OnGetSelectedFieldList() As String
            Return m_Fields.GetSelectList()
        End Function

        ''' <summary>FROM body without "from": by default the main table's own.</summary>
        Protected Overridable Function OnGetConnectSegment() As String
            Return m_MainTable.OnGetConnectSegment()
        End Function

        ''' <summary>Condition without "where": by default the main table's select-all filter.</summary>
        Protected Overridable Function OnGetWhereSegment() As String
            Return m_MainTable.GetWhereSegment_SelectAll()
        End Function

        ''' <summary>Order list without "order by".</summary>
        Protected Overridable Function OnGetOrderBySegment() As String
            Return ""
        End Function

        ''' <summary>Lets joined tables set their aliases before the field list is built.</summary>
        Protected Overridable Sub OnUpdateTableAlias()
        End Sub

        Public Function GetSelectAllSql() As String
            Return OnGetSelectAllSql()
        End Function

        Public Function GetSelectedFieldList() As String
            Return OnGetSelectedFieldList()
        End Function

        Public Function GetConnectedTableList() As String
            Return OnGetConnectSegment()
        End Function

        Public Function GetOrderBySegment() As String
            Return OnGetOrderBySegment()
        End Function

        ''' <summary>
        ''' The enquiry's whole condition without "where" (a leading WHERE of hand-written segments is
        ''' removed), with UserFilterWhere ANDed in unless the segment already holds it.
        ''' </summary>
        Public Function GetWhereSegment() As String Implements IEnquiryNavigate.GetWhereSegment
            Dim sWhere As String = Trim(OnGetWhereSegment())
            If sWhere.StartsWith("where ", StringComparison.OrdinalIgnoreCase) Then sWhere = Trim(sWhere.Substring(6))
            Dim sUser As String = Trim(UserFilterWhere)
            If Len(sUser) > 0 AndAlso InStr(sWhere, sUser, CompareMethod.Text) = 0 Then sWhere = MergeWhere_And(sWhere, sUser)
            Return sWhere
        End Function
#End Region

        ''' <summary>Runs the enquiry on the main table's DB.</summary>
        Public Function GetDataTable() As DataTable
            Return m_MainTable.DB.GetDataTable(GetSelectAllSql())
        End Function

#Region "IEnquiryNavigate"
        Public Function GetEnquiryField(ByVal sFieldName As String) As TFieldBase Implements IEnquiryNavigate.GetEnquiryField
            Return m_Fields.ItemByName(sFieldName)
        End Function

        Public Sub PickOutOverdueAndNewFields(ByVal oGridFields As TIntKeyValueList, ByRef oOverdueFields As TIntKeyValueList, ByRef oNewFields As TIntKeyValueList) Implements IEnquiryNavigate.PickOutOverdueAndNewFields
            m_Fields.PickOutOverdueAndNewFields(oGridFields, oOverdueFields, oNewFields)
        End Sub

        Public Sub AdjustFieldShowPosition(ByVal oPositions As TIntKeyValueList) Implements IEnquiryNavigate.AdjustFieldShowPosition
            m_Fields.AdjustPositions(oPositions)
        End Sub
#End Region
    End Class

    ''' <summary>Single-table enquiry over chosen fields of the main table.</summary>
    Public Class TEnquiry
        Inherits TEnquiryBase

        ''' <summary>bCopyFields: start with all the table's fields; otherwise with none.</summary>
        Public Sub New(ByVal oTable As TTableBase, ByVal bCopyFields As Boolean)
            MyBase.New(oTable, New TFieldRange)
            If bCopyFields Then m_Fields.AddFrom(oTable, lbeEnquiryFieldGetOption.SelectAll)
        End Sub

        Public ReadOnly Property EnquiryFields() As TFieldRange
            Get
                Return m_Fields
            End Get
        End Property

        ''' <summary>Appends the main table's fields named in "A,B,C".</summary>
        Public Sub AddEnquiryFields(ByVal sFieldList As String)
            m_Fields.AddRange(m_MainTable.Fields, sFieldList)
        End Sub
    End Class

    ''' <summary>Enquiry over a main table and the tables the connect segment joins to it.</summary>
    Public Class TMultiTblEnquiry
        Inherits TEnquiryBase

        Public Sub New(ByVal oMainTable As TTableBase)
            Me.New(oMainTable, lbeEnquiryFieldGetOption.SelectAll)
        End Sub

        Public Sub New(ByVal oMainTable As TTableBase, ByVal eOption As lbeEnquiryFieldGetOption)
            MyBase.New(oMainTable, New TMultiTblFieldList)
            m_Fields.AddFrom(oMainTable, eOption)
        End Sub

        Public ReadOnly Property EnquiryFields() As TMultiTblFieldList
            Get
                Return CType(m_Fields, TMultiTblFieldList)
            End Get
        End Property

        ''' <summary>Names of the columns a grid should total; none by default.</summary>
        Public Overridable Function GetNeedTotalFieldList() As List(Of String)
            Return New List(Of String)
        End Function

        ''' <summary>Limits the enquiry to a date range through the main table.</summary>
        Public Overridable Sub AddDateRangeLtd(ByVal bHasDateRangeLtd As Boolean, ByVal dRgStartDate As Date, ByVal dRgEndDate As Date)
            m_MainTable.AddDateRangeLtd(bHasDateRangeLtd, dRgStartDate, dRgEndDate)
        End Sub
    End Class

    ''' <summary>
    ''' Enquiry on hand-written SQL (sic: Sepcial). Its segments carry their own keywords ("select ...",
    ''' " from ...", "where ...", "group by ...", "order by ..."). The format table only describes the
    ''' result columns (captions, formats) for the grid.
    ''' </summary>
    Public MustInherit Class TSepcialSqlEnquiry
        Inherits TEnquiryBase

        Private m_FormatTable As TTableBase

        Public Sub New(ByVal oMainTable As TTableBase, ByVal oFormatTable As TTableBase)
            MyBase.New(oMainTable, New TFieldRange)
            m_FormatTable = oFormatTable
            If oFormatTable IsNot Nothing Then m_Fields.AddFrom(oFormatTable, lbeEnquiryFieldGetOption.SelectAll)
        End Sub

        Public ReadOnly Property FormatTable() As TTableBase
            Get
                Return m_FormatTable
            End Get
        End Property

        Protected Overrides Function OnGetSelectAllSql() As String
            Return OnGetSelectedFieldList() & vbCrLf & " " & OnGetConnectSegment() & vbCrLf & " " & OnGetWhereSegment() & _
                vbCrLf & " " & OnGetGroupBySegment() & vbCrLf & " " & OnGetOrderBySegment()
        End Function

        ''' <summary>"select ..." of the hand-written statement.</summary>
        Protected MustOverride Overrides Function OnGetSelectedFieldList() As String

        Protected Overrides Function OnGetConnectSegment() As String
            Return ValidatedFrom(MainTable.OnGetConnectSegment())
        End Function

        Protected Overrides Function OnGetWhereSegment() As String
            Return ValidatedWhere(MergeWhere_And(MainTable.GetWhereSegment_SelectAll(), UserFilterWhere))
        End Function

        Protected Overridable Function OnGetGroupBySegment() As String
            Return ""
        End Function
    End Class

End Namespace
