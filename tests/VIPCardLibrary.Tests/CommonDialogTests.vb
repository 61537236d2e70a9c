Imports VIPCardLibrary

''' <summary>
''' Each test drives a real form on the test's own thread and relies on the DialogHelper functions
''' to pump messages and to close message boxes.
''' </summary>
Public Class CommonDialogTests

    <Fact>
    Public Sub ProgressBarRunsTheDelegateWithItsArgumentAndCloses()
        Dim frm As New frmCommProgressBar
        Dim oSeen As Object = Nothing
        Dim bShownWhileRunning As Boolean
        frm.Show()
        Dim oArgs As New frmCommProgressBar.BackgroupFuncArgs(Sub(arg)
                                                                  ' The delegate reads frm.Visible while it runs, so
                                                                  ' the test shows that the form is still shown during
                                                                  ' the work and not only that it closes afterwards.
                                                                  bShownWhileRunning = frm.Visible
                                                                  oSeen = arg
                                                              End Sub, "payload")
        oArgs.SetOnlyStatusA("working")
        frm.RunFuncAsync(oArgs)
        Assert.True(WaitFor(Function() frm.IsDisposed OrElse Not frm.Visible))
        Assert.Equal("payload", oSeen)
        Assert.True(bShownWhileRunning)
    End Sub

    <Fact>
    Public Sub PasswordDialogAcceptsOnlyTheExactPassword()
        Dim frm As New frmCommPwdValid("s3cret")
        frm.Show()
        Dim txt As TextBox = frm.Controls.Find("txtPassword", True)(0)
        Dim btnOK As Button = frm.Controls.Find("OK_Button", True)(0)
        txt.Text = "S3CRET"
        ' The upper-case attempt raises exactly one message box, clears the text and leaves the
        ' form open with no result, so the comparison is case-sensitive.
        Dim oTexts = AnswerMessageBoxes(Sub() btnOK.PerformClick())
        Assert.Single(oTexts)
        Assert.Equal("", txt.Text)
        Assert.Equal(DialogResult.None, frm.DialogResult)
        Assert.False(frm.IsDisposed)
        txt.Text = "s3cret"
        btnOK.PerformClick()
        Assert.Equal(DialogResult.OK, frm.DialogResult)
    End Sub

End Class
