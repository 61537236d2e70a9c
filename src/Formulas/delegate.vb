' Callback signatures: one without arguments, one receiving a CIncreaseData from
' VIPCardLibrary.Sales.
Imports VIPCardLibrary.Sales

Namespace Formulas
Public Delegate Sub NoParamDeleDelegate()
Public Delegate Sub OnUpdateCoreDataDelegate(ByVal oIncreaseData As CIncreaseData)

End Namespace
