''' <summary>
''' Starts the example: VIPCardExample.exe [database file]. Creates the database when missing and
''' the application over it.
''' </summary>
Public Module Program
    Public Function Main(ByVal args() As String) As Integer
        Dim sDBFile As String = If(args.Length > 0, args(0), "VIPCard.db3")
        Dim oApp As New TExampleApplication(sDBFile)
        If oApp.DB.HasError() Then
            Console.Error.WriteLine(oApp.DB.Errors(0).Message)
            Return 1
        End If
        oApp.Init()
        Console.WriteLine("VIPCard database ready: " & IO.Path.GetFullPath(sDBFile))
        Return 0
    End Function
End Module
