' Undo classes for different sales order kinds, all built from an application and an order ID.
' Three of them add nothing to CUndoSalesOrder. CUndoStoreValueOrder also loads rule-based
' stored-value history during OnLoadOrderInfo and recycles it during OnExecUndo.
Option Explicit On

Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sales
Imports VIPCardLibrary.Sales.Order
Namespace Formulas.Undo
Public Class CUndoCountConsumeOrder
    Inherits CUndoSalesOrder
    Public Sub New(ByVal oApp As TVIPCardApplicationLib, ByVal nOrderID As Long)
        MyBase.New(oApp, nOrderID)
    End Sub

End Class
Public Class CUndoNormalSalesOrder
    Inherits CUndoSalesOrder
    Public Sub New(ByVal oApp As TVIPCardApplicationLib, ByVal nOrderID As Long)
        MyBase.New(oApp, nOrderID)
    End Sub

End Class
Public Class CUndoStoreCountOrder
    Inherits CUndoSalesOrder

    Public Sub New(ByVal oApp As TVIPCardApplicationLib, ByVal nOrderID As Long)
        MyBase.New(oApp, nOrderID)
    End Sub

End Class
Public Class CUndoStoreValueOrder
    Inherits CUndoSalesOrder
    ''' <summary>
    ''' Stays Nothing unless the referenced order is a 规则储值单, which is why OnExecUndo tests it.
    ''' </summary>
    Protected m_RefRuleStoredValHistoryTbl As CRuleStoredValHistoryTbl
    Public Sub New(ByVal oApp As TVIPCardApplicationLib, ByVal nOrderID As Long)
        MyBase.New(oApp, nOrderID)
    End Sub
    Protected Overrides Sub OnLoadOrderInfo()
        MyBase.OnLoadOrderInfo()
        ' The history table is built from the member and referenced order loaded by the base call
        ' above, so MyBase.OnLoadOrderInfo must run first.
        If RefSalesOrderHeaderRecord.StoredOrderType = lbeSalesOrderType.规则储值单 Then
            m_RefRuleStoredValHistoryTbl = New CRuleStoredValHistoryTbl(App, MemberRecord, RefSalesOrderHeaderRecord)
            m_RefRuleStoredValHistoryTbl.LoadFromTable()
        End If
    End Sub
    Protected Overrides Sub OnExecUndo()
        ' The base undo runs before the history rows are recycled by owner.
        MyBase.OnExecUndo()
        If Not m_RefRuleStoredValHistoryTbl Is Nothing Then
            m_RefRuleStoredValHistoryTbl.PutToRecycleByOwner()
        End If
    End Sub

    
End Class
End Namespace
