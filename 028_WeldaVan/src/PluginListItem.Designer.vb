<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PluginListItem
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PluginListItem))
        Me.pnlPluginName = New System.Windows.Forms.Panel()
        Me.pbToggle = New WeldaVan.UI.Forms.PictureBox()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblPluginName = New System.Windows.Forms.Label()
        Me.lblNew = New System.Windows.Forms.Label()
        Me.chkInstall = New System.Windows.Forms.CheckBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.pnlPluginName.SuspendLayout()
        CType(Me.pbToggle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlPluginName
        '
        Me.pnlPluginName.AutoSize = True
        Me.pnlPluginName.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlPluginName.Controls.Add(Me.pbToggle)
        Me.pnlPluginName.Controls.Add(Me.lblVersion)
        Me.pnlPluginName.Controls.Add(Me.lblPluginName)
        Me.pnlPluginName.Controls.Add(Me.lblNew)
        Me.pnlPluginName.Controls.Add(Me.chkInstall)
        Me.pnlPluginName.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPluginName.Location = New System.Drawing.Point(0, 0)
        Me.pnlPluginName.MinimumSize = New System.Drawing.Size(0, 19)
        Me.pnlPluginName.Name = "pnlPluginName"
        Me.pnlPluginName.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.pnlPluginName.Size = New System.Drawing.Size(468, 19)
        Me.pnlPluginName.TabIndex = 20
        '
        'pbToggle
        '
        Me.pbToggle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbToggle.CompatibilityName = Nothing
        Me.pbToggle.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbToggle.FullName = "PictureBox1"
        Me.pbToggle.Image = CType(resources.GetObject("pbToggle.Image"), System.Drawing.Image)
        Me.pbToggle.Location = New System.Drawing.Point(452, 0)
        Me.pbToggle.Name = "pbToggle"
        Me.pbToggle.Size = New System.Drawing.Size(16, 16)
        Me.pbToggle.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbToggle.TabIndex = 16
        Me.pbToggle.TabStop = False
        '
        'lblVersion
        '
        Me.lblVersion.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblVersion.Font = New System.Drawing.Font("Segoe UI", 7.75!)
        Me.lblVersion.ForeColor = System.Drawing.Color.DimGray
        Me.lblVersion.Location = New System.Drawing.Point(106, 0)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(139, 19)
        Me.lblVersion.TabIndex = 17
        Me.lblVersion.Text = "(Not installed → 1.0.0)"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPluginName
        '
        Me.lblPluginName.AutoSize = True
        Me.lblPluginName.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblPluginName.Font = New System.Drawing.Font("Segoe UI", 9.25!)
        Me.lblPluginName.Location = New System.Drawing.Point(50, 0)
        Me.lblPluginName.Name = "lblPluginName"
        Me.lblPluginName.Size = New System.Drawing.Size(56, 17)
        Me.lblPluginName.TabIndex = 2
        Me.lblPluginName.Text = "Profiling"
        '
        'lblNew
        '
        Me.lblNew.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblNew.Font = New System.Drawing.Font("Segoe UI Semilight", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNew.ForeColor = System.Drawing.Color.DodgerBlue
        Me.lblNew.Location = New System.Drawing.Point(18, 0)
        Me.lblNew.Name = "lblNew"
        Me.lblNew.Size = New System.Drawing.Size(32, 19)
        Me.lblNew.TabIndex = 18
        Me.lblNew.Text = "NEW"
        Me.lblNew.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkInstall
        '
        Me.chkInstall.AutoSize = True
        Me.chkInstall.Checked = True
        Me.chkInstall.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkInstall.Dock = System.Windows.Forms.DockStyle.Left
        Me.chkInstall.Location = New System.Drawing.Point(3, 0)
        Me.chkInstall.Name = "chkInstall"
        Me.chkInstall.Size = New System.Drawing.Size(15, 19)
        Me.chkInstall.TabIndex = 3
        Me.chkInstall.UseVisualStyleBackColor = True
        '
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblDescription.ForeColor = System.Drawing.Color.DimGray
        Me.lblDescription.Location = New System.Drawing.Point(0, 19)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.lblDescription.Size = New System.Drawing.Size(1671, 18)
        Me.lblDescription.TabIndex = 21
        Me.lblDescription.Text = resources.GetString("lblDescription.Text")
        Me.lblDescription.Visible = False
        '
        'PluginListItem
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.pnlPluginName)
        Me.MinimumSize = New System.Drawing.Size(0, 25)
        Me.Name = "PluginListItem"
        Me.Size = New System.Drawing.Size(468, 25)
        Me.pnlPluginName.ResumeLayout(False)
        Me.pnlPluginName.PerformLayout()
        CType(Me.pbToggle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlPluginName As System.Windows.Forms.Panel
    Friend WithEvents pbToggle As WeldaVan.UI.Forms.PictureBox
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblPluginName As System.Windows.Forms.Label
    Friend WithEvents chkInstall As System.Windows.Forms.CheckBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblNew As System.Windows.Forms.Label

End Class
