<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditAccountDialog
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
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lblAccountCode = New System.Windows.Forms.Label()
        Me.txtAccountCode = New System.Windows.Forms.TextBox()
        Me.lblAccountName = New System.Windows.Forms.Label()
        Me.txtAccountName = New System.Windows.Forms.TextBox()
        Me.lblPhone = New System.Windows.Forms.Label()
        Me.txtPhone = New System.Windows.Forms.TextBox()
        Me.lblFax = New System.Windows.Forms.Label()
        Me.txtFax = New System.Windows.Forms.TextBox()
        Me.lblAddress1 = New System.Windows.Forms.Label()
        Me.txtAddress1 = New System.Windows.Forms.TextBox()
        Me.lblAddress2 = New System.Windows.Forms.Label()
        Me.txtAddress2 = New System.Windows.Forms.TextBox()
        Me.lblAddress3 = New System.Windows.Forms.Label()
        Me.txtAddress3 = New System.Windows.Forms.TextBox()
        Me.lblAddress4 = New System.Windows.Forms.Label()
        Me.txtAddress4 = New System.Windows.Forms.TextBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.grpAccount = New System.Windows.Forms.GroupBox()
        Me.grpContact = New System.Windows.Forms.GroupBox()
        Me.txtPostcode = New System.Windows.Forms.TextBox()
        Me.txtAddress5 = New System.Windows.Forms.TextBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.lblPostcode = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblAddress5 = New System.Windows.Forms.Label()
        Me.grpPhone = New System.Windows.Forms.GroupBox()
        Me.txtMobile = New System.Windows.Forms.TextBox()
        Me.lblMobile = New System.Windows.Forms.Label()
        Me.grpAccount.SuspendLayout()
        Me.grpContact.SuspendLayout()
        Me.grpPhone.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(355, 198)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'lblAccountCode
        '
        Me.lblAccountCode.AutoSize = True
        Me.lblAccountCode.Location = New System.Drawing.Point(19, 22)
        Me.lblAccountCode.Name = "lblAccountCode"
        Me.lblAccountCode.Size = New System.Drawing.Size(78, 13)
        Me.lblAccountCode.TabIndex = 0
        Me.lblAccountCode.Text = "Account Code:"
        '
        'txtAccountCode
        '
        Me.txtAccountCode.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtAccountCode.Location = New System.Drawing.Point(103, 19)
        Me.txtAccountCode.MaxLength = 6
        Me.txtAccountCode.Name = "txtAccountCode"
        Me.txtAccountCode.Size = New System.Drawing.Size(147, 20)
        Me.txtAccountCode.TabIndex = 1
        '
        'lblAccountName
        '
        Me.lblAccountName.AutoSize = True
        Me.lblAccountName.Location = New System.Drawing.Point(16, 48)
        Me.lblAccountName.Name = "lblAccountName"
        Me.lblAccountName.Size = New System.Drawing.Size(81, 13)
        Me.lblAccountName.TabIndex = 2
        Me.lblAccountName.Text = "Account Name:"
        '
        'txtAccountName
        '
        Me.txtAccountName.Location = New System.Drawing.Point(103, 45)
        Me.txtAccountName.MaxLength = 45
        Me.txtAccountName.Name = "txtAccountName"
        Me.txtAccountName.Size = New System.Drawing.Size(147, 20)
        Me.txtAccountName.TabIndex = 3
        '
        'lblPhone
        '
        Me.lblPhone.AutoSize = True
        Me.lblPhone.Location = New System.Drawing.Point(14, 22)
        Me.lblPhone.Name = "lblPhone"
        Me.lblPhone.Size = New System.Drawing.Size(41, 13)
        Me.lblPhone.TabIndex = 0
        Me.lblPhone.Text = "Phone:"
        '
        'txtPhone
        '
        Me.txtPhone.Location = New System.Drawing.Point(61, 19)
        Me.txtPhone.MaxLength = 30
        Me.txtPhone.Name = "txtPhone"
        Me.txtPhone.Size = New System.Drawing.Size(189, 20)
        Me.txtPhone.TabIndex = 1
        '
        'lblFax
        '
        Me.lblFax.AutoSize = True
        Me.lblFax.Location = New System.Drawing.Point(28, 48)
        Me.lblFax.Name = "lblFax"
        Me.lblFax.Size = New System.Drawing.Size(27, 13)
        Me.lblFax.TabIndex = 2
        Me.lblFax.Text = "Fax:"
        '
        'txtFax
        '
        Me.txtFax.Location = New System.Drawing.Point(61, 45)
        Me.txtFax.MaxLength = 30
        Me.txtFax.Name = "txtFax"
        Me.txtFax.Size = New System.Drawing.Size(189, 20)
        Me.txtFax.TabIndex = 3
        '
        'lblAddress1
        '
        Me.lblAddress1.AutoSize = True
        Me.lblAddress1.Location = New System.Drawing.Point(8, 52)
        Me.lblAddress1.Name = "lblAddress1"
        Me.lblAddress1.Size = New System.Drawing.Size(57, 13)
        Me.lblAddress1.TabIndex = 2
        Me.lblAddress1.Text = "Address 1:"
        '
        'txtAddress1
        '
        Me.txtAddress1.Location = New System.Drawing.Point(69, 48)
        Me.txtAddress1.MaxLength = 30
        Me.txtAddress1.Name = "txtAddress1"
        Me.txtAddress1.Size = New System.Drawing.Size(161, 20)
        Me.txtAddress1.TabIndex = 3
        '
        'lblAddress2
        '
        Me.lblAddress2.AutoSize = True
        Me.lblAddress2.Location = New System.Drawing.Point(8, 71)
        Me.lblAddress2.Name = "lblAddress2"
        Me.lblAddress2.Size = New System.Drawing.Size(57, 13)
        Me.lblAddress2.TabIndex = 4
        Me.lblAddress2.Text = "Address 2:"
        '
        'txtAddress2
        '
        Me.txtAddress2.Location = New System.Drawing.Point(69, 67)
        Me.txtAddress2.MaxLength = 30
        Me.txtAddress2.Name = "txtAddress2"
        Me.txtAddress2.Size = New System.Drawing.Size(161, 20)
        Me.txtAddress2.TabIndex = 5
        '
        'lblAddress3
        '
        Me.lblAddress3.AutoSize = True
        Me.lblAddress3.Location = New System.Drawing.Point(8, 90)
        Me.lblAddress3.Name = "lblAddress3"
        Me.lblAddress3.Size = New System.Drawing.Size(57, 13)
        Me.lblAddress3.TabIndex = 6
        Me.lblAddress3.Text = "Address 3:"
        '
        'txtAddress3
        '
        Me.txtAddress3.Location = New System.Drawing.Point(69, 86)
        Me.txtAddress3.MaxLength = 30
        Me.txtAddress3.Name = "txtAddress3"
        Me.txtAddress3.Size = New System.Drawing.Size(161, 20)
        Me.txtAddress3.TabIndex = 7
        '
        'lblAddress4
        '
        Me.lblAddress4.AutoSize = True
        Me.lblAddress4.Location = New System.Drawing.Point(8, 109)
        Me.lblAddress4.Name = "lblAddress4"
        Me.lblAddress4.Size = New System.Drawing.Size(57, 13)
        Me.lblAddress4.TabIndex = 8
        Me.lblAddress4.Text = "Address 4:"
        '
        'txtAddress4
        '
        Me.txtAddress4.Location = New System.Drawing.Point(69, 105)
        Me.txtAddress4.MaxLength = 30
        Me.txtAddress4.Name = "txtAddress4"
        Me.txtAddress4.Size = New System.Drawing.Size(161, 20)
        Me.txtAddress4.TabIndex = 9
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(439, 198)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'grpAccount
        '
        Me.grpAccount.Controls.Add(Me.txtAccountCode)
        Me.grpAccount.Controls.Add(Me.lblAccountCode)
        Me.grpAccount.Controls.Add(Me.lblAccountName)
        Me.grpAccount.Controls.Add(Me.txtAccountName)
        Me.grpAccount.Location = New System.Drawing.Point(12, 12)
        Me.grpAccount.Name = "grpAccount"
        Me.grpAccount.Size = New System.Drawing.Size(259, 75)
        Me.grpAccount.TabIndex = 0
        Me.grpAccount.TabStop = False
        Me.grpAccount.Text = "Account"
        '
        'grpContact
        '
        Me.grpContact.Controls.Add(Me.txtPostcode)
        Me.grpContact.Controls.Add(Me.txtAddress5)
        Me.grpContact.Controls.Add(Me.txtAddress4)
        Me.grpContact.Controls.Add(Me.lblName)
        Me.grpContact.Controls.Add(Me.lblAddress1)
        Me.grpContact.Controls.Add(Me.lblPostcode)
        Me.grpContact.Controls.Add(Me.txtName)
        Me.grpContact.Controls.Add(Me.lblAddress5)
        Me.grpContact.Controls.Add(Me.txtAddress1)
        Me.grpContact.Controls.Add(Me.lblAddress4)
        Me.grpContact.Controls.Add(Me.lblAddress2)
        Me.grpContact.Controls.Add(Me.txtAddress3)
        Me.grpContact.Controls.Add(Me.txtAddress2)
        Me.grpContact.Controls.Add(Me.lblAddress3)
        Me.grpContact.Location = New System.Drawing.Point(277, 12)
        Me.grpContact.Name = "grpContact"
        Me.grpContact.Size = New System.Drawing.Size(238, 178)
        Me.grpContact.TabIndex = 2
        Me.grpContact.TabStop = False
        Me.grpContact.Text = "Contact"
        '
        'txtPostcode
        '
        Me.txtPostcode.Location = New System.Drawing.Point(69, 152)
        Me.txtPostcode.MaxLength = 20
        Me.txtPostcode.Name = "txtPostcode"
        Me.txtPostcode.Size = New System.Drawing.Size(161, 20)
        Me.txtPostcode.TabIndex = 13
        '
        'txtAddress5
        '
        Me.txtAddress5.Location = New System.Drawing.Point(69, 124)
        Me.txtAddress5.MaxLength = 30
        Me.txtAddress5.Name = "txtAddress5"
        Me.txtAddress5.Size = New System.Drawing.Size(161, 20)
        Me.txtAddress5.TabIndex = 11
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(27, 23)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(38, 13)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Name:"
        '
        'lblPostcode
        '
        Me.lblPostcode.AutoSize = True
        Me.lblPostcode.Location = New System.Drawing.Point(6, 155)
        Me.lblPostcode.Name = "lblPostcode"
        Me.lblPostcode.Size = New System.Drawing.Size(59, 13)
        Me.lblPostcode.TabIndex = 12
        Me.lblPostcode.Text = "Post Code:"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(69, 19)
        Me.txtName.MaxLength = 25
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(161, 20)
        Me.txtName.TabIndex = 1
        '
        'lblAddress5
        '
        Me.lblAddress5.AutoSize = True
        Me.lblAddress5.Location = New System.Drawing.Point(8, 128)
        Me.lblAddress5.Name = "lblAddress5"
        Me.lblAddress5.Size = New System.Drawing.Size(57, 13)
        Me.lblAddress5.TabIndex = 10
        Me.lblAddress5.Text = "Address 5:"
        '
        'grpPhone
        '
        Me.grpPhone.Controls.Add(Me.txtPhone)
        Me.grpPhone.Controls.Add(Me.lblPhone)
        Me.grpPhone.Controls.Add(Me.txtMobile)
        Me.grpPhone.Controls.Add(Me.lblMobile)
        Me.grpPhone.Controls.Add(Me.txtFax)
        Me.grpPhone.Controls.Add(Me.lblFax)
        Me.grpPhone.Location = New System.Drawing.Point(12, 93)
        Me.grpPhone.Name = "grpPhone"
        Me.grpPhone.Size = New System.Drawing.Size(259, 97)
        Me.grpPhone.TabIndex = 1
        Me.grpPhone.TabStop = False
        Me.grpPhone.Text = "Phone"
        '
        'txtMobile
        '
        Me.txtMobile.Location = New System.Drawing.Point(61, 70)
        Me.txtMobile.MaxLength = 30
        Me.txtMobile.Name = "txtMobile"
        Me.txtMobile.Size = New System.Drawing.Size(189, 20)
        Me.txtMobile.TabIndex = 5
        '
        'lblMobile
        '
        Me.lblMobile.AutoSize = True
        Me.lblMobile.Location = New System.Drawing.Point(14, 73)
        Me.lblMobile.Name = "lblMobile"
        Me.lblMobile.Size = New System.Drawing.Size(41, 13)
        Me.lblMobile.TabIndex = 4
        Me.lblMobile.Text = "Mobile:"
        '
        'EditAccountDialog
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(526, 233)
        Me.Controls.Add(Me.grpPhone)
        Me.Controls.Add(Me.grpContact)
        Me.Controls.Add(Me.grpAccount)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EditAccountDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Create New Account..."
        Me.grpAccount.ResumeLayout(False)
        Me.grpAccount.PerformLayout()
        Me.grpContact.ResumeLayout(False)
        Me.grpContact.PerformLayout()
        Me.grpPhone.ResumeLayout(False)
        Me.grpPhone.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdOK As Button
    Friend WithEvents lblAccountCode As Label
    Friend WithEvents txtAccountCode As TextBox
    Friend WithEvents lblAccountName As Label
    Friend WithEvents txtAccountName As TextBox
    Friend WithEvents lblPhone As Label
    Friend WithEvents txtPhone As TextBox
    Friend WithEvents lblFax As Label
    Friend WithEvents txtFax As TextBox
    Friend WithEvents lblAddress1 As Label
    Friend WithEvents txtAddress1 As TextBox
    Friend WithEvents lblAddress2 As Label
    Friend WithEvents txtAddress2 As TextBox
    Friend WithEvents lblAddress3 As Label
    Friend WithEvents txtAddress3 As TextBox
    Friend WithEvents lblAddress4 As Label
    Friend WithEvents txtAddress4 As TextBox
    Friend WithEvents cmdCancel As Button
    Friend WithEvents grpAccount As GroupBox
    Friend WithEvents grpContact As GroupBox
    Friend WithEvents txtPostcode As TextBox
    Friend WithEvents lblPostcode As Label
    Friend WithEvents lblName As Label
    Friend WithEvents txtName As TextBox
    Friend WithEvents txtAddress5 As TextBox
    Friend WithEvents lblAddress5 As Label
    Friend WithEvents grpPhone As GroupBox
    Friend WithEvents txtMobile As TextBox
    Friend WithEvents lblMobile As Label
End Class
