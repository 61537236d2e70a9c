Imports VIPCardExample

''' <summary>The example's application on a fresh database file, as a host creates it.</summary>
Public Module TestApp

    Public Function NewApp() As TExampleApplication
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "vipcard-test-" & Guid.NewGuid().ToString("N") & ".db3")
        Dim oApp As New TExampleApplication(sFile)
        Assert.False(oApp.DB.HasError(), "database not created")
        oApp.Init()
        Return oApp
    End Function

End Module
