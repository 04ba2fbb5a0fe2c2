<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptionsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OptionsForm))
        Me.cbCancel = New System.Windows.Forms.Button()
        Me.cbSave = New System.Windows.Forms.Button()
        Me.lblInstallUtilLocation = New System.Windows.Forms.Label()
        Me.txtInstallUtilLocation = New System.Windows.Forms.TextBox()
        Me.cbInstallUtilLocation = New System.Windows.Forms.Button()
        Me.cbZalbeZaLocation = New System.Windows.Forms.Button()
        Me.txtZalbeZaLocation = New System.Windows.Forms.TextBox()
        Me.lblZalbeZaLocation = New System.Windows.Forms.Label()
        Me.cbLogFileLocation = New System.Windows.Forms.Button()
        Me.txtLogFileLocation = New System.Windows.Forms.TextBox()
        Me.lblLogFileLocation = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cbCancel
        '
        Me.cbCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cbCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbCancel.Location = New System.Drawing.Point(516, 152)
        Me.cbCancel.Name = "cbCancel"
        Me.cbCancel.Size = New System.Drawing.Size(75, 29)
        Me.cbCancel.TabIndex = 0
        Me.cbCancel.Text = "Cancel"
        Me.cbCancel.UseVisualStyleBackColor = True
        '
        'cbSave
        '
        Me.cbSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbSave.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSave.Location = New System.Drawing.Point(435, 152)
        Me.cbSave.Name = "cbSave"
        Me.cbSave.Size = New System.Drawing.Size(75, 29)
        Me.cbSave.TabIndex = 1
        Me.cbSave.Text = "Save"
        Me.cbSave.UseVisualStyleBackColor = True
        '
        'lblInstallUtilLocation
        '
        Me.lblInstallUtilLocation.AutoSize = True
        Me.lblInstallUtilLocation.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInstallUtilLocation.Location = New System.Drawing.Point(13, 20)
        Me.lblInstallUtilLocation.Name = "lblInstallUtilLocation"
        Me.lblInstallUtilLocation.Size = New System.Drawing.Size(94, 13)
        Me.lblInstallUtilLocation.TabIndex = 2
        Me.lblInstallUtilLocation.Text = "InstallUtil Location"
        '
        'txtInstallUtilLocation
        '
        Me.txtInstallUtilLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtInstallUtilLocation.Location = New System.Drawing.Point(16, 36)
        Me.txtInstallUtilLocation.Name = "txtInstallUtilLocation"
        Me.txtInstallUtilLocation.Size = New System.Drawing.Size(542, 22)
        Me.txtInstallUtilLocation.TabIndex = 3
        '
        'cbInstallUtilLocation
        '
        Me.cbInstallUtilLocation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbInstallUtilLocation.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbInstallUtilLocation.Location = New System.Drawing.Point(564, 36)
        Me.cbInstallUtilLocation.Name = "cbInstallUtilLocation"
        Me.cbInstallUtilLocation.Size = New System.Drawing.Size(27, 20)
        Me.cbInstallUtilLocation.TabIndex = 4
        Me.cbInstallUtilLocation.Text = "..."
        Me.cbInstallUtilLocation.UseVisualStyleBackColor = True
        '
        'cbZalbeZaLocation
        '
        Me.cbZalbeZaLocation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbZalbeZaLocation.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbZalbeZaLocation.Location = New System.Drawing.Point(564, 76)
        Me.cbZalbeZaLocation.Name = "cbZalbeZaLocation"
        Me.cbZalbeZaLocation.Size = New System.Drawing.Size(27, 20)
        Me.cbZalbeZaLocation.TabIndex = 7
        Me.cbZalbeZaLocation.Text = "..."
        Me.cbZalbeZaLocation.UseVisualStyleBackColor = True
        '
        'txtZalbeZaLocation
        '
        Me.txtZalbeZaLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtZalbeZaLocation.Location = New System.Drawing.Point(16, 76)
        Me.txtZalbeZaLocation.Name = "txtZalbeZaLocation"
        Me.txtZalbeZaLocation.Size = New System.Drawing.Size(542, 22)
        Me.txtZalbeZaLocation.TabIndex = 6
        '
        'lblZalbeZaLocation
        '
        Me.lblZalbeZaLocation.AutoSize = True
        Me.lblZalbeZaLocation.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZalbeZaLocation.Location = New System.Drawing.Point(13, 60)
        Me.lblZalbeZaLocation.Name = "lblZalbeZaLocation"
        Me.lblZalbeZaLocation.Size = New System.Drawing.Size(85, 13)
        Me.lblZalbeZaLocation.TabIndex = 5
        Me.lblZalbeZaLocation.Text = "Service Location"
        '
        'cbLogFileLocation
        '
        Me.cbLogFileLocation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbLogFileLocation.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbLogFileLocation.Location = New System.Drawing.Point(564, 115)
        Me.cbLogFileLocation.Name = "cbLogFileLocation"
        Me.cbLogFileLocation.Size = New System.Drawing.Size(27, 20)
        Me.cbLogFileLocation.TabIndex = 10
        Me.cbLogFileLocation.Text = "..."
        Me.cbLogFileLocation.UseVisualStyleBackColor = True
        '
        'txtLogFileLocation
        '
        Me.txtLogFileLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLogFileLocation.Location = New System.Drawing.Point(16, 115)
        Me.txtLogFileLocation.Name = "txtLogFileLocation"
        Me.txtLogFileLocation.Size = New System.Drawing.Size(542, 22)
        Me.txtLogFileLocation.TabIndex = 9
        '
        'lblLogFileLocation
        '
        Me.lblLogFileLocation.AutoSize = True
        Me.lblLogFileLocation.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLogFileLocation.Location = New System.Drawing.Point(13, 99)
        Me.lblLogFileLocation.Name = "lblLogFileLocation"
        Me.lblLogFileLocation.Size = New System.Drawing.Size(90, 13)
        Me.lblLogFileLocation.TabIndex = 8
        Me.lblLogFileLocation.Text = "Log File Location:"
        '
        'OptionsForm
        '
        Me.AcceptButton = Me.cbSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cbCancel
        Me.ClientSize = New System.Drawing.Size(603, 193)
        Me.Controls.Add(Me.cbLogFileLocation)
        Me.Controls.Add(Me.txtLogFileLocation)
        Me.Controls.Add(Me.lblLogFileLocation)
        Me.Controls.Add(Me.cbZalbeZaLocation)
        Me.Controls.Add(Me.txtZalbeZaLocation)
        Me.Controls.Add(Me.lblZalbeZaLocation)
        Me.Controls.Add(Me.cbInstallUtilLocation)
        Me.Controls.Add(Me.txtInstallUtilLocation)
        Me.Controls.Add(Me.lblInstallUtilLocation)
        Me.Controls.Add(Me.cbSave)
        Me.Controls.Add(Me.cbCancel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "OptionsForm"
        Me.Text = "Automation Options"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbCancel As System.Windows.Forms.Button
    Friend WithEvents cbSave As System.Windows.Forms.Button
    Friend WithEvents lblInstallUtilLocation As System.Windows.Forms.Label
    Friend WithEvents txtInstallUtilLocation As System.Windows.Forms.TextBox
    Friend WithEvents cbInstallUtilLocation As System.Windows.Forms.Button
    Friend WithEvents cbZalbeZaLocation As System.Windows.Forms.Button
    Friend WithEvents txtZalbeZaLocation As System.Windows.Forms.TextBox
    Friend WithEvents lblZalbeZaLocation As System.Windows.Forms.Label
    Friend WithEvents cbLogFileLocation As System.Windows.Forms.Button
    Friend WithEvents txtLogFileLocation As System.Windows.Forms.TextBox
    Friend WithEvents lblLogFileLocation As System.Windows.Forms.Label
End Class
