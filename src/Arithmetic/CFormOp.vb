' Shared helpers that set the enabled state of every control directly on a form, and set the
' form's background colour. Errors from either assignment are swallowed.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports System.Drawing

Namespace Arithmetic
    Public Class CFormOp


        Public Shared Sub EnabledFormControls(ByVal oForm As Form, ByVal bEnabled As Boolean)
            On Error Resume Next


            Dim oControl As Control


            For Each oControl In oForm.Controls
                oControl.Enabled = bEnabled

            Next

        End Sub

        Public Shared Sub SetFormBackcolor(ByVal oForm As Form, ByVal tColor As Color)


            ' Transparent is ignored and the current colour is kept.
            If tColor.Equals(Color.Transparent) Then
            Else
                On Error Resume Next
                oForm.BackColor = tColor
            End If

        End Sub
    End Class
End Namespace
