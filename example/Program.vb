''' <summary>
''' Starts the example: VIPCardExample.exe database-file worker-number password. Creates the database when missing
''' and the application over it, logs the user on (the first start signs the example merchant up with this worker
''' number and password as its registrant) and shows the main window.
''' </summary>
Public Module Program
    <STAThread>
    Public Function Main(ByVal args() As String) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("usage: VIPCardExample.exe database-file worker-number password")
            Return 1
        End If
        Dim oApp As New TExampleApplication(args(0))
        If oApp.DB.HasError() Then
            Console.Error.WriteLine(oApp.DB.Errors(0).Message)
            Return 1
        End If
        oApp.Init()
        If Not oApp.LogonExample(args(1), args(2)) Then
            Console.Error.WriteLine(oApp.DB.Errors.LastError.Message)
            Return 1
        End If
        Application.Run(New frmExampleMain(oApp))
        Return 0
    End Function
End Module
