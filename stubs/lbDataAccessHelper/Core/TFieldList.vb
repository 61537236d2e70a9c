' Replacement of the maker's framework (lbDataAccessHelper), written from the library's callers.
Namespace lbDataAccessHelper.lbnDataAccess

    ''' <summary>Ordered fields of a table, looked up by name without regard to case.</summary>
    Public Class TFieldList
        Private m_Table As TTableBase
        Private m_Items As New List(Of TField)
        Private m_Index As New Dictionary(Of String, TField)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal oTable As TTableBase)
            m_Table = oTable
        End Sub

        Default Public ReadOnly Property Item(ByVal sName As String) As TField
            Get
                Dim oFld As TField = Nothing
                If m_Index.TryGetValue(sName, oFld) Then Return oFld
                Throw New ArgumentException("Field " & sName & " is not in " & m_Table.TableName)
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal nIndex As Integer) As TField
            Get
                Return m_Items(nIndex)
            End Get
        End Property
        Public Function ItemByName(ByVal sName As String) As TField
            Return Item(sName)
        End Function
        Public Function ItemUCase(ByVal sUpperName As String) As TField
            Return Item(sUpperName)
        End Function
        Public Function ContainsKey(ByVal sName As String) As Boolean
            Return m_Index.ContainsKey(sName)
        End Function
        Public Function IndexOfKey(ByVal sName As String) As Integer
            Return m_Items.FindIndex(Function(o) String.Equals(o.Name, sName, StringComparison.OrdinalIgnoreCase))
        End Function
        Public Function Count() As Integer
            Return m_Items.Count
        End Function
        Public Function UBound() As Integer
            Return m_Items.Count - 1
        End Function

        ''' <summary>Puts a field at nIndex (-1 or past the end appends); the select-list cache is reset.</summary>
        Public Sub Insert(ByVal sKey As String, ByVal oField As TField, ByVal nIndex As Integer)
            If m_Index.ContainsKey(sKey) Then Remove(sKey)
            If nIndex < 0 OrElse nIndex > m_Items.Count Then nIndex = m_Items.Count
            m_Items.Insert(nIndex, oField)
            m_Index(sKey) = oField
            m_Table.OnFieldsChanged()
        End Sub
        Private Function pAdd(ByVal oField As TField, ByVal eKind As TField.lbeFieldKind) As TField
            oField.m_Kind = eKind
            Insert(oField.Name, oField, -1)
            Return oField
        End Function
        Private Function pNew(ByVal sName As String, ByVal sText As String, ByVal eCategory As MyDataCategory) As TField
            Return New TField(m_Table, sName, sText, eCategory)
        End Function

        Public Function AddNumericField(ByVal sName As String, ByVal sText As String, Optional ByVal eType As MyNumericDataType = MyNumericDataType.Integer, Optional ByVal nLength As Integer = 0, Optional ByVal nDecimals As Integer = 0) As TField
            Dim oFld As TField = pNew(sName, sText, MyDataCategory.NumericData)
            oFld.NumericType = eType
            oFld.DataLength = nLength
            Return pAdd(oFld, TField.lbeFieldKind.Stored)
        End Function
        ''' <summary>Text column; nLength 0 is unlimited.</summary>
        Public Function AddTextField(ByVal sName As String, ByVal sText As String, Optional ByVal nLength As Integer = 50) As TField
            Dim oFld As TField = pNew(sName, sText, MyDataCategory.TextData)
            oFld.DataLength = nLength
            Return pAdd(oFld, TField.lbeFieldKind.Stored)
        End Function
        Public Function AddDateTimeField(ByVal sName As String, ByVal sText As String, Optional ByVal bFlag As Boolean = False) As TField
            Return pAdd(pNew(sName, sText, MyDataCategory.DateTimeData), TField.lbeFieldKind.Stored)
        End Function
        Public Function AddBinaryField(ByVal sName As String, ByVal sText As String) As TField
            Return pAdd(pNew(sName, sText, MyDataCategory.Lng8Data), TField.lbeFieldKind.Stored)
        End Function
        ''' <summary>Image column: left out of selects unless the table's AllowLoadBigData is set.</summary>
        Public Function AddImageField(ByVal sName As String, ByVal sText As String) As TField
            Return pAdd(pNew(sName, sText, MyDataCategory.ImageUnLimited), TField.lbeFieldKind.Stored)
        End Function
        Public Function AddFileIDField(ByVal sName As String, ByVal sText As String, ByVal eFileType As MyFileType) As TFileIDField
            Return CType(pAdd(New TFileIDField(m_Table, sName, sText, eFileType), TField.lbeFieldKind.Stored), TFileIDField)
        End Function
        ''' <summary>Select-only expression "expr as Name"; never saved.</summary>
        Public Function AddFormulaField(ByVal sName As String, ByVal sText As String, ByVal sSelectExpr As String, ByVal sSelectExpr2 As String) As TField
            Dim oFld As TField = pNew(sName, sText, MyDataCategory.NumericData)
            oFld.m_Expr = sSelectExpr
            Return pAdd(oFld, TField.lbeFieldKind.Formula)
        End Function
        ''' <summary>In-memory field: holds a value, neither selected nor saved.</summary>
        Public Function AddUnUsableField(ByVal sName As String, ByVal sText As String, Optional ByVal eCategory As MyDataCategory = MyDataCategory.TextData) As TField
            Return pAdd(pNew(sName, sText, eCategory), TField.lbeFieldKind.UnUsable)
        End Function
        ''' <summary>Inserts a (joined) field right after sAfterName; never saved.</summary>
        Public Function InsertAfter(ByVal sAfterName As String, ByVal sName As String, ByVal sText As String, Optional ByVal eDataCategory As MyDataCategory = MyDataCategory.UnspeifiedData, Optional ByVal eCategory As lbeFieldCategory = lbeFieldCategory.IsInTable) As TField
            Dim oFld As TField = pNew(sName, sText, eDataCategory)
            oFld.FieldCategory = eCategory
            Dim nPos As Integer = IndexOfKey(sAfterName)
            Insert(sName, oFld, If(nPos < 0, -1, nPos + 1))
            Return oFld
        End Function

        Public Sub Remove(ByVal sName As String)
            Dim nPos As Integer = IndexOfKey(sName)
            If nPos < 0 Then Return
            m_Items.RemoveAt(nPos)
            m_Index.Remove(sName)
            m_Table.OnFieldsChanged()
        End Sub
        ''' <summary>Moves sName to just after sAnchorName.</summary>
        Public Sub MoveFieldTo(ByVal sName As String, ByVal sAnchorName As String)
            If Not ContainsKey(sName) OrElse Not ContainsKey(sAnchorName) Then Return
            Dim oFld As TField = Item(sName)
            m_Items.Remove(oFld)
            m_Items.Insert(IndexOfKey(sAnchorName) + 1, oFld)
            m_Table.OnFieldsChanged()
        End Sub
        Public Sub Clear()
            m_Items.Clear()
            m_Index.Clear()
            m_Table.OnFieldsChanged()
        End Sub

        ''' <summary>Resets every value to its type default (0, "", the zero date).</summary>
        Public Sub EmptyValues(Optional ByVal eOption As lbeControlOption = lbeControlOption.None)
            For Each oFld As TField In m_Items
                oFld.Value = Nothing
            Next
        End Sub
        ''' <summary>Values from row nRow for every field with a column of that name; other fields are left alone.</summary>
        Public Sub GetValuesFromDataTbl(ByVal dt As DataTable, ByVal nRow As Integer)
            GetValuesFromDataRow(dt.Rows(nRow))
        End Sub
        Public Sub GetValuesFromDataRow(ByVal dr As DataRow)
            Dim oCols As DataColumnCollection = dr.Table.Columns
            For Each oFld As TField In m_Items
                If oCols.Contains(oFld.Name) Then oFld.Value = dr(oFld.Name)
            Next
        End Sub
    End Class

End Namespace
