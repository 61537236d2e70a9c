''' <summary>
''' Two order-undo contracts; each exposes ExecUndo returning Boolean.
''' </summary>
Public Interface IGetOrderDetail

    Sub CalcUndo()
    Function ExecUndo() As Boolean
End Interface

Public Interface IUndoOrder
    Function CanUndo() As Boolean
    Function ExecUndo() As Boolean
End Interface
