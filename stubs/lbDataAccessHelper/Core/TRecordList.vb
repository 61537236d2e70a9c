' Replacement of the maker's framework (lbDataAccessHelper), written from the library's callers.
Namespace lbDataAccessHelper.lbnDataAccess

    ''' <summary>The loaded records of a table (Table.Rows), optionally indexed by UniqueKey.</summary>
    Public Class TRecordList
        Private m_Table As TTableBase
        Private m_Items As New List(Of TRecordBase)
        Private m_Keys As Dictionary(Of String, TRecordBase) = Nothing

        Public Sub New(ByVal oTable As TTableBase)
            m_Table = oTable
        End Sub
        Default Public ReadOnly Property Item(ByVal nIndex As Integer) As TRecordBase
            Get
                Return m_Items(nIndex)
            End Get
        End Property
        Public Function Count() As Integer
            Return m_Items.Count
        End Function
        Public Function UBound() As Integer
            Return m_Items.Count - 1
        End Function
        ''' <summary>Keep a UniqueKey index of the records (set before loading).</summary>
        Public Property HasKeyList() As Boolean
            Get
                Return m_Keys IsNot Nothing
            End Get
            Set(ByVal b As Boolean)
                If b = HasKeyList Then Return
                m_Keys = Nothing
                If b Then
                    m_Keys = New Dictionary(Of String, TRecordBase)
                    For Each oRec As TRecordBase In m_Items
                        m_Keys(oRec.UniqueKey()) = oRec
                    Next
                End If
            End Set
        End Property
        Public Sub Clear()
            m_Items.Clear()
            If m_Keys IsNot Nothing Then m_Keys.Clear()
        End Sub
        ''' <summary>Appends, or inserts at nIndex.</summary>
        Public Sub AddObject(ByVal oRecord As TRecordBase, Optional ByVal nIndex As Integer = -1)
            If nIndex < 0 OrElse nIndex > m_Items.Count Then nIndex = m_Items.Count
            m_Items.Insert(nIndex, oRecord)
            If m_Keys IsNot Nothing Then m_Keys(oRecord.UniqueKey()) = oRecord
        End Sub
        Public Sub Remove(ByVal oRecord As TRecordBase)
            m_Items.Remove(oRecord)
            If m_Keys IsNot Nothing Then m_Keys.Remove(oRecord.UniqueKey())
        End Sub
        Public Function ContainsKey(ByVal vKey As Object) As Boolean
            Return m_Keys IsNot Nothing AndAlso m_Keys.ContainsKey(CStr(vKey))
        End Function
        Public Function ItemByKey(ByVal vKey As Object) As TRecordBase
            Dim oRec As TRecordBase = Nothing
            If m_Keys IsNot Nothing Then m_Keys.TryGetValue(CStr(vKey), oRec)
            Return oRec
        End Function
        ''' <summary>Replaces the rows with one record per data row.</summary>
        Public Sub LoadFromTable(ByVal dt As DataTable)
            Clear()
            AppendTable(dt)
        End Sub
        Public Sub AppendTable(ByVal dt As DataTable)
            If dt Is Nothing Then Return
            For Each dr As DataRow In dt.Rows
                Dim oRec As TRecordBase = m_Table.NewRecord(lbeRecordState.LoadedFromTable)
                If oRec Is Nothing Then Return
                oRec.GetValuesFromDataRow(dr)
                AddObject(oRec)
            Next
        End Sub
    End Class

End Namespace
