<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ServiceUserLogin
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.cbOk = New System.Windows.Forms.Button()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtAccount = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.rbOtherAccount = New System.Windows.Forms.RadioButton()
        Me.rbLocalSystem = New System.Windows.Forms.RadioButton()
        Me.SuspendLayout()
        '
        'cbOk
        '
        Me.cbOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbOk.Location = New System.Drawing.Point(281, 127)
        Me.cbOk.Name = "cbOk"
        Me.cbOk.Size = New System.Drawing.Size(75, 23)
        Me.cbOk.TabIndex = 1
        Me.cbOk.Text = "OK"
        Me.cbOk.UseVisualStyleBackColor = True
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Enabled = False
        Me.lblPassword.Location = New System.Drawing.Point(44, 97)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(56, 13)
        Me.lblPassword.TabIndex = 11
        Me.lblPassword.Text = "Password:"
        '
        'txtPassword
        '
        Me.txtPassword.Enabled = False
        Me.txtPassword.Location = New System.Drawing.Point(141, 94)
        Me.txtPassword.MaxLength = 100
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(214, 20)
        Me.txtPassword.TabIndex = 10
        '
        'txtAccount
        '
        Me.txtAccount.Enabled = False
        Me.txtAccount.Location = New System.Drawing.Point(141, 68)
        Me.txtAccount.MaxLength = 100
        Me.txtAccount.Name = "txtAccount"
        Me.txtAccount.Size = New System.Drawing.Size(214, 20)
        Me.txtAccount.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(24, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(99, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Run the service as:"
        '
        'rbOtherAccount
        '
        Me.rbOtherAccount.AutoSize = True
        Me.rbOtherAccount.Location = New System.Drawing.Point(27, 69)
        Me.rbOtherAccount.Name = "rbOtherAccount"
        Me.rbOtherAccount.Size = New System.Drawing.Size(108, 17)
        Me.rbOtherAccount.TabIndex = 7
        Me.rbOtherAccount.Text = "Another Account:"
        Me.rbOtherAccount.UseVisualStyleBackColor = True
        '
        'rbLocalSystem
        '
        Me.rbLocalSystem.AutoSize = True
        Me.rbLocalSystem.Checked = True
        Me.rbLocalSystem.Location = New System.Drawing.Point(27, 46)
        Me.rbLocalSystem.Name = "rbLocalSystem"
        Me.rbLocalSystem.Size = New System.Drawing.Size(131, 17)
        Me.rbLocalSystem.TabIndex = 6
        Me.rbLocalSystem.TabStop = True
        Me.rbLocalSystem.Text = "Local System Account"
        Me.rbLocalSystem.UseVisualStyleBackColor = True
        '
        'ServiceUserLogin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(368, 162)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtAccount)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.rbOtherAccount)
        Me.Controls.Add(Me.rbLocalSystem)
        Me.Controls.Add(Me.cbOk)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ServiceUserLogin"
        Me.ShowIcon = False
        Me.Text = "Service User Login"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cbOk As Button
    Friend WithEvents lblPassword As Label
    Friend WithEvents txtPassword As TextBox
    Friend WithEvents txtAccount As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents rbOtherAccount As RadioButton
    Friend WithEvents rbLocalSystem As RadioButton
End Class
