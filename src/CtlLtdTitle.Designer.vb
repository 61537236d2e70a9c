<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CtlLtdTitle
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
        CType(Me.picLtd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picLtd
        '
        Me.picLtd.Dock = System.Windows.Forms.DockStyle.Left
        Me.picLtd.Location = New System.Drawing.Point(0, 0)
        Me.picLtd.Margin = New System.Windows.Forms.Padding(3, 3, 3, 6)
        Me.picLtd.Name = "picLtd"
        Me.picLtd.Size = New System.Drawing.Size(60, 66)
        Me.picLtd.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picLtd.TabIndex = 0
        Me.picLtd.TabStop = False
        '
        'CtlLtdTitle
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.picLtd)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "CtlLtdTitle"
        Me.Size = New System.Drawing.Size(288, 66)
        CType(Me.picLtd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picLtd As System.Windows.Forms.PictureBox

End Class
