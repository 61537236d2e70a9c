' Undoes a sales order by passing the application and order ID to CUndoSalesOrderBase.
Imports System.Data.SqlClient

Namespace Formulas.Undo
    Public Class CUndoSalesOrder
        Inherits CUndoSalesOrderBase

        Public Sub New(ByVal oApp As TVIPCardApplicationLib, ByVal nOrderID As Long)
            MyBase.New(oApp, nOrderID)

        End Sub

      
    End Class
End Namespace
