' Matches spreadsheet header cells to a table's fields to prepare an import. ReadColumns reads
' CellText(2, i) for i from 1 to 100 through the supplied IExcelOperation and stops at the first
' blank cell. It keeps only the headers that match a field by key, name or display text. Each kept
' header becomes a CExcelColumn holding its index, text and matched field, and MaxUsedColumn
' records the highest matched index.
Option Strict On
Option Explicit On

Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnUtilities
Imports lbDataAccessHelper.lbnDataAccess

Namespace lbnImport
    Public Class CExcelColumnReader
        Protected m_IExcelOperation As IExcelOperation
        Protected m_ColList As New List(Of CExcelColumn)
        Protected m_Table As TVIPCardTable
        ''' <summary>
        ''' ReadColumns does not reset this value. If a later scan matches nothing, it keeps the
        ''' value from the earlier call.
        ''' </summary>
        Protected m_MaxUsedColumn As Integer = 0
        Public ReadOnly Property MaxUsedColumn() As Integer
            Get
                Return m_MaxUsedColumn
            End Get
        End Property
        Public ReadOnly Property IExcelOperation() As IExcelOperation
            Get
                Return Me.m_IExcelOperation
            End Get
        End Property

        Public ReadOnly Property ExcelColumnList() As List(Of CExcelColumn)
            Get
                Return Me.m_ColList
            End Get
        End Property

        ''' <summary>
        ''' Example: headers "A", "B" and "" at i = 1 to 3, where only "B" matches a field, give one
        ''' column with ColIndex 2 and a MaxUsedColumn of 2. The scan ends at i = 3. With no Excel
        ''' operation, the method leaves the list untouched.
        ''' </summary>
        Public Sub ReadColumns()
            If Not Me.m_IExcelOperation Is Nothing Then
                Me.m_ColList.Clear()
                With Me.m_IExcelOperation
                    Dim c As Integer = 2
                    Dim s As String = ""
                    Dim i As Integer
                    For i = 1 To 100
                        s = .CellText(c, i)
                        ' A blank header ends the scan. A non-blank header with no matching field
                        ' is skipped, and scanning continues.
                        If Len(s) < 1 Then Exit For
                        Dim col As New CExcelColumn(i, s, s)
                        Dim f As TFieldBase
                        f = Me.FindFieldByText(s)
                        If Not f Is Nothing Then
                            col.ReleatedField = f
                            Me.m_ColList.Add(col)
                            Me.m_MaxUsedColumn = i
                        End If
                    Next
                End With
            End If
        End Sub

        ''' <summary>
        ''' Tries an exact key lookup first. It then walks the fields in index order, comparing
        ''' case-insensitively against Name and then Text. The first hit wins, and Nothing is
        ''' returned when no field matches.
        ''' </summary>
        Private Function FindFieldByText(ByVal sFieldText As String) As TFieldBase
            With Me.Table.Fields
                Dim i As Integer
                Dim f As TFieldBase
                FindFieldByText = Nothing
                If .ContainsKey(sFieldText) Then
                    Return .Item(sFieldText)
                Else
                    For i = 0 To .UBound
                        f = .Item(i)
                        If StrComp(f.Name, sFieldText, CompareMethod.Text) = 0 Then
                            Return f
                        End If
                        If StrComp(f.Text, sFieldText, CompareMethod.Text) = 0 Then
                            Return f
                        End If
                    Next
                End If

            End With
        End Function

        Public Sub New(ByVal oTable As TVIPCardTable, ByVal oExcelOperation As IExcelOperation)
            Me.m_Table = oTable
            Me.m_IExcelOperation = oExcelOperation
        End Sub

        Public ReadOnly Property Table() As TVIPCardTable
            Get
                Return Me.m_Table
            End Get

        End Property

    End Class
    Public Class CExcelColumn
        Public ColIndex As Integer = 0
        Public ColName As String = ""
        Public ColText As String = ""
        ''' <summary>
        ''' This is set by ReadColumns. Every column it adds to the list has a matched field.
        ''' </summary>
        Public ReleatedField As TFieldBase = Nothing

        Public Sub New(ByVal nColIndex As Integer, ByVal sColName As String, ByVal sColText As String)
            Me.ColIndex = nColIndex
            Me.ColName = sColName
            Me.ColText = sColText
        End Sub
    End Class

End Namespace
