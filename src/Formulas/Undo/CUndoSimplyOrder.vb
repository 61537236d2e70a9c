' Undo for simple orders, built directly on CUndoSalesOrderBase with only an application and an
' order ID.
Option Explicit On

Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sales
Imports VIPCardLibrary.Sales.Order
Namespace Formulas.Undo
Public Class CUndoSimplyOrder
    Inherits CUndoSalesOrderBase
    Public Sub New(ByVal oApp As TVIPCardApplicationLib, ByVal nOrderID As Long)
        MyBase.New(oApp, nOrderID)
    End Sub
 
End Class
End Namespace
