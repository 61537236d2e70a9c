' Typed list of TVIPCardTable objects; Add forwards each table to AddObject.
Imports lbDataAccessHelper.lbnUtilities

Public Class TVIPCardTableList
    Inherits MyListBase(Of TVIPCardTable)
    Public Shadows Sub Add(ByVal oTable As TVIPCardTable)
        AddObject(oTable, -1)
    End Sub
End Class
