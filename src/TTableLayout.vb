' Divides a container into a grid of equal cells and hands out rectangular blocks of free cells to
' controls. It then turns a block's grid position and span into a pixel location and size.
' TTableLayout owns the cells in a SortedList keyed by padded row and column strings, so scanning
' the list visits cells row by row, left to right. GetFreeCell marks the chosen block as
' allocated, each cell reads its pixel geometry back from the layout, and Reset discards all
' allocations.
Option Strict On
Option Explicit On

Imports System.Collections.Generic

Public Class TTableLayoutCell

    Protected m_RowIndex As Integer
    Protected m_ColumnIndex As Integer

    Protected m_TableLayout As TTableLayout

    ''' <summary>
    ''' Span of a placed control in cells; an ordinary cell spans 1 by 1.
    ''' </summary>
    Protected m_CtlRows As Integer = 1
    Protected m_CtlColumns As Integer = 1

    Public Property CtlRows() As Integer
        Get
            Return m_CtlRows
        End Get
        Set(ByVal value As Integer)
            ' Spans are clamped to the grid size but not checked for values below 1.
            If value > TableLayout.Rows Then value = TableLayout.Rows
            m_CtlRows = value
        End Set
    End Property
    Public Property CtlColumns() As Integer
        Get
            Return m_CtlColumns
        End Get
        Set(ByVal value As Integer)
            If value > TableLayout.Columns Then value = TableLayout.Columns
            m_CtlColumns = value
        End Set
    End Property
    ''' <summary>
    ''' Set for the top-left cell returned by GetFreeCell and for every other cell its block covers;
    ''' only the top-left cell records the span.
    ''' </summary>
    Public Allocated As Boolean = False

    Public Sub New(ByVal oTableLayout As TTableLayout, ByVal nRowIndex As Integer, ByVal nColumnIndex As Integer)
        m_RowIndex = nRowIndex : m_ColumnIndex = nColumnIndex : m_TableLayout = oTableLayout
    End Sub
    Public ReadOnly Property TableLayout() As TTableLayout
        Get
            Return m_TableLayout
        End Get
    End Property
    Public ReadOnly Property Key() As String
        Get
            Return gCellKey(m_RowIndex, m_ColumnIndex)
        End Get
    End Property
    Public Shared Function gCellKey(ByVal nRowIndex As Integer, ByVal nColumnIndex As Integer) As String
        ' Offsetting by 90000 and 80000 keeps both parts five digits for indices 0 to 9999, so
        ' string order in the SortedList equals row-major order. For example, row 2, column 3
        ' gives 90002_80003.
        Return CStr(90000 + nRowIndex) & "_" & CStr(80000 + nColumnIndex)
    End Function
    Public ReadOnly Property RowIndex() As Integer
        Get
            Return m_RowIndex
        End Get
    End Property
    Public ReadOnly Property ColumnIndex() As Integer
        Get
            Return m_ColumnIndex
        End Get
    End Property
    Public ReadOnly Property Location() As System.Drawing.Point
        Get
            Return TableLayout.GetLocation(Me)
        End Get
    End Property
    Public ReadOnly Property ClientSize() As System.Drawing.Size
        Get
            ' Subtracting the separators leaves a gap before the next cell: with 75-pixel columns,
            ' a 2-column span is 148 wide.
            Dim tSize As New System.Drawing.Size(CtlColumns * TableLayout.ColumnWidth - TableLayout.EditorColSep, CtlRows * TableLayout.RowHeight - TableLayout.EditorRowSep)
            Return tSize
        End Get
    End Property
    Public ReadOnly Property Size() As System.Drawing.Size
        Get
            ' Size is the full span without separators and is what GetBounds uses.
            Dim tSize As New System.Drawing.Size(CtlColumns * TableLayout.ColumnWidth, CtlRows * TableLayout.RowHeight)
            Return tSize
        End Get
    End Property
    Public Function GetBounds() As System.Drawing.Rectangle
        Dim tRect As New System.Drawing.Rectangle(Location, Size)
        Return tRect
    End Function
End Class

Public Class TTableLayout
    Inherits System.Object

    Protected m_Rows As Integer
    Protected m_Columns As Integer
    Protected m_ContainerSize As System.Drawing.Size
    Protected m_RowHeight As Integer

    Protected m_Cells As New SortedList(Of String, TTableLayoutCell)

    Public MarginLeft As Integer = 1
    Public MarginTop As Integer = 1
    Public EditorRowSep As Integer = 2
    Public EditorColSep As Integer = 2

    Public Sub New(ByVal nRows As Integer, ByVal nColumns As Integer, ByVal tContainerSize As System.Drawing.Size, ByVal nRowHeight As Integer)
        ' With no row count given, rows are as many whole row heights as fit: height 210 with row
        ' height 25 gives 8. A zero row height here makes CInt throw OverflowException.
        If nRows <= 0 Then nRows = CInt(Int(tContainerSize.Height / nRowHeight))
        If nRows < 1 Then nRows = 1
        If nColumns < 1 Then nColumns = 1

        m_Rows = nRows
        m_Columns = nColumns
        m_ContainerSize = tContainerSize
        m_RowHeight = nRowHeight

        pGenerateCells()
    End Sub
    Private Sub pGenerateCells()
        ' Rebuilding replaces every cell with a fresh unallocated one; cells handed out earlier
        ' are no longer part of the layout.
        m_Cells.Clear()
        For nRowIndex As Integer = 0 To Rows - 1
            For nColumnIndex As Integer = 0 To Columns - 1
                Dim c As New TTableLayoutCell(Me, nRowIndex, nColumnIndex)
                m_Cells.Add(c.Key, c)
            Next
        Next
    End Sub
    Public Sub Reset()
        pGenerateCells()
    End Sub
    Public Function GetFreeCell(Optional ByVal nCtlRows As Integer = 1, Optional ByVal nCtlColumns As Integer = 1) As TTableLayoutCell
        ' Requested spans are clamped to the grid, so a block larger than the grid is tried at
        ' full grid size.
        If nCtlRows > Me.Rows Then nCtlRows = Me.Rows
        If nCtlColumns > Me.Columns Then nCtlColumns = Me.Columns

        Dim bHasChoose As Boolean = False
        For i As Integer = 0 To m_Cells.Count - 1
            Dim c As TTableLayoutCell = m_Cells.Values(i)
            If Not c.Allocated Then
                ' A 1 by 1 request takes the first free cell in row-major order without checking
                ' neighbours.
                If Not (nCtlRows <> 1 OrElse nCtlColumns <> 1) Then
                    c.Allocated = True
                    c.CtlColumns = nCtlColumns
                    c.CtlRows = nCtlRows
                    Return c
                End If
                ' With a span of 0 or less, the check loops below do not run, so the starting cell
                ' alone is taken with that span recorded.
                bHasChoose = True
                ' Every cell of the block starting at c must exist and be free. pGetCell returns
                ' Nothing past the right or bottom edge, so with 3 columns a 2-column block
                ' starting in column 2 is rejected and the scan moves on.
                For nRowIndex As Integer = c.RowIndex To c.RowIndex + nCtlRows - 1
                    For nColumnIndex As Integer = c.ColumnIndex To c.ColumnIndex + nCtlColumns - 1
                        Dim c2 As TTableLayoutCell = Me.pGetCell(nRowIndex, nColumnIndex)
                        If c2 IsNot Nothing AndAlso Not c2.Allocated Then
                        Else
                            bHasChoose = False
                            Exit For
                        End If
                    Next
                    If Not bHasChoose Then Exit For
                Next
                If bHasChoose Then
                    ' The whole block is reserved before returning, so later calls skip every
                    ' covered cell, not just the top-left one.
                    For nRowIndex As Integer = c.RowIndex To c.RowIndex + nCtlRows - 1
                        For nColumnIndex As Integer = c.ColumnIndex To c.ColumnIndex + nCtlColumns - 1
                            Dim c2 As TTableLayoutCell = Me.pGetCell(nRowIndex, nColumnIndex)
                            If c2 IsNot Nothing Then
                                c2.Allocated = True
                            End If
                        Next
                    Next '合併空間有夠大
                    c.Allocated = True
                    c.CtlColumns = nCtlColumns
                    c.CtlRows = nCtlRows
                    Return c
                End If
            End If
        Next
        ' Nothing means no free block of the requested size remains.
        Return Nothing
    End Function

    Private Function pGetCell(ByVal nRowIndex As Integer, ByVal nColumnIndex As Integer) As TTableLayoutCell
        Dim sKey As String = TTableLayoutCell.gCellKey(nRowIndex, nColumnIndex)
        If m_Cells.ContainsKey(sKey) Then Return m_Cells(sKey)
        Return Nothing
    End Function

    Public ReadOnly Property RowHeight() As Integer
        Get
            Return m_RowHeight
        End Get
    End Property
    Public ReadOnly Property ColumnWidth() As Integer
        Get
            If m_Columns <= 0 Then
                Return m_ContainerSize.Width
            Else
                ' CInt rounds halves to even: width 302 over 4 columns gives 75.5, returned as 76.
                ' The constructor keeps the column count at 1 or more.
                Return CInt(m_ContainerSize.Width / m_Columns)
            End If
        End Get
    End Property
    Public ReadOnly Property Rows() As Integer
        Get
            Return m_Rows
        End Get
    End Property
    Public ReadOnly Property Columns() As Integer
        Get
            Return m_Columns
        End Get
    End Property
    Public ReadOnly Property ContainerSize() As System.Drawing.Size
        Get
            Return m_ContainerSize
        End Get
    End Property
    Public Function GetLocation(ByVal oCell As TTableLayoutCell) As System.Drawing.Point
        ' Column 2 with 75-pixel columns and MarginLeft 1 gives x = 151; row 1 with 25-pixel rows
        ' and MarginTop 1 gives y = 26.
        Dim tLoc As New System.Drawing.Point(oCell.ColumnIndex * ColumnWidth + MarginLeft, oCell.RowIndex * RowHeight + MarginTop)
        Return tLoc
    End Function
End Class
