''' <summary>
''' Answers the message boxes that a code path shows: a WinForms timer on the test's thread
''' closes each message box that opens while the action runs, and keeps its text.
''' </summary>
Public Module DialogHelper

    Public Function AnswerMessageBoxes(ByVal oAction As Action) As List(Of String)
        Dim oTexts As New List(Of String)
        Dim oTimer As New Timer With {.Interval = 50}
        AddHandler oTimer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        If f.GetType().Name.Contains("MessageBox") Then
                                            oTexts.Add(String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text)) & " " & f.Text)
                                            f.Close()
                                        End If
                                    Next
                                End Sub
        oTimer.Start()
        Try
            oAction()
        Finally
            oTimer.Stop()
            oTimer.Dispose()
        End Try
        Return oTexts
    End Function

    ''' <summary>Pumps the message loop until the condition holds or the time runs out.</summary>
    Public Function WaitFor(ByVal oCondition As Func(Of Boolean), Optional ByVal nMilliseconds As Integer = 5000) As Boolean
        Dim oEnd As Date = Now.AddMilliseconds(nMilliseconds)
        Do Until oCondition()
            If Now > oEnd Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

End Module
