<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoginForm
    Inherits WeldaVan.UI.Forms.BaseForm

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
        Me.cbCancel = New System.Windows.Forms.Button()
        Me.cbLogin = New System.Windows.Forms.Button()
        Me.cmbProfiles = New System.Windows.Forms.ComboBox()
        Me.llAddNewProfile = New System.Windows.Forms.LinkLabel()
        Me.lblProfiles = New System.Windows.Forms.Label()
        Me.llRemove = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'cbCancel
        '
        Me.cbCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cbCancel.Location = New System.Drawing.Point(392, 91)
        Me.cbCancel.Name = "cbCancel"
        Me.cbCancel.Size = New System.Drawing.Size(75, 23)
        Me.cbCancel.TabIndex = 0
        Me.cbCancel.Text = "Cancel"
        Me.cbCancel.UseVisualStyleBackColor = True
        '
        'cbLogin
        '
        Me.cbLogin.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbLogin.Location = New System.Drawing.Point(311, 91)
        Me.cbLogin.Name = "cbLogin"
        Me.cbLogin.Size = New System.Drawing.Size(75, 23)
        Me.cbLogin.TabIndex = 1
        Me.cbLogin.Text = "Login"
        Me.cbLogin.UseVisualStyleBackColor = True
        '
        'cmbProfiles
        '
        Me.cmbProfiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbProfiles.FormattingEnabled = True
        Me.cmbProfiles.Location = New System.Drawing.Point(31, 34)
        Me.cmbProfiles.Name = "cmbProfiles"
        Me.cmbProfiles.Size = New System.Drawing.Size(436, 21)
        Me.cmbProfiles.TabIndex = 2
        '
        'llAddNewProfile
        '
        Me.llAddNewProfile.AutoSize = True
        Me.llAddNewProfile.Location = New System.Drawing.Point(28, 58)
        Me.llAddNewProfile.Name = "llAddNewProfile"
        Me.llAddNewProfile.Size = New System.Drawing.Size(90, 13)
        Me.llAddNewProfile.TabIndex = 3
        Me.llAddNewProfile.TabStop = True
        Me.llAddNewProfile.Text = "Add New Profile"
        '
        'lblProfiles
        '
        Me.lblProfiles.AutoSize = True
        Me.lblProfiles.Location = New System.Drawing.Point(28, 18)
        Me.lblProfiles.Name = "lblProfiles"
        Me.lblProfiles.Size = New System.Drawing.Size(40, 13)
        Me.lblProfiles.TabIndex = 4
        Me.lblProfiles.Text = "Profile"
        '
        'llRemove
        '
        Me.llRemove.AutoSize = True
        Me.llRemove.Location = New System.Drawing.Point(422, 58)
        Me.llRemove.Name = "llRemove"
        Me.llRemove.Size = New System.Drawing.Size(47, 13)
        Me.llRemove.TabIndex = 5
        Me.llRemove.TabStop = True
        Me.llRemove.Text = "Remove"
        '
        'LoginForm
        '
        Me.AcceptButton = Me.cbLogin
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cbCancel
        Me.ClientSize = New System.Drawing.Size(479, 126)
        Me.Controls.Add(Me.llRemove)
        Me.Controls.Add(Me.lblProfiles)
        Me.Controls.Add(Me.llAddNewProfile)
        Me.Controls.Add(Me.cmbProfiles)
        Me.Controls.Add(Me.cbLogin)
        Me.Controls.Add(Me.cbCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LoginForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Automation Manager Login"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbCancel As System.Windows.Forms.Button
    Friend WithEvents cbLogin As System.Windows.Forms.Button
    Friend WithEvents cmbProfiles As System.Windows.Forms.ComboBox
    Friend WithEvents llAddNewProfile As System.Windows.Forms.LinkLabel
    Friend WithEvents lblProfiles As System.Windows.Forms.Label
    Friend WithEvents llRemove As System.Windows.Forms.LinkLabel

End Class
