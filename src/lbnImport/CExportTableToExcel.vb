' A concrete subclass of CExportToExcelBase that passes its Excel operation object to the base
' constructor, so it can be created directly.
Option Explicit On
Option Strict On

Namespace lbnImport
     Public Class CExportTableToExcel
        Inherits VIPCardLibrary.lbnImport.CExportToExcelBase

        Public Sub New(ByVal oIExcelOperation As IExcelOperation)
            MyBase.New(oIExcelOperation)
        End Sub

        Public Overrides Function ExportColumnHeaders(ByVal lExcelStartRow As Integer) As Integer
        End Function

        Public Overrides Function ExportRows(ByVal lExcelStartRow As Integer) As Integer
        End Function

    End Class
End Namespace
