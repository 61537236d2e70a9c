' Adds common keyboard behaviour to a form: once the form loads, Escape closes it, first asking
' for confirmation when QuiryWhenExit is 是.
Option Strict On
Option Explicit On

Public Class TFormCommonOp
    Private m_App As TCommonApplicationLib
    Private m_Form As System.Windows.Forms.Form

    Public QuiryWhenExit As Enums.lbeYesNo = Enums.lbeYesNo.是
    Public HelpKey As String = ""

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oForm As System.Windows.Forms.Form)
        m_App = oApp
        m_Form = oForm
        ' Handlers are attached here, so the helper must be created before the form's Load event
        ' fires, or KeyPreview is never turned on.
        AddHandler m_Form.KeyDown, AddressOf OnKeyDown
        AddHandler m_Form.Load, AddressOf OnLoad
        AddHandler m_Form.FormClosing, AddressOf OnFormClosing
        AddHandler m_Form.FormClosed, AddressOf OnFormClosed
    End Sub
    Private Sub OnLoad(ByVal sender As Object, ByVal e As System.EventArgs)
        ' KeyPreview lets the form's KeyDown see keys even while a child control has focus.
        m_Form.KeyPreview = True
    End Sub
    Private Sub OnKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim x As System.Windows.Forms.Keys = e.KeyCode
        Select Case x
            Case System.Windows.Forms.Keys.F10
            Case System.Windows.Forms.Keys.Escape
                ' OrElse skips the message box entirely when confirmation is off; otherwise only a
                ' Yes answer closes the form.
                If QuiryWhenExit <> Enums.lbeYesNo.是 OrElse MsgBox("要退出吗？", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, m_App.MsgBoxTitle) = MsgBoxResult.Yes Then
                    m_Form.Close()
                End If
        End Select
    End Sub
    Private Sub OnFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
    End Sub
    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
    End Sub
End Class
