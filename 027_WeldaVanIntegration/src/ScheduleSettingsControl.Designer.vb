<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScheduleSettingsControl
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
		Me.components = New System.ComponentModel.Container()
		Me.cbCancel = New System.Windows.Forms.Button()
		Me.cbSave = New System.Windows.Forms.Button()
		Me.lblConfigurationID = New System.Windows.Forms.Label()
		Me.txtID = New System.Windows.Forms.TextBox()
		Me.txtDisplayName = New System.Windows.Forms.TextBox()
		Me.lblDisplayName = New System.Windows.Forms.Label()
		Me.cmbOperatingCompany = New System.Windows.Forms.ComboBox()
		Me.lblOperatingCompany = New System.Windows.Forms.Label()
		Me.cmbCatalogueCode = New System.Windows.Forms.ComboBox()
		Me.lblCatalogueCode = New System.Windows.Forms.Label()
		Me.SuspendLayout()
		'
		'cbCancel
		'
		Me.cbCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cbCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cbCancel.Location = New System.Drawing.Point(321, 132)
		Me.cbCancel.Name = "cbCancel"
		Me.cbCancel.Size = New System.Drawing.Size(75, 29)
		Me.cbCancel.TabIndex = 1
		Me.cbCancel.Text = "Cancel"
		Me.cbCancel.UseVisualStyleBackColor = True
		'
		'cbSave
		'
		Me.cbSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cbSave.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cbSave.Location = New System.Drawing.Point(240, 132)
		Me.cbSave.Name = "cbSave"
		Me.cbSave.Size = New System.Drawing.Size(75, 29)
		Me.cbSave.TabIndex = 2
		Me.cbSave.Text = "Save"
		Me.cbSave.UseVisualStyleBackColor = True
		'
		'lblConfigurationID
		'
		Me.lblConfigurationID.AutoSize = True
		Me.lblConfigurationID.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblConfigurationID.Location = New System.Drawing.Point(205, 41)
		Me.lblConfigurationID.Name = "lblConfigurationID"
		Me.lblConfigurationID.Size = New System.Drawing.Size(86, 13)
		Me.lblConfigurationID.TabIndex = 3
		Me.lblConfigurationID.Text = "Configuration ID"
		'
		'txtID
		'
		Me.txtID.Enabled = False
		Me.txtID.Location = New System.Drawing.Point(207, 57)
		Me.txtID.Name = "txtID"
		Me.txtID.Size = New System.Drawing.Size(184, 20)
		Me.txtID.TabIndex = 4
		'
		'txtDisplayName
		'
		Me.txtDisplayName.Location = New System.Drawing.Point(17, 57)
		Me.txtDisplayName.Name = "txtDisplayName"
		Me.txtDisplayName.Size = New System.Drawing.Size(184, 20)
		Me.txtDisplayName.TabIndex = 6
		'
		'lblDisplayName
		'
		Me.lblDisplayName.AutoSize = True
		Me.lblDisplayName.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblDisplayName.Location = New System.Drawing.Point(14, 41)
		Me.lblDisplayName.Name = "lblDisplayName"
		Me.lblDisplayName.Size = New System.Drawing.Size(71, 13)
		Me.lblDisplayName.TabIndex = 5
		Me.lblDisplayName.Text = "Display Name"
		'
		'cmbOperatingCompany
		'
		Me.cmbOperatingCompany.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbOperatingCompany.FormattingEnabled = True
		Me.cmbOperatingCompany.Location = New System.Drawing.Point(17, 96)
		Me.cmbOperatingCompany.Name = "cmbOperatingCompany"
		Me.cmbOperatingCompany.Size = New System.Drawing.Size(184, 21)
		Me.cmbOperatingCompany.TabIndex = 8
		'
		'lblOperatingCompany
		'
		Me.lblOperatingCompany.AutoSize = True
		Me.lblOperatingCompany.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblOperatingCompany.Location = New System.Drawing.Point(14, 80)
		Me.lblOperatingCompany.Name = "lblOperatingCompany"
		Me.lblOperatingCompany.Size = New System.Drawing.Size(103, 13)
		Me.lblOperatingCompany.TabIndex = 7
		Me.lblOperatingCompany.Text = "Operating Company"
		'
		'cmbCatalogueCode
		'
		Me.cmbCatalogueCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbCatalogueCode.FormattingEnabled = True
		Me.cmbCatalogueCode.Location = New System.Drawing.Point(207, 96)
		Me.cmbCatalogueCode.Name = "cmbCatalogueCode"
		Me.cmbCatalogueCode.Size = New System.Drawing.Size(184, 21)
		Me.cmbCatalogueCode.TabIndex = 10
		'
		'lblCatalogueCode
		'
		Me.lblCatalogueCode.AutoSize = True
		Me.lblCatalogueCode.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblCatalogueCode.Location = New System.Drawing.Point(204, 80)
		Me.lblCatalogueCode.Name = "lblCatalogueCode"
		Me.lblCatalogueCode.Size = New System.Drawing.Size(84, 13)
		Me.lblCatalogueCode.TabIndex = 9
		Me.lblCatalogueCode.Text = "Catalogue Code"
		'
		'ScheduleSettingsControl
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.cmbCatalogueCode)
		Me.Controls.Add(Me.lblCatalogueCode)
		Me.Controls.Add(Me.cmbOperatingCompany)
		Me.Controls.Add(Me.lblOperatingCompany)
		Me.Controls.Add(Me.txtDisplayName)
		Me.Controls.Add(Me.lblDisplayName)
		Me.Controls.Add(Me.cbSave)
		Me.Controls.Add(Me.txtID)
		Me.Controls.Add(Me.lblConfigurationID)
		Me.Controls.Add(Me.cbCancel)
		Me.Name = "ScheduleSettingsControl"
		Me.Size = New System.Drawing.Size(399, 164)
		Me.Controls.SetChildIndex(Me.cbCancel, 0)
		Me.Controls.SetChildIndex(Me.lblConfigurationID, 0)
		Me.Controls.SetChildIndex(Me.txtID, 0)
		Me.Controls.SetChildIndex(Me.cbSave, 0)
		Me.Controls.SetChildIndex(Me.lblDisplayName, 0)
		Me.Controls.SetChildIndex(Me.txtDisplayName, 0)
		Me.Controls.SetChildIndex(Me.lblOperatingCompany, 0)
		Me.Controls.SetChildIndex(Me.cmbOperatingCompany, 0)
		Me.Controls.SetChildIndex(Me.lblCatalogueCode, 0)
		Me.Controls.SetChildIndex(Me.cmbCatalogueCode, 0)
		Me.ResumeLayout(False)
		Me.PerformLayout()

    End Sub
    Public WithEvents cbCancel As Windows.Forms.Button
    Public WithEvents cbSave As Windows.Forms.Button
    Friend WithEvents lblConfigurationID As Windows.Forms.Label
    Friend WithEvents txtID As Windows.Forms.TextBox
    Friend WithEvents txtDisplayName As Windows.Forms.TextBox
    Friend WithEvents lblDisplayName As Windows.Forms.Label
    Friend WithEvents cmbOperatingCompany As Windows.Forms.ComboBox
    Friend WithEvents lblOperatingCompany As Windows.Forms.Label
    Friend WithEvents cmbCatalogueCode As Windows.Forms.ComboBox
    Friend WithEvents lblCatalogueCode As Windows.Forms.Label
End Class
