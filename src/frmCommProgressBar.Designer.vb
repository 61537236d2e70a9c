<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCommProgressBar
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker
        Me.Pb = New System.Windows.Forms.ProgressBar
        Me.lblStatusA = New System.Windows.Forms.Label
        Me.lblStatusB = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Pb
        '
        Me.Pb.Location = New System.Drawing.Point(12, 34)
        Me.Pb.Name = "Pb"
        Me.Pb.Size = New System.Drawing.Size(273, 25)
        Me.Pb.TabIndex = 0
        '
        'lblStatusA
        '
        Me.lblStatusA.AutoSize = True
        Me.lblStatusA.Location = New System.Drawing.Point(12, 12)
        Me.lblStatusA.Name = "lblStatusA"
        Me.lblStatusA.Size = New System.Drawing.Size(39, 13)
        Me.lblStatusA.TabIndex = 1
        Me.lblStatusA.Text = "Label1"
        '
        'lblStatusB
        '
        Me.lblStatusB.AutoSize = True
        Me.lblStatusB.Location = New System.Drawing.Point(12, 68)
        Me.lblStatusB.Name = "lblStatusB"
        Me.lblStatusB.Size = New System.Drawing.Size(39, 13)
        Me.lblStatusB.TabIndex = 2
        Me.lblStatusB.Text = "Label2"
        '
        'frmProgressBar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(297, 90)
        Me.Controls.Add(Me.lblStatusB)
        Me.Controls.Add(Me.lblStatusA)
        Me.Controls.Add(Me.Pb)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProgressBar"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents Pb As System.Windows.Forms.ProgressBar
    Friend WithEvents lblStatusA As System.Windows.Forms.Label
    Friend WithEvents lblStatusB As System.Windows.Forms.Label
End Class
