Imports WeldaVan.UI.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MonitorConfigManagerForm
    Inherits BaseForm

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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.llblRemoveProfile = New System.Windows.Forms.LinkLabel()
        Me.llblAddProfile = New System.Windows.Forms.LinkLabel()
        Me.lbSections = New System.Windows.Forms.ListBox()
        Me.gpbOptions = New System.Windows.Forms.GroupBox()
        Me.pnlGlobal = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkEnableLogging = New System.Windows.Forms.CheckBox()
        Me.nudRamWarning = New System.Windows.Forms.NumericUpDown()
        Me.cmbRamCritical = New System.Windows.Forms.ComboBox()
        Me.cmbRamWarning = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.nudRamCritical = New System.Windows.Forms.NumericUpDown()
        Me.pnlProfile = New System.Windows.Forms.Panel()
        Me.lblProfile = New System.Windows.Forms.Label()
        Me.chkEnableEmails = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.nudInterval = New System.Windows.Forms.NumericUpDown()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.pnlEmails = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtEmails = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblPublisher = New System.Windows.Forms.Label()
        Me.txtPublisher = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        Me.gpbOptions.SuspendLayout()
        Me.pnlGlobal.SuspendLayout()
        CType(Me.nudRamWarning, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRamCritical, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlProfile.SuspendLayout()
        CType(Me.nudInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlEmails.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.llblRemoveProfile)
        Me.GroupBox1.Controls.Add(Me.llblAddProfile)
        Me.GroupBox1.Controls.Add(Me.lbSections)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(194, 279)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Config Section"
        '
        'llblRemoveProfile
        '
        Me.llblRemoveProfile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.llblRemoveProfile.AutoSize = True
        Me.llblRemoveProfile.Location = New System.Drawing.Point(100, 251)
        Me.llblRemoveProfile.Name = "llblRemoveProfile"
        Me.llblRemoveProfile.Size = New System.Drawing.Size(83, 13)
        Me.llblRemoveProfile.TabIndex = 2
        Me.llblRemoveProfile.TabStop = True
        Me.llblRemoveProfile.Text = "Remove Profile"
        '
        'llblAddProfile
        '
        Me.llblAddProfile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.llblAddProfile.AutoSize = True
        Me.llblAddProfile.Location = New System.Drawing.Point(13, 251)
        Me.llblAddProfile.Name = "llblAddProfile"
        Me.llblAddProfile.Size = New System.Drawing.Size(64, 13)
        Me.llblAddProfile.TabIndex = 1
        Me.llblAddProfile.TabStop = True
        Me.llblAddProfile.Text = "Add Profile"
        '
        'lbSections
        '
        Me.lbSections.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbSections.FormattingEnabled = True
        Me.lbSections.Items.AddRange(New Object() {"Global Settings"})
        Me.lbSections.Location = New System.Drawing.Point(16, 27)
        Me.lbSections.Name = "lbSections"
        Me.lbSections.Size = New System.Drawing.Size(163, 212)
        Me.lbSections.TabIndex = 0
        '
        'gpbOptions
        '
        Me.gpbOptions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpbOptions.Controls.Add(Me.pnlProfile)
        Me.gpbOptions.Controls.Add(Me.pnlGlobal)
        Me.gpbOptions.Controls.Add(Me.pnlEmails)
        Me.gpbOptions.Location = New System.Drawing.Point(212, 12)
        Me.gpbOptions.Name = "gpbOptions"
        Me.gpbOptions.Size = New System.Drawing.Size(407, 279)
        Me.gpbOptions.TabIndex = 1
        Me.gpbOptions.TabStop = False
        Me.gpbOptions.Text = "Options"
        '
        'pnlGlobal
        '
        Me.pnlGlobal.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.pnlGlobal.Controls.Add(Me.Label1)
        Me.pnlGlobal.Controls.Add(Me.chkEnableLogging)
        Me.pnlGlobal.Controls.Add(Me.nudRamWarning)
        Me.pnlGlobal.Controls.Add(Me.cmbRamCritical)
        Me.pnlGlobal.Controls.Add(Me.cmbRamWarning)
        Me.pnlGlobal.Controls.Add(Me.Label2)
        Me.pnlGlobal.Controls.Add(Me.nudRamCritical)
        Me.pnlGlobal.Location = New System.Drawing.Point(12, 24)
        Me.pnlGlobal.Name = "pnlGlobal"
        Me.pnlGlobal.Size = New System.Drawing.Size(382, 87)
        Me.pnlGlobal.TabIndex = 2
        Me.pnlGlobal.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(33, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(126, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "RAM Warning Threshold:"
        '
        'chkEnableLogging
        '
        Me.chkEnableLogging.AutoSize = True
        Me.chkEnableLogging.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkEnableLogging.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.chkEnableLogging.Location = New System.Drawing.Point(75, 61)
        Me.chkEnableLogging.Name = "chkEnableLogging"
        Me.chkEnableLogging.Size = New System.Drawing.Size(102, 17)
        Me.chkEnableLogging.TabIndex = 2
        Me.chkEnableLogging.Text = "Enable Logging:"
        Me.chkEnableLogging.UseVisualStyleBackColor = True
        Me.chkEnableLogging.Visible = False
        '
        'nudRamWarning
        '
        Me.nudRamWarning.DecimalPlaces = 1
        Me.nudRamWarning.Location = New System.Drawing.Point(163, 7)
        Me.nudRamWarning.Name = "nudRamWarning"
        Me.nudRamWarning.Size = New System.Drawing.Size(56, 22)
        Me.nudRamWarning.TabIndex = 3
        Me.nudRamWarning.Value = New Decimal(New Integer() {85, 0, 0, 0})
        '
        'cmbRamCritical
        '
        Me.cmbRamCritical.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRamCritical.FormattingEnabled = True
        Me.cmbRamCritical.Items.AddRange(New Object() {"%", "GB"})
        Me.cmbRamCritical.Location = New System.Drawing.Point(225, 34)
        Me.cmbRamCritical.Name = "cmbRamCritical"
        Me.cmbRamCritical.Size = New System.Drawing.Size(41, 21)
        Me.cmbRamCritical.TabIndex = 7
        '
        'cmbRamWarning
        '
        Me.cmbRamWarning.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRamWarning.FormattingEnabled = True
        Me.cmbRamWarning.Items.AddRange(New Object() {"%", "GB"})
        Me.cmbRamWarning.Location = New System.Drawing.Point(225, 7)
        Me.cmbRamWarning.Name = "cmbRamWarning"
        Me.cmbRamWarning.Size = New System.Drawing.Size(41, 21)
        Me.cmbRamWarning.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(41, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(118, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "RAM Critical Threshold:"
        '
        'nudRamCritical
        '
        Me.nudRamCritical.DecimalPlaces = 1
        Me.nudRamCritical.Location = New System.Drawing.Point(163, 35)
        Me.nudRamCritical.Name = "nudRamCritical"
        Me.nudRamCritical.Size = New System.Drawing.Size(56, 22)
        Me.nudRamCritical.TabIndex = 6
        Me.nudRamCritical.Value = New Decimal(New Integer() {85, 0, 0, 0})
        '
        'pnlProfile
        '
        Me.pnlProfile.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.pnlProfile.Controls.Add(Me.lblPublisher)
        Me.pnlProfile.Controls.Add(Me.txtPublisher)
        Me.pnlProfile.Controls.Add(Me.lblProfile)
        Me.pnlProfile.Controls.Add(Me.chkEnableEmails)
        Me.pnlProfile.Controls.Add(Me.Label6)
        Me.pnlProfile.Controls.Add(Me.lblPassword)
        Me.pnlProfile.Controls.Add(Me.nudInterval)
        Me.pnlProfile.Controls.Add(Me.txtPassword)
        Me.pnlProfile.Controls.Add(Me.txtUser)
        Me.pnlProfile.Controls.Add(Me.lblUserName)
        Me.pnlProfile.Controls.Add(Me.Label3)
        Me.pnlProfile.Location = New System.Drawing.Point(12, 24)
        Me.pnlProfile.Name = "pnlProfile"
        Me.pnlProfile.Size = New System.Drawing.Size(382, 230)
        Me.pnlProfile.TabIndex = 0
        Me.pnlProfile.Visible = False
        '
        'lblProfile
        '
        Me.lblProfile.AutoSize = True
        Me.lblProfile.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProfile.Location = New System.Drawing.Point(160, 10)
        Me.lblProfile.Name = "lblProfile"
        Me.lblProfile.Size = New System.Drawing.Size(25, 13)
        Me.lblProfile.TabIndex = 11
        Me.lblProfile.Text = "N/A"
        '
        'chkEnableEmails
        '
        Me.chkEnableEmails.AutoSize = True
        Me.chkEnableEmails.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkEnableEmails.Checked = True
        Me.chkEnableEmails.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkEnableEmails.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.chkEnableEmails.Location = New System.Drawing.Point(91, 141)
        Me.chkEnableEmails.Name = "chkEnableEmails"
        Me.chkEnableEmails.Size = New System.Drawing.Size(94, 17)
        Me.chkEnableEmails.TabIndex = 3
        Me.chkEnableEmails.Text = "Enable Emails:"
        Me.chkEnableEmails.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(53, 166)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(114, 13)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "Email Interval (hours):"
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPassword.Location = New System.Drawing.Point(102, 66)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(57, 13)
        Me.lblPassword.TabIndex = 7
        Me.lblPassword.Text = "Password:"
        '
        'nudInterval
        '
        Me.nudInterval.DecimalPlaces = 1
        Me.nudInterval.Location = New System.Drawing.Point(171, 164)
        Me.nudInterval.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.nudInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudInterval.Name = "nudInterval"
        Me.nudInterval.Size = New System.Drawing.Size(87, 22)
        Me.nudInterval.TabIndex = 4
        Me.nudInterval.Value = New Decimal(New Integer() {6, 0, 0, 0})
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(163, 63)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(185, 22)
        Me.txtPassword.TabIndex = 1
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'txtUser
        '
        Me.txtUser.Location = New System.Drawing.Point(163, 35)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(185, 22)
        Me.txtUser.TabIndex = 0
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserName.Location = New System.Drawing.Point(100, 38)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(59, 13)
        Me.lblUserName.TabIndex = 4
        Me.lblUserName.Text = "Username:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(118, 11)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Profile:"
        '
        'pnlEmails
        '
        Me.pnlEmails.Controls.Add(Me.Label7)
        Me.pnlEmails.Controls.Add(Me.txtEmails)
        Me.pnlEmails.Location = New System.Drawing.Point(12, 24)
        Me.pnlEmails.Name = "pnlEmails"
        Me.pnlEmails.Size = New System.Drawing.Size(382, 230)
        Me.pnlEmails.TabIndex = 4
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(3, 7)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(160, 13)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Enter one email address per line"
        '
        'txtEmails
        '
        Me.txtEmails.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEmails.Location = New System.Drawing.Point(3, 26)
        Me.txtEmails.Multiline = True
        Me.txtEmails.Name = "txtEmails"
        Me.txtEmails.Size = New System.Drawing.Size(376, 200)
        Me.txtEmails.TabIndex = 6
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(463, 297)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 29)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(544, 297)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 29)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblPublisher
        '
        Me.lblPublisher.AutoSize = True
        Me.lblPublisher.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPublisher.Location = New System.Drawing.Point(102, 94)
        Me.lblPublisher.Name = "lblPublisher"
        Me.lblPublisher.Size = New System.Drawing.Size(54, 13)
        Me.lblPublisher.TabIndex = 13
        Me.lblPublisher.Text = "Publisher:"
        '
        'txtPublisher
        '
        Me.txtPublisher.Location = New System.Drawing.Point(163, 91)
        Me.txtPublisher.Name = "txtPublisher"
        Me.txtPublisher.Size = New System.Drawing.Size(185, 22)
        Me.txtPublisher.TabIndex = 2
        '
        'MonitorConfigManagerForm
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(632, 338)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.gpbOptions)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "MonitorConfigManagerForm"
        Me.Text = "Monitor Config Manager"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.gpbOptions.ResumeLayout(False)
        Me.pnlGlobal.ResumeLayout(False)
        Me.pnlGlobal.PerformLayout()
        CType(Me.nudRamWarning, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRamCritical, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlProfile.ResumeLayout(False)
        Me.pnlProfile.PerformLayout()
        CType(Me.nudInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlEmails.ResumeLayout(False)
        Me.pnlEmails.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lbSections As System.Windows.Forms.ListBox
    Friend WithEvents llblAddProfile As System.Windows.Forms.LinkLabel
    Friend WithEvents llblRemoveProfile As System.Windows.Forms.LinkLabel
    Friend WithEvents gpbOptions As System.Windows.Forms.GroupBox
    Friend WithEvents cmbRamWarning As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents nudRamWarning As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmbRamCritical As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents nudRamCritical As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkEnableLogging As System.Windows.Forms.CheckBox
    Friend WithEvents pnlGlobal As System.Windows.Forms.Panel
    Friend WithEvents pnlProfile As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents nudInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkEnableEmails As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pnlEmails As System.Windows.Forms.Panel
    Friend WithEvents txtEmails As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblProfile As System.Windows.Forms.Label
    Friend WithEvents lblPublisher As System.Windows.Forms.Label
    Friend WithEvents txtPublisher As System.Windows.Forms.TextBox

End Class
