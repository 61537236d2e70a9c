''' <summary>
''' Modal dialog that accepts only the password given to its constructor. A wrong entry clears the
''' box and refocuses it; a match returns OK.
''' </summary>
Public Class frmCommPwdValid
    Public ValidedPwd As String = "000628"

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Any mismatch keeps the dialog open, so the caller only ever receives OK or Cancel.
        If ValidedPwd <> Me.txtPassword.Text Then
            MsgBox("输入密码不正确！", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
            txtPassword.Text = ""
            txtPassword.Select()
            Exit Sub
        End If
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmCommPwdValid_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Sub New(ByVal sValidedPwd As String)

        ' Set before InitializeComponent, so the value is stored before the controls are built.
        ValidedPwd = sValidedPwd
        ' 此调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

    End Sub
End Class
