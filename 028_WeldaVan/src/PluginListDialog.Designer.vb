<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PluginListDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PluginListDialog))
        Me.pnlRequired = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblRequired = New System.Windows.Forms.Label()
        Me.pnlOptional = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblOptional = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.llblSkip = New System.Windows.Forms.LinkLabel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnInstall = New System.Windows.Forms.Button()
        Me.scrollContainer = New System.Windows.Forms.Panel()
        Me.pnlRequired.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pnlOptional.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.scrollContainer.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlRequired
        '
        Me.pnlRequired.AutoSize = True
        Me.pnlRequired.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlRequired.BackColor = System.Drawing.Color.White
        Me.pnlRequired.Controls.Add(Me.Panel2)
        Me.pnlRequired.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlRequired.Location = New System.Drawing.Point(0, 0)
        Me.pnlRequired.Name = "pnlRequired"
        Me.pnlRequired.Size = New System.Drawing.Size(364, 54)
        Me.pnlRequired.TabIndex = 10
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.lblRequired)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(364, 54)
        Me.Panel2.TabIndex = 21
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.ForeColor = System.Drawing.Color.DimGray
        Me.Label1.Location = New System.Drawing.Point(0, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(263, 13)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "The following plugins are required to be installed"
        '
        'lblRequired
        '
        Me.lblRequired.AutoSize = True
        Me.lblRequired.BackColor = System.Drawing.Color.Transparent
        Me.lblRequired.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRequired.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblRequired.Font = New System.Drawing.Font("Segoe UI Light", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRequired.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblRequired.Location = New System.Drawing.Point(0, 0)
        Me.lblRequired.Name = "lblRequired"
        Me.lblRequired.Size = New System.Drawing.Size(93, 30)
        Me.lblRequired.TabIndex = 21
        Me.lblRequired.Text = "Required"
        '
        'pnlOptional
        '
        Me.pnlOptional.AutoSize = True
        Me.pnlOptional.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlOptional.BackColor = System.Drawing.Color.White
        Me.pnlOptional.Controls.Add(Me.Panel3)
        Me.pnlOptional.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlOptional.Location = New System.Drawing.Point(0, 54)
        Me.pnlOptional.Name = "pnlOptional"
        Me.pnlOptional.Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.pnlOptional.Size = New System.Drawing.Size(364, 64)
        Me.pnlOptional.TabIndex = 11
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.lblOptional)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 10)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(364, 54)
        Me.Panel3.TabIndex = 22
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.ForeColor = System.Drawing.Color.DimGray
        Me.Label2.Location = New System.Drawing.Point(0, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(312, 13)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "Select which of these optional plugins you want to activate"
        '
        'lblOptional
        '
        Me.lblOptional.AutoSize = True
        Me.lblOptional.BackColor = System.Drawing.Color.Transparent
        Me.lblOptional.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOptional.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblOptional.Font = New System.Drawing.Font("Segoe UI Light", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOptional.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblOptional.Location = New System.Drawing.Point(0, 0)
        Me.lblOptional.Name = "lblOptional"
        Me.lblOptional.Size = New System.Drawing.Size(88, 30)
        Me.lblOptional.TabIndex = 22
        Me.lblOptional.Text = "Optional"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.llblSkip)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnInstall)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(10, 241)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(364, 35)
        Me.Panel1.TabIndex = 12
        '
        'llblSkip
        '
        Me.llblSkip.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.llblSkip.AutoSize = True
        Me.llblSkip.LinkColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.llblSkip.Location = New System.Drawing.Point(168, 14)
        Me.llblSkip.Name = "llblSkip"
        Me.llblSkip.Size = New System.Drawing.Size(29, 13)
        Me.llblSkip.TabIndex = 16
        Me.llblSkip.TabStop = True
        Me.llblSkip.Text = "Skip"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Location = New System.Drawing.Point(286, 9)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 14
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'btnInstall
        '
        Me.btnInstall.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnInstall.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnInstall.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray
        Me.btnInstall.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInstall.Location = New System.Drawing.Point(205, 9)
        Me.btnInstall.Name = "btnInstall"
        Me.btnInstall.Size = New System.Drawing.Size(75, 23)
        Me.btnInstall.TabIndex = 13
        Me.btnInstall.Text = "Install >"
        Me.btnInstall.UseVisualStyleBackColor = False
        '
        'scrollContainer
        '
        Me.scrollContainer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.scrollContainer.AutoScroll = True
        Me.scrollContainer.Controls.Add(Me.pnlOptional)
        Me.scrollContainer.Controls.Add(Me.pnlRequired)
        Me.scrollContainer.Location = New System.Drawing.Point(10, 10)
        Me.scrollContainer.Name = "scrollContainer"
        Me.scrollContainer.Size = New System.Drawing.Size(364, 230)
        Me.scrollContainer.TabIndex = 13
        '
        'PluginListDialog
        '
        Me.AcceptButton = Me.btnInstall
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(384, 286)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.scrollContainer)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 325)
        Me.Name = "PluginListDialog"
        Me.Padding = New System.Windows.Forms.Padding(10)
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Install Plugins"
        Me.pnlRequired.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.pnlOptional.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.scrollContainer.ResumeLayout(False)
        Me.scrollContainer.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlRequired As System.Windows.Forms.Panel
    Friend WithEvents pnlOptional As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnInstall As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents llblSkip As System.Windows.Forms.LinkLabel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblRequired As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblOptional As System.Windows.Forms.Label
    Friend WithEvents scrollContainer As Panel
End Class
