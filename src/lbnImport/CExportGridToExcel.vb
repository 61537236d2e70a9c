' Writes a grid into a spreadsheet through the five abstract hooks that a subclass supplies.
' Headers come from row -1 of the grid. A column is exported only if it is visible and its header
' text is not in ExceptColumns. Kept columns are packed from spreadsheet column 1 with no gaps.
' Each method returns the next free spreadsheet row, which is how ExecExport in the base class
' passes one section's end to the next.
Option Explicit On
Option Strict On
Imports System
Namespace lbnImport
    Public MustInherit Class CExportGridToExcel
        Inherits VIPCardLibrary.lbnImport.CExportToExcelBase

        Protected MustOverride Function OnGridColumnsCount() As Integer
        Protected MustOverride Function OnGridRowsCount() As Integer
        Protected MustOverride Function OnGridCellText(ByVal nRowIndex As Integer, ByVal nColIndex As Integer) As String
        Protected MustOverride Function OnColumnVisible(ByVal nCol As Integer) As Boolean
        Protected MustOverride Function OnGridColumnWidth(ByVal nCol As Integer) As Integer

        Public Sub New(ByVal oIExcelOperation As VIPCardLibrary.lbnImport.IExcelOperation)
            MyBase.New(oIExcelOperation)
        End Sub

        Public Overrides Function ExportColumnHeaders(ByVal lExcelStartRow As Integer) As Integer
            Dim nImoprtCol As Integer
            Dim nImoprtRow As Integer
            Dim nLastExcelCol As Integer
            Dim sFieldName As String

            nLastExcelCol = OnGridColumnsCount - 1
            nImoprtCol = 1
            nImoprtRow = lExcelStartRow
            For I As Integer = 0 To nLastExcelCol
                ' Row -1 supplies the header text, which is also the key looked up in
                ' ExceptColumns.
                sFieldName = OnGridCellText(-1, I)
                If OnColumnVisible(I) And Not Me.ExceptColumns.ContainsKey(sFieldName) Then
                    IExcelOperation(nImoprtRow, nImoprtCol) = OnGridCellText(-1, I)
                    IExcelOperation.SetColumnHAlign(nImoprtCol, 0)    '强迫所有栏位以文字为主
                    IExcelOperation.SetColumnWidth(nImoprtCol, Me.OnGridColumnWidth(I))
                    nImoprtCol = nImoprtCol + 1
                End If
            Next
            ' The returned row moves on by one even when no column passes the filter.
            Return lExcelStartRow + 1
        End Function

        Public Overrides Function ExportRows(ByVal lExcelStartRow As Integer) As Integer
            Dim nImoprtCol As Integer
            Dim nImoprtRow As Integer
            Dim nExcelRowCount As Integer
            Dim nLastExcelCol As Integer
            Dim nLastExcelRow As Integer
            '------------------------------------------------------
            Dim sFieldName As String

            nExcelRowCount = OnGridRowsCount()
            nLastExcelCol = OnGridColumnsCount - 1
            nImoprtCol = 0
            nImoprtRow = 0
            nLastExcelRow = nExcelRowCount - 1
            For nExcelRowIndex As Integer = 0 To nLastExcelRow
                ' The column counter restarts at 1 for every row. Because the filter matches the
                ' header pass, each value lands under its own header.
                nImoprtCol = 1
                nImoprtRow = lExcelStartRow + nExcelRowIndex

                For I As Integer = 0 To nLastExcelCol
                    ' Filters on header text rather than the cell's own text, so the same columns
                    ' are skipped as in ExportColumnHeaders.
                    sFieldName = OnGridCellText(-1, I)
                    If OnColumnVisible(I) And Not Me.ExceptColumns.ContainsKey(sFieldName) Then
                        IExcelOperation(nImoprtRow, nImoprtCol) = OnGridCellText(nExcelRowIndex, I)
                        nImoprtCol = nImoprtCol + 1
                    End If
                Next
            Next
            ' Starting at row 3 with 5 grid rows fills rows 3 to 7 and returns 8. With no rows,
            ' the start row comes back unchanged.
            Return lExcelStartRow + nExcelRowCount
        End Function

    End Class
End Namespace
