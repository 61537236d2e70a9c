''' <summary>
''' Signature for background work: one untyped Object argument, no result.
''' </summary>
Public Delegate Sub BackgroupFuncDelegeate(ByVal argument As Object)
