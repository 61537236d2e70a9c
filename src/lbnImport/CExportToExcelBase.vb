' Base for the spreadsheet exporters. ExecExport runs the title, column headers and rows in that
' order. Each step takes a start row and returns the next free row, and MergeExcelCells is a final
' hook. Subclasses must supply the header and row steps, and they share this title logic and the
' wrapped IExcelOperation.
Option Explicit On
Option Strict On
Namespace lbnImport
    Public MustInherit Class CExportToExcelBase
        Public ReportTitleName As String = ""
        Public ExportHiddenPrimaryColumn As Boolean = False
        Public ExportHiddenColumn As Boolean = False
        ''' <summary>
        ''' Keyed by header text. Only the presence of a key matters here, and the stored Integer is
        ''' not read.
        ''' </summary>
        Public ExceptColumns As New Dictionary(Of String, Integer)

        Private m_IExcelOperation As IExcelOperation
        Public MustOverride Function ExportColumnHeaders(ByVal lExcelStartRow As Integer) As Integer
        Public MustOverride Function ExportRows(ByVal lExcelStartRow As Integer) As Integer

        Public Overridable Function ExportReportTitle(ByVal lExcelStartRow As Integer) As Integer
            Dim lExportStartIndex As Integer = lExcelStartRow
            ' With no title set, nothing is written and headers start on the given row. With a
            ' title, it goes in column 1 and headers move down one row.
            If Len(Me.ReportTitleName) > 0 Then
                Me.IExcelOperation(lExcelStartRow, 1) = Me.ReportTitleName
                lExportStartIndex = lExportStartIndex + 1
            End If
            Return lExportStartIndex
        End Function

        Public Overridable Sub MergeExcelCells()
        End Sub

        Public Sub New(ByVal oIExcelOperation As IExcelOperation)
            Me.m_IExcelOperation = oIExcelOperation
        End Sub

        Public ReadOnly Property IExcelOperation() As IExcelOperation
            Get
                Return Me.m_IExcelOperation
            End Get
        End Property

        Public Function OpenExcelFile(ByVal sFileName As String) As Boolean
            Return Me.IExcelOperation.OpenExcelFile(sFileName)
        End Function

        Public Sub CloaseExcelFile()
            Me.IExcelOperation.CloaseExcelFile()
        End Sub

        Public Sub ExecExport()
            ' Rows are numbered from 1, so with a title set the title sits in row 1, headers in
            ' row 2 and data from row 3.
            Dim nTitleStartRow As Integer = 1
            Dim nColStartIndex As Integer
            Dim nRowStartIndex As Integer

            nTitleStartRow = ExportReportTitle(nTitleStartRow)
            nColStartIndex = ExportColumnHeaders(nTitleStartRow)
            nRowStartIndex = ExportRows(nColStartIndex)
            MergeExcelCells()
        End Sub
    End Class
End Namespace
