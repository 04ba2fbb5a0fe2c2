Namespace Common
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DivisionImportItemSettingsControl
    Inherits WeldaVan.Integration.IntegrationItemSettingsControl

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
        Me.components = New System.ComponentModel.Container()
        Me.cmbAccountManager = New System.Windows.Forms.ComboBox()
        Me.chkQuarantine = New System.Windows.Forms.CheckBox()
        Me.cmbCompanyType = New System.Windows.Forms.ComboBox()
        Me.lblAccountManager = New System.Windows.Forms.Label()
        Me.lblCompanyType = New System.Windows.Forms.Label()
        Me.lblRoleCode = New System.Windows.Forms.Label()
        Me.cmbRoleCode = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'cmbAccountManager
        '
        Me.cmbAccountManager.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbAccountManager.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAccountManager.FormattingEnabled = True
        Me.cmbAccountManager.Location = New System.Drawing.Point(535, 1)
        Me.cmbAccountManager.Name = "cmbAccountManager"
        Me.cmbAccountManager.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbAccountManager.Size = New System.Drawing.Size(149, 21)
        Me.cmbAccountManager.TabIndex = 1
        '
        'chkQuarantine
        '
        Me.chkQuarantine.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkQuarantine.AutoSize = True
        Me.chkQuarantine.Location = New System.Drawing.Point(114, 3)
        Me.chkQuarantine.Name = "chkQuarantine"
        Me.chkQuarantine.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkQuarantine.Size = New System.Drawing.Size(78, 17)
        Me.chkQuarantine.TabIndex = 2
        Me.chkQuarantine.Text = "Quarantine"
        Me.chkQuarantine.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkQuarantine.UseVisualStyleBackColor = True
        '
        'cmbCompanyType
        '
        Me.cmbCompanyType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCompanyType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCompanyType.FormattingEnabled = True
        Me.cmbCompanyType.Location = New System.Drawing.Point(283, 1)
        Me.cmbCompanyType.Name = "cmbCompanyType"
        Me.cmbCompanyType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbCompanyType.Size = New System.Drawing.Size(149, 21)
        Me.cmbCompanyType.TabIndex = 3
        '
        'lblAccountManager
        '
        Me.lblAccountManager.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAccountManager.AutoSize = True
        Me.lblAccountManager.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAccountManager.Location = New System.Drawing.Point(438, 4)
        Me.lblAccountManager.Name = "lblAccountManager"
        Me.lblAccountManager.Size = New System.Drawing.Size(91, 13)
        Me.lblAccountManager.TabIndex = 4
        Me.lblAccountManager.Text = "Account Manager"
        '
        'lblCompanyType
        '
        Me.lblCompanyType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCompanyType.AutoSize = True
        Me.lblCompanyType.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompanyType.Location = New System.Drawing.Point(198, 4)
        Me.lblCompanyType.Name = "lblCompanyType"
        Me.lblCompanyType.Size = New System.Drawing.Size(79, 13)
        Me.lblCompanyType.TabIndex = 5
        Me.lblCompanyType.Text = "Company Type"
        '
        'lblRoleCode
        '
        Me.lblRoleCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRoleCode.AutoSize = True
        Me.lblRoleCode.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRoleCode.Location = New System.Drawing.Point(460, 29)
        Me.lblRoleCode.Name = "lblRoleCode"
        Me.lblRoleCode.Size = New System.Drawing.Size(69, 13)
        Me.lblRoleCode.TabIndex = 7
        Me.lblRoleCode.Text = "Contact Role" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'cmbRoleCode
        '
        Me.cmbRoleCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbRoleCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRoleCode.FormattingEnabled = True
        Me.cmbRoleCode.Location = New System.Drawing.Point(535, 26)
        Me.cmbRoleCode.Name = "cmbRoleCode"
        Me.cmbRoleCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbRoleCode.Size = New System.Drawing.Size(149, 21)
        Me.cmbRoleCode.TabIndex = 6
        '
        'DivisionImportItemSettingsControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblRoleCode)
        Me.Controls.Add(Me.cmbRoleCode)
        Me.Controls.Add(Me.lblCompanyType)
        Me.Controls.Add(Me.lblAccountManager)
        Me.Controls.Add(Me.cmbCompanyType)
        Me.Controls.Add(Me.chkQuarantine)
        Me.Controls.Add(Me.cmbAccountManager)
        Me.Name = "DivisionImportItemSettingsControl"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(684, 48)
        Me.Controls.SetChildIndex(Me.cmbAccountManager, 0)
        Me.Controls.SetChildIndex(Me.chkQuarantine, 0)
        Me.Controls.SetChildIndex(Me.cmbCompanyType, 0)
        Me.Controls.SetChildIndex(Me.lblAccountManager, 0)
        Me.Controls.SetChildIndex(Me.lblCompanyType, 0)
        Me.Controls.SetChildIndex(Me.cmbRoleCode, 0)
        Me.Controls.SetChildIndex(Me.lblRoleCode, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmbAccountManager As System.Windows.Forms.ComboBox
    Friend WithEvents chkQuarantine As System.Windows.Forms.CheckBox
    Friend WithEvents cmbCompanyType As System.Windows.Forms.ComboBox
    Friend WithEvents lblAccountManager As System.Windows.Forms.Label
    Friend WithEvents lblCompanyType As System.Windows.Forms.Label
    Friend WithEvents lblRoleCode As System.Windows.Forms.Label
    Friend WithEvents cmbRoleCode As System.Windows.Forms.ComboBox

End Class
End Namespace
