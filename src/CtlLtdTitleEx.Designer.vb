<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CtlLtdTitleEx
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.picLtd = New System.Windows.Forms.PictureBox
        Me.picMiddle = New System.Windows.Forms.PictureBox
        CType(Me.picLtd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picMiddle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picLtd
        '
        Me.picLtd.Dock = System.Windows.Forms.DockStyle.Left
        Me.picLtd.Location = New System.Drawing.Point(0, 0)
        Me.picLtd.Margin = New System.Windows.Forms.Padding(3, 3, 3, 6)
        Me.picLtd.Name = "picLtd"
        Me.picLtd.Size = New System.Drawing.Size(60, 57)
        Me.picLtd.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picLtd.TabIndex = 1
        Me.picLtd.TabStop = False
        '
        'picMiddle
        '
        Me.picMiddle.Location = New System.Drawing.Point(173, 0)
        Me.picMiddle.Margin = New System.Windows.Forms.Padding(3, 3, 3, 6)
        Me.picMiddle.Name = "picMiddle"
        Me.picMiddle.Size = New System.Drawing.Size(60, 57)
        Me.picMiddle.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picMiddle.TabIndex = 2
        Me.picMiddle.TabStop = False
        '
        'CtlLtdTitleEx
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Controls.Add(Me.picMiddle)
        Me.Controls.Add(Me.picLtd)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "CtlLtdTitleEx"
        Me.Size = New System.Drawing.Size(365, 57)
        CType(Me.picLtd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picMiddle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picLtd As System.Windows.Forms.PictureBox
    Friend WithEvents picMiddle As System.Windows.Forms.PictureBox

End Class
