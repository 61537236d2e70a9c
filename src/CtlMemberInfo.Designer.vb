<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CtlMemberInfo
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.State = New System.Windows.Forms.Label
        Me.Cut_Off_Date = New System.Windows.Forms.Label
        Me.MemberGradeID = New System.Windows.Forms.Label
        Me.Birthday = New System.Windows.Forms.Label
        Me.MobilePhoneNo = New System.Windows.Forms.Label
        Me.MemberName = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.CardNo = New System.Windows.Forms.Label
        Me.StoredValueAmount = New System.Windows.Forms.Label
        Me.StoredScoreQty = New System.Windows.Forms.Label
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 6
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 78.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 78.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 78.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33332!))
        Me.TableLayoutPanel1.Controls.Add(Me.State, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Cut_Off_Date, 5, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.MemberGradeID, 3, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Birthday, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.MobilePhoneNo, 5, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.MemberName, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 4, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label8, 4, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label16, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label15, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label17, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label18, 4, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.CardNo, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.StoredValueAmount, 3, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.StoredScoreQty, 5, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(740, 114)
        Me.TableLayoutPanel1.TabIndex = 228
        '
        'State
        '
        Me.State.Dock = System.Windows.Forms.DockStyle.Top
        Me.State.Location = New System.Drawing.Point(81, 76)
        Me.State.Name = "State"
        Me.State.Size = New System.Drawing.Size(162, 23)
        Me.State.TabIndex = 233
        Me.State.Text = "CardNo"
        '
        'Cut_Off_Date
        '
        Me.Cut_Off_Date.Dock = System.Windows.Forms.DockStyle.Top
        Me.Cut_Off_Date.Location = New System.Drawing.Point(573, 38)
        Me.Cut_Off_Date.Name = "Cut_Off_Date"
        Me.Cut_Off_Date.Size = New System.Drawing.Size(164, 23)
        Me.Cut_Off_Date.TabIndex = 232
        Me.Cut_Off_Date.Text = "CardNo"
        '
        'MemberGradeID
        '
        Me.MemberGradeID.Dock = System.Windows.Forms.DockStyle.Top
        Me.MemberGradeID.ForeColor = System.Drawing.Color.Blue
        Me.MemberGradeID.Location = New System.Drawing.Point(327, 38)
        Me.MemberGradeID.Name = "MemberGradeID"
        Me.MemberGradeID.Size = New System.Drawing.Size(162, 23)
        Me.MemberGradeID.TabIndex = 231
        Me.MemberGradeID.Text = "CardNo"
        '
        'Birthday
        '
        Me.Birthday.Dock = System.Windows.Forms.DockStyle.Top
        Me.Birthday.Location = New System.Drawing.Point(81, 38)
        Me.Birthday.Name = "Birthday"
        Me.Birthday.Size = New System.Drawing.Size(162, 23)
        Me.Birthday.TabIndex = 230
        Me.Birthday.Text = "CardNo"
        '
        'MobilePhoneNo
        '
        Me.MobilePhoneNo.Dock = System.Windows.Forms.DockStyle.Top
        Me.MobilePhoneNo.Location = New System.Drawing.Point(573, 0)
        Me.MobilePhoneNo.Name = "MobilePhoneNo"
        Me.MobilePhoneNo.Size = New System.Drawing.Size(164, 23)
        Me.MobilePhoneNo.TabIndex = 229
        Me.MobilePhoneNo.Text = "CardNo"
        '
        'MemberName
        '
        Me.MemberName.Dock = System.Windows.Forms.DockStyle.Top
        Me.MemberName.Font = New System.Drawing.Font("Verdana", 12.0!)
        Me.MemberName.Location = New System.Drawing.Point(327, 0)
        Me.MemberName.Name = "MemberName"
        Me.MemberName.Size = New System.Drawing.Size(162, 23)
        Me.MemberName.TabIndex = 228
        Me.MemberName.Text = "CardNo"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 14)
        Me.Label1.TabIndex = 203
        Me.Label1.Text = "会员卡号："
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label6.Location = New System.Drawing.Point(495, 76)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(72, 14)
        Me.Label6.TabIndex = 226
        Me.Label6.Text = "当前积分："
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.Location = New System.Drawing.Point(249, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 14)
        Me.Label3.TabIndex = 204
        Me.Label3.Text = "会员姓名："
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label8.Location = New System.Drawing.Point(495, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(72, 14)
        Me.Label8.TabIndex = 212
        Me.Label8.Text = "手机号码："
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label16.Location = New System.Drawing.Point(249, 76)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(72, 14)
        Me.Label16.TabIndex = 221
        Me.Label16.Text = "帐户余额："
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label15.Location = New System.Drawing.Point(3, 76)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(72, 14)
        Me.Label15.TabIndex = 222
        Me.Label15.Text = "会员状态："
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label17.Location = New System.Drawing.Point(3, 38)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(72, 14)
        Me.Label17.TabIndex = 220
        Me.Label17.Text = "会员生日："
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label18.Location = New System.Drawing.Point(495, 38)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(72, 14)
        Me.Label18.TabIndex = 218
        Me.Label18.Text = "过期时间 ："
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label5.Location = New System.Drawing.Point(249, 38)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(72, 14)
        Me.Label5.TabIndex = 209
        Me.Label5.Text = "会员等级："
        '
        'CardNo
        '
        Me.CardNo.Dock = System.Windows.Forms.DockStyle.Top
        Me.CardNo.Font = New System.Drawing.Font("Verdana", 12.0!)
        Me.CardNo.Location = New System.Drawing.Point(81, 0)
        Me.CardNo.Name = "CardNo"
        Me.CardNo.Size = New System.Drawing.Size(162, 23)
        Me.CardNo.TabIndex = 227
        Me.CardNo.Text = "CardNo"
        '
        'StoredValueAmount
        '
        Me.StoredValueAmount.Dock = System.Windows.Forms.DockStyle.Top
        Me.StoredValueAmount.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StoredValueAmount.ForeColor = System.Drawing.Color.Red
        Me.StoredValueAmount.Location = New System.Drawing.Point(327, 76)
        Me.StoredValueAmount.Name = "StoredValueAmount"
        Me.StoredValueAmount.Size = New System.Drawing.Size(162, 23)
        Me.StoredValueAmount.TabIndex = 235
        Me.StoredValueAmount.Text = "CardNo"
        '
        'StoredScoreQty
        '
        Me.StoredScoreQty.Dock = System.Windows.Forms.DockStyle.Top
        Me.StoredScoreQty.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StoredScoreQty.ForeColor = System.Drawing.Color.Red
        Me.StoredScoreQty.Location = New System.Drawing.Point(573, 76)
        Me.StoredScoreQty.Name = "StoredScoreQty"
        Me.StoredScoreQty.Size = New System.Drawing.Size(164, 23)
        Me.StoredScoreQty.TabIndex = 234
        Me.StoredScoreQty.Text = "CardNo"
        '
        'CtlMemberInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "CtlMemberInfo"
        Me.Size = New System.Drawing.Size(740, 114)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents StoredValueAmount As System.Windows.Forms.Label
    Friend WithEvents StoredScoreQty As System.Windows.Forms.Label
    Friend WithEvents State As System.Windows.Forms.Label
    Friend WithEvents Cut_Off_Date As System.Windows.Forms.Label
    Friend WithEvents MemberGradeID As System.Windows.Forms.Label
    Friend WithEvents Birthday As System.Windows.Forms.Label
    Friend WithEvents MobilePhoneNo As System.Windows.Forms.Label
    Friend WithEvents MemberName As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CardNo As System.Windows.Forms.Label

End Class
