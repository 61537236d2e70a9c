' Contract for a spreadsheet: OpenExcelFile reports success as a Boolean, the default CellText
' property reads cell text by row and column, and other members align, merge and size columns.
Namespace lbnImport
Public Interface IExcelOperation

    Default Property CellText(ByVal nRowIndex As Integer, ByVal nColumnIndex As Integer) As String

    Function OpenExcelFile(ByVal sFileName As String) As Boolean
    Sub CloaseExcelFile()

    Sub SetColumnHAlign(ByVal nCol As Integer, ByVal nAlign As Integer)

    ''' <summary>
    ''' Merges the block from (nRow, nCol) to (nEndRow, nEndCol).
    ''' </summary>
    Sub MergeCells(ByVal nRow As Integer, ByVal nCol As Integer, ByVal nEndRow As Integer, ByVal nEndCol As Integer)

    '设置一列的宽度
    Sub SetColumnWidth(ByVal nCol As Integer, ByVal nGridColumnWidth As Integer)


End Interface
End Namespace
