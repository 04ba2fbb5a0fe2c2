Namespace CRM.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TitleBarControl
    Inherits CrmDotNetFrame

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
        Me.components = New System.ComponentModel.Container()
        Me.pbElement = New System.Windows.Forms.PictureBox()
        Me.ctxMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DuplicateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CloseTabToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseOtherTabsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseAllTabsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblSubText = New System.Windows.Forms.Label()
        Me.lblRecordTitle = New System.Windows.Forms.Label()
        Me.pbIcon = New System.Windows.Forms.PictureBox()
        Me.flpButtons = New System.Windows.Forms.FlowLayoutPanel()
        CType(Me.pbElement, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctxMenu.SuspendLayout()
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pbElement
        '
        Me.pbElement.BackColor = System.Drawing.Color.Transparent
        Me.pbElement.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pbElement.ContextMenuStrip = Me.ctxMenu
        Me.pbElement.Location = New System.Drawing.Point(10, 4)
        Me.pbElement.Margin = New System.Windows.Forms.Padding(0)
        Me.pbElement.Name = "pbElement"
        Me.pbElement.Size = New System.Drawing.Size(52, 52)
        Me.pbElement.TabIndex = 5
        Me.pbElement.TabStop = False
        '
        'ctxMenu
        '
        Me.ctxMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DuplicateToolStripMenuItem, Me.ToolStripSeparator1, Me.CloseTabToolStripMenuItem, Me.CloseOtherTabsToolStripMenuItem, Me.CloseAllTabsToolStripMenuItem})
        Me.ctxMenu.Name = "ctxMenu"
        Me.ctxMenu.Size = New System.Drawing.Size(165, 98)
        '
        'DuplicateToolStripMenuItem
        '
        Me.DuplicateToolStripMenuItem.Name = "DuplicateToolStripMenuItem"
        Me.DuplicateToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.DuplicateToolStripMenuItem.Text = "Duplicate"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(161, 6)
        '
        'CloseTabToolStripMenuItem
        '
        Me.CloseTabToolStripMenuItem.Name = "CloseTabToolStripMenuItem"
        Me.CloseTabToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.CloseTabToolStripMenuItem.Text = "Close Tab"
        '
        'CloseOtherTabsToolStripMenuItem
        '
        Me.CloseOtherTabsToolStripMenuItem.Name = "CloseOtherTabsToolStripMenuItem"
        Me.CloseOtherTabsToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.CloseOtherTabsToolStripMenuItem.Text = "Close Other Tabs"
        '
        'CloseAllTabsToolStripMenuItem
        '
        Me.CloseAllTabsToolStripMenuItem.Name = "CloseAllTabsToolStripMenuItem"
        Me.CloseAllTabsToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.CloseAllTabsToolStripMenuItem.Text = "Close All Tabs"
        '
        'lblSubText
        '
        Me.lblSubText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSubText.ContextMenuStrip = Me.ctxMenu
        Me.lblSubText.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSubText.ForeColor = System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.lblSubText.Location = New System.Drawing.Point(63, 35)
        Me.lblSubText.Name = "lblSubText"
        Me.lblSubText.Size = New System.Drawing.Size(544, 13)
        Me.lblSubText.TabIndex = 3
        Me.lblSubText.Text = "Loading..."
        Me.lblSubText.Visible = False
        '
        'lblRecordTitle
        '
        Me.lblRecordTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRecordTitle.ContextMenuStrip = Me.ctxMenu
        Me.lblRecordTitle.Font = New System.Drawing.Font("Segoe UI Light", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRecordTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblRecordTitle.Location = New System.Drawing.Point(61, 3)
        Me.lblRecordTitle.Name = "lblRecordTitle"
        Me.lblRecordTitle.Size = New System.Drawing.Size(544, 28)
        Me.lblRecordTitle.TabIndex = 2
        Me.lblRecordTitle.Text = "Record"
        Me.lblRecordTitle.UseMnemonic = False
        Me.lblRecordTitle.Visible = False
        '
        'pbIcon
        '
        Me.pbIcon.BackColor = System.Drawing.Color.Transparent
        Me.pbIcon.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pbIcon.Location = New System.Drawing.Point(10, 4)
        Me.pbIcon.Margin = New System.Windows.Forms.Padding(0)
        Me.pbIcon.Name = "pbIcon"
        Me.pbIcon.Size = New System.Drawing.Size(52, 52)
        Me.pbIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbIcon.TabIndex = 1
        Me.pbIcon.TabStop = False
        '
        'flpButtons
        '
        Me.flpButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.flpButtons.AutoSize = True
        Me.flpButtons.BackColor = System.Drawing.Color.White
        Me.flpButtons.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flpButtons.Location = New System.Drawing.Point(713, 10)
        Me.flpButtons.Name = "flpButtons"
        Me.flpButtons.Size = New System.Drawing.Size(10, 28)
        Me.flpButtons.TabIndex = 7
        Me.flpButtons.WrapContents = False
        '
        'TitleBarControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ContextMenuStrip = Me.ctxMenu
        Me.Controls.Add(Me.pbElement)
        Me.Controls.Add(Me.lblSubText)
        Me.Controls.Add(Me.lblRecordTitle)
        Me.Controls.Add(Me.pbIcon)
        Me.Controls.Add(Me.flpButtons)
        Me.Name = "TitleBarControl"
        Me.Size = New System.Drawing.Size(733, 58)
        CType(Me.pbElement, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctxMenu.ResumeLayout(False)
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents pbIcon As System.Windows.Forms.PictureBox
    Protected Friend WithEvents lblRecordTitle As System.Windows.Forms.Label
    Protected Friend WithEvents pbElement As System.Windows.Forms.PictureBox
    Protected Friend WithEvents lblSubText As System.Windows.Forms.Label
    Friend WithEvents ctxMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DuplicateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CloseTabToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseOtherTabsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseAllTabsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents flpButtons As System.Windows.Forms.FlowLayoutPanel

End Class
End Namespace
