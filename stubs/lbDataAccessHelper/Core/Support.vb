' Replacement of the maker's framework (lbDataAccessHelper), written from the library's callers.
' Small types around the data-access core: interfaces, event args, grid options, unique constraints,
' key/value lists and the data-type mapper.
Namespace lbDataAccessHelper.lbnDataAccess

    ''' <summary>Return type of the library's report interfaces.</summary>
    Public Interface IEnquiry
    End Interface

    ''' <summary>Drill-down contract shared by tables and enquiries.</summary>
    Public Interface IEnquiryNavigate
        Inherits IEnquiry
        ReadOnly Property MainTable() As TTableBase
        ''' <summary>The current full condition, without "where".</summary>
        Function GetWhereSegment() As String
        ''' <summary>The field of that name, or Nothing.</summary>
        Function GetEnquiryField(ByVal sFieldName As String) As TFieldBase
        ''' <summary>oOverdue: grid names the enquiry no longer has; oNew: enquiry fields missing from the grid list.</summary>
        Sub PickOutOverdueAndNewFields(ByVal oGridFields As TIntKeyValueList, ByRef oOverdue As TIntKeyValueList, ByRef oNew As TIntKeyValueList)
        ''' <summary>Reorders the shown columns: key = 1-based position, value = field name.</summary>
        Sub AdjustFieldShowPosition(ByVal oPositions As TIntKeyValueList)
    End Interface

    ''' <summary>The host's grid service (App.GridOP): shows a table's data in its grid.</summary>
    Public Interface IGridOperation
        Sub FillGrid(ByVal oGrid As Object, ByVal oTable As TTableBase, ByVal dt As DataTable)
    End Interface

    ''' <summary>Grid-fill options of a table (TTableBase.GridOpArgs).</summary>
    Public Class CGridOpArgs
        ''' <summary>Add a leading check-box column.</summary>
        Public Property InsertCheckedColumnAtFirst As Boolean = False
        ''' <summary>The check-box column can be edited.</summary>
        Public Property EditableCheckedColumn As Boolean = False
    End Class

    ''' <summary>Arguments of the grid add/modify callback (GenValuesForRecAddModify), filled by the grid part.</summary>
    Public Class CUserFuncArgs
        Inherits EventArgs
        Public Record As TRecordBase
    End Class

    ''' <summary>Notification that a record or a table changed (App.OnRecordSubmitted).</summary>
    Public Class CRecordSubmittedArgs
        Inherits EventArgs
        Private m_Sender As Object
        Private m_Status As lbeExpandEditStatus
        Public Sub New(ByVal oSender As Object, ByVal eStatus As lbeExpandEditStatus)
            m_Sender = oSender
            m_Status = eStatus
        End Sub
        Public ReadOnly Property Sender() As Object
            Get
                Return m_Sender
            End Get
        End Property
        Public ReadOnly Property Status() As lbeExpandEditStatus
            Get
                Return m_Status
            End Get
        End Property
    End Class

    ''' <summary>Fields whose values together must be unique in the table; checked on submit.</summary>
    Public Class CUniqueConstraint
        Private m_Table As TTableBase
        Private m_Fields As New List(Of TField)
        Public Sub New(ByVal oTable As TTableBase)
            m_Table = oTable
        End Sub
        Public Sub New(ByVal oTable As TTableBase, ByVal sFieldList As String)
            Me.New(oTable)
            AddConstraint(sFieldList)
        End Sub
        Public ReadOnly Property Table() As TTableBase
            Get
                Return m_Table
            End Get
        End Property
        ''' <summary>Adds the table fields named in a comma list.</summary>
        Public Overridable Sub AddConstraint(ByVal sFieldList As String)
            For Each sName As String In Split(sFieldList, ",")
                sName = Trim(sName)
                If Len(sName) > 0 Then m_Fields.Add(m_Table.Fields(sName))
            Next
        End Sub
        Public Function Ubound() As Integer
            Return m_Fields.Count - 1
        End Function
        Default Public ReadOnly Property Item(ByVal nIndex As Integer) As TField
            Get
                Return m_Fields(nIndex)
            End Get
        End Property
        ''' <summary>Label for the duplicate message, e.g. "[Card + Name]".</summary>
        Public Overridable Function GetTexts() As String
            Dim sText As String = ""
            For Each oFld As TField In m_Fields
                sText &= IIf(Len(sText) > 0, " + ", "") & oFld.Text
            Next
            Return "[" & sText & "]"
        End Function
        ''' <summary>Condition "f1=v1 and f2=v2" over the buffer's current values.</summary>
        Friend Function GetValueCondition() As String
            Dim sWhere As String = ""
            For Each oFld As TField In m_Fields
                sWhere = MergeWhere_And(sWhere, oFld.Name & "=" & oFld.AddCValue())
            Next
            Return sWhere
        End Function
    End Class

    Public Class TKeyValue(Of T)
        Public Key As T
        Public Value As String
        ''' <summary>Secondary text (a WorkerNo, a shortcut).</summary>
        Public KeyWord As String
        Public Sub New(ByVal oKey As T, ByVal sValue As String, Optional ByVal sKeyWord As String = "")
            Key = oKey
            Value = sValue
            KeyWord = sKeyWord
        End Sub
    End Class

    ''' <summary>Integer key to text list (combo fill items), kept in a chosen order.</summary>
    Public Class TIntKeyValueList
        Public Enum SortByMode
            None = 0
            ByKey = 1 : tIntKey = 1 : ByKeyAscending = 1
            ByKeyWordAsc = 2 : ItemValue = 2 : lbnKeyValue = 2
        End Enum
        Private m_Items As New List(Of TKeyValue(Of Integer))
        Private m_SortBy As SortByMode = SortByMode.None
        Private m_AllowDupKey As Boolean = False

        Public Sub New()
        End Sub
        ''' <summary>bAllowDupKey False: adding an existing key replaces its text.</summary>
        Public Sub New(ByVal eSortBy As SortByMode, Optional ByVal bAllowDupKey As Boolean = False)
            m_SortBy = eSortBy
            m_AllowDupKey = bAllowDupKey
        End Sub
        Public Sub Add(ByVal nKey As Integer, ByVal sText As String, Optional ByVal sKeyWord As String = "")
            If Not m_AllowDupKey Then
                Dim n As Integer = IndexOfKey(nKey)
                If n >= 0 Then m_Items.RemoveAt(n)
            End If
            Dim oItem As New TKeyValue(Of Integer)(nKey, sText, sKeyWord)
            Dim nPos As Integer = m_Items.Count
            If m_SortBy <> SortByMode.None Then
                nPos = 0
                While nPos < m_Items.Count AndAlso pCompare(m_Items(nPos), oItem) <= 0
                    nPos += 1
                End While
            End If
            m_Items.Insert(nPos, oItem)
        End Sub
        Private Function pCompare(ByVal a As TKeyValue(Of Integer), ByVal b As TKeyValue(Of Integer)) As Integer
            If m_SortBy = SortByMode.ByKey Then Return a.Key.CompareTo(b.Key)
            Return String.Compare(a.Value, b.Value, StringComparison.CurrentCulture)
        End Function
        Public Sub AddFrom(ByVal oList As TIntKeyValueList, Optional ByVal bClearFirst As Boolean = False)
            If bClearFirst Then Clear()
            If oList Is Nothing Then Return
            For Each o As TKeyValue(Of Integer) In oList.m_Items.ToArray()
                Add(o.Key, o.Value, o.KeyWord)
            Next
        End Sub
        Public Sub CopyFrom(ByVal oList As TIntKeyValueList)
            AddFrom(oList, True)
        End Sub
        Public Sub Clear()
            m_Items.Clear()
        End Sub
        Public Function Count() As Integer
            Return m_Items.Count
        End Function
        Public Function UBound() As Integer
            Return m_Items.Count - 1
        End Function
        Default Public ReadOnly Property Item(ByVal nIndex As Integer) As TKeyValue(Of Integer)
            Get
                Return m_Items(nIndex)
            End Get
        End Property
        Public ReadOnly Property Values() As List(Of TKeyValue(Of Integer))
            Get
                Return m_Items
            End Get
        End Property
        Private Function IndexOfKey(ByVal nKey As Integer) As Integer
            Return m_Items.FindIndex(Function(o) o.Key = nKey)
        End Function
        ''' <summary>Text for a key; "" when absent.</summary>
        Public Function GetValue(ByVal nKey As Integer) As String
            Dim n As Integer = IndexOfKey(nKey)
            Return If(n >= 0, m_Items(n).Value, "")
        End Function
        ''' <summary>Key for a text; -1 when absent.</summary>
        Public Function GetKey(ByVal sText As String) As Integer
            Dim n As Integer = m_Items.FindIndex(Function(o) o.Value = sText)
            Return If(n >= 0, m_Items(n).Key, -1)
        End Function
        ''' <summary>"1,2,5" for an SQL "in (...)".</summary>
        Public Function GetWhereKeyList() As String
            Return String.Join(",", m_Items.Select(Function(o) o.Key.ToString()))
        End Function
    End Class

    ''' <summary>Maps a stored column type code (Sys_Field.FieldType) to the category fields are built from.</summary>
    Public Class TMyDataType
        Public Shared Function GetDataCategory(ByVal eType As MyDataTEnum) As MyDataCategory
            Select Case eType
                Case MyDataTEnum.tString
                    Return MyDataCategory.TextData
                Case MyDataTEnum.TinyInt, MyDataTEnum.Int, MyDataTEnum.BigInt, MyDataTEnum.Real
                    Return MyDataCategory.NumericData
                Case MyDataTEnum.DateTime
                    Return MyDataCategory.DateTimeData
                Case MyDataTEnum.Image
                    Return MyDataCategory.Lng8Data
                Case Else
                    Return MyDataCategory.UnspeifiedData
            End Select
        End Function
    End Class

End Namespace

Namespace lbDataAccessHelper.lbnUtilities

    ''' <summary>Typed list with the framework's AddObject/UBound vocabulary.</summary>
    Public Class MyListBase(Of T)
        Inherits List(Of T)
        ''' <summary>Inserts at nIndex; -1 appends.</summary>
        Public Sub AddObject(ByVal oItem As T, Optional ByVal nIndex As Integer = -1)
            If nIndex < 0 OrElse nIndex >= Count Then
                MyBase.Add(oItem)
            Else
                Insert(nIndex, oItem)
            End If
        End Sub
        Public Function UBound() As Integer
            Return Count - 1
        End Function
    End Class

End Namespace
