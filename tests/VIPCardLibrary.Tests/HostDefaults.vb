Imports System.Reflection
Imports VIPCardLibrary
Imports VIPCardLibrary.HumanResources
Imports VIPCardLibrary.Products

''' <summary>
''' The library keeps a few default tables in Shared fields, built with the application of their first
''' caller, as fits a host with one application: CProductTbl.DefaultTbl (asked by CUnitRecord before a
''' delete), CGiftTbl.DefaultTbl, the counter table of CIDGeneratorTbl.gRestoreMaxID and CWKTypeTbl's.
''' All tests run in one process, each on an application of its own; a test class whose paths use them
''' unbinds them in its constructor, so that each of its tests starts as a host's first application.
''' </summary>
Public Module HostDefaults

    Public Sub UnbindDefaultTables()
        For Each oType In {GetType(CProductTbl), GetType(CGiftTbl), GetType(CIDGeneratorTbl), GetType(CWKTypeTbl)}
            For Each oField In oType.GetFields(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is oType)
                oField.SetValue(Nothing, Nothing)
            Next
        Next
    End Sub

End Module
