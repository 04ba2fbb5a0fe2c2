<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProfilesManager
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
        Me.btnClose = New System.Windows.Forms.Button()
        Me.gbSelectProfile = New System.Windows.Forms.GroupBox()
        Me.optOnlyShowValidLevels = New System.Windows.Forms.CheckBox()
        Me.lblClearFilter = New System.Windows.Forms.Label()
        Me.btnDeleteProfile = New System.Windows.Forms.Button()
        Me.btnRenameProfile = New System.Windows.Forms.Button()
        Me.btnNewProfile = New System.Windows.Forms.Button()
        Me.lstProfiles = New System.Windows.Forms.ListBox()
        Me.txtProfileFilter = New System.Windows.Forms.TextBox()
        Me.lblFilterListTitle = New System.Windows.Forms.Label()
        Me.gbProfileInfo = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlNotMemberOf = New System.Windows.Forms.Panel()
        Me.btnAddEditNotMemberOf = New System.Windows.Forms.Button()
        Me.lstNotMemberOf = New System.Windows.Forms.ListBox()
        Me.lblNotMemberOfTitle = New System.Windows.Forms.Label()
        Me.pnlMemberOf = New System.Windows.Forms.Panel()
        Me.btnAddEditMembersOf = New System.Windows.Forms.Button()
        Me.lblProfileNameTitle = New System.Windows.Forms.Label()
        Me.lstMemberOf = New System.Windows.Forms.ListBox()
        Me.lblMemberOfTitle = New System.Windows.Forms.Label()
        Me.lblProfileName = New System.Windows.Forms.Label()
        Me.gbSelectProfile.SuspendLayout
        Me.gbProfileInfo.SuspendLayout
        Me.TableLayoutPanel1.SuspendLayout
        Me.pnlNotMemberOf.SuspendLayout
        Me.pnlMemberOf.SuspendLayout
        Me.SuspendLayout
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnClose.Location = New System.Drawing.Point(635, 471)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "&Close"
        Me.btnClose.UseVisualStyleBackColor = true
        '
        'gbSelectProfile
        '
        Me.gbSelectProfile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.gbSelectProfile.Controls.Add(Me.optOnlyShowValidLevels)
        Me.gbSelectProfile.Controls.Add(Me.lblClearFilter)
        Me.gbSelectProfile.Controls.Add(Me.btnDeleteProfile)
        Me.gbSelectProfile.Controls.Add(Me.btnRenameProfile)
        Me.gbSelectProfile.Controls.Add(Me.btnNewProfile)
        Me.gbSelectProfile.Controls.Add(Me.lstProfiles)
        Me.gbSelectProfile.Controls.Add(Me.txtProfileFilter)
        Me.gbSelectProfile.Controls.Add(Me.lblFilterListTitle)
        Me.gbSelectProfile.Location = New System.Drawing.Point(12, 12)
        Me.gbSelectProfile.Name = "gbSelectProfile"
        Me.gbSelectProfile.Size = New System.Drawing.Size(250, 453)
        Me.gbSelectProfile.TabIndex = 1
        Me.gbSelectProfile.TabStop = false
        Me.gbSelectProfile.Text = "1. Select Profile"
        '
        'optOnlyShowValidLevels
        '
        Me.optOnlyShowValidLevels.AutoSize = true
        Me.optOnlyShowValidLevels.Location = New System.Drawing.Point(9, 60)
        Me.optOnlyShowValidLevels.Name = "optOnlyShowValidLevels"
        Me.optOnlyShowValidLevels.Size = New System.Drawing.Size(204, 17)
        Me.optOnlyShowValidLevels.TabIndex = 12
        Me.optOnlyShowValidLevels.Text = "Show only the valid profiles for search"
        Me.optOnlyShowValidLevels.UseVisualStyleBackColor = true
        Me.optOnlyShowValidLevels.Visible = false
        '
        'lblClearFilter
        '
        Me.lblClearFilter.AutoSize = true
        Me.lblClearFilter.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblClearFilter.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblClearFilter.ForeColor = System.Drawing.Color.DarkRed
        Me.lblClearFilter.Location = New System.Drawing.Point(223, 39)
        Me.lblClearFilter.Name = "lblClearFilter"
        Me.lblClearFilter.Size = New System.Drawing.Size(17, 16)
        Me.lblClearFilter.TabIndex = 1
        Me.lblClearFilter.Text = "X"
        '
        'btnDeleteProfile
        '
        Me.btnDeleteProfile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnDeleteProfile.Location = New System.Drawing.Point(168, 420)
        Me.btnDeleteProfile.Name = "btnDeleteProfile"
        Me.btnDeleteProfile.Size = New System.Drawing.Size(75, 23)
        Me.btnDeleteProfile.TabIndex = 5
        Me.btnDeleteProfile.Text = "&Delete"
        Me.btnDeleteProfile.UseVisualStyleBackColor = true
        '
        'btnRenameProfile
        '
        Me.btnRenameProfile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnRenameProfile.Location = New System.Drawing.Point(88, 420)
        Me.btnRenameProfile.Name = "btnRenameProfile"
        Me.btnRenameProfile.Size = New System.Drawing.Size(75, 23)
        Me.btnRenameProfile.TabIndex = 4
        Me.btnRenameProfile.Text = "&Rename"
        Me.btnRenameProfile.UseVisualStyleBackColor = true
        '
        'btnNewProfile
        '
        Me.btnNewProfile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnNewProfile.Location = New System.Drawing.Point(6, 420)
        Me.btnNewProfile.Name = "btnNewProfile"
        Me.btnNewProfile.Size = New System.Drawing.Size(75, 23)
        Me.btnNewProfile.TabIndex = 3
        Me.btnNewProfile.Text = "&New"
        Me.btnNewProfile.UseVisualStyleBackColor = true
        '
        'lstProfiles
        '
        Me.lstProfiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lstProfiles.FormattingEnabled = true
        Me.lstProfiles.Location = New System.Drawing.Point(6, 85)
        Me.lstProfiles.Name = "lstProfiles"
        Me.lstProfiles.Size = New System.Drawing.Size(237, 329)
        Me.lstProfiles.TabIndex = 2
        '
        'txtProfileFilter
        '
        Me.txtProfileFilter.Location = New System.Drawing.Point(9, 35)
        Me.txtProfileFilter.Name = "txtProfileFilter"
        Me.txtProfileFilter.Size = New System.Drawing.Size(208, 20)
        Me.txtProfileFilter.TabIndex = 0
        '
        'lblFilterListTitle
        '
        Me.lblFilterListTitle.AutoSize = true
        Me.lblFilterListTitle.Location = New System.Drawing.Point(6, 19)
        Me.lblFilterListTitle.Name = "lblFilterListTitle"
        Me.lblFilterListTitle.Size = New System.Drawing.Size(51, 13)
        Me.lblFilterListTitle.TabIndex = 11
        Me.lblFilterListTitle.Text = "Filter List:"
        '
        'gbProfileInfo
        '
        Me.gbProfileInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.gbProfileInfo.Controls.Add(Me.TableLayoutPanel1)
        Me.gbProfileInfo.Location = New System.Drawing.Point(268, 12)
        Me.gbProfileInfo.Name = "gbProfileInfo"
        Me.gbProfileInfo.Size = New System.Drawing.Size(442, 453)
        Me.gbProfileInfo.TabIndex = 2
        Me.gbProfileInfo.TabStop = false
        Me.gbProfileInfo.Text = "2. Profile Information"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20!))
        Me.TableLayoutPanel1.Controls.Add(Me.pnlNotMemberOf, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.pnlMemberOf, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 16)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.69125!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 49.30875!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(436, 434)
        Me.TableLayoutPanel1.TabIndex = 70
        '
        'pnlNotMemberOf
        '
        Me.pnlNotMemberOf.BackColor = System.Drawing.SystemColors.Control
        Me.pnlNotMemberOf.Controls.Add(Me.btnAddEditNotMemberOf)
        Me.pnlNotMemberOf.Controls.Add(Me.lstNotMemberOf)
        Me.pnlNotMemberOf.Controls.Add(Me.lblNotMemberOfTitle)
        Me.pnlNotMemberOf.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlNotMemberOf.Location = New System.Drawing.Point(3, 223)
        Me.pnlNotMemberOf.Name = "pnlNotMemberOf"
        Me.pnlNotMemberOf.Size = New System.Drawing.Size(430, 208)
        Me.pnlNotMemberOf.TabIndex = 70
        '
        'btnAddEditNotMemberOf
        '
        Me.btnAddEditNotMemberOf.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnAddEditNotMemberOf.Location = New System.Drawing.Point(0, 181)
        Me.btnAddEditNotMemberOf.Name = "btnAddEditNotMemberOf"
        Me.btnAddEditNotMemberOf.Size = New System.Drawing.Size(75, 23)
        Me.btnAddEditNotMemberOf.TabIndex = 57
        Me.btnAddEditNotMemberOf.Text = "Add/&Edit"
        Me.btnAddEditNotMemberOf.UseVisualStyleBackColor = true
        '
        'lstNotMemberOf
        '
        Me.lstNotMemberOf.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lstNotMemberOf.FormattingEnabled = true
        Me.lstNotMemberOf.Location = New System.Drawing.Point(0, 28)
        Me.lstNotMemberOf.Name = "lstNotMemberOf"
        Me.lstNotMemberOf.Size = New System.Drawing.Size(427, 147)
        Me.lstNotMemberOf.Sorted = true
        Me.lstNotMemberOf.TabIndex = 56
        '
        'lblNotMemberOfTitle
        '
        Me.lblNotMemberOfTitle.AutoSize = true
        Me.lblNotMemberOfTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline),System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblNotMemberOfTitle.ForeColor = System.Drawing.Color.DarkRed
        Me.lblNotMemberOfTitle.Location = New System.Drawing.Point(0, 12)
        Me.lblNotMemberOfTitle.Name = "lblNotMemberOfTitle"
        Me.lblNotMemberOfTitle.Size = New System.Drawing.Size(154, 13)
        Me.lblNotMemberOfTitle.TabIndex = 58
        Me.lblNotMemberOfTitle.Text = "Not Member of Categories"
        '
        'pnlMemberOf
        '
        Me.pnlMemberOf.BackColor = System.Drawing.SystemColors.Control
        Me.pnlMemberOf.Controls.Add(Me.btnAddEditMembersOf)
        Me.pnlMemberOf.Controls.Add(Me.lblProfileNameTitle)
        Me.pnlMemberOf.Controls.Add(Me.lstMemberOf)
        Me.pnlMemberOf.Controls.Add(Me.lblMemberOfTitle)
        Me.pnlMemberOf.Controls.Add(Me.lblProfileName)
        Me.pnlMemberOf.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMemberOf.Location = New System.Drawing.Point(3, 3)
        Me.pnlMemberOf.Name = "pnlMemberOf"
        Me.pnlMemberOf.Size = New System.Drawing.Size(430, 214)
        Me.pnlMemberOf.TabIndex = 69
        '
        'btnAddEditMembersOf
        '
        Me.btnAddEditMembersOf.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnAddEditMembersOf.Location = New System.Drawing.Point(0, 191)
        Me.btnAddEditMembersOf.Name = "btnAddEditMembersOf"
        Me.btnAddEditMembersOf.Size = New System.Drawing.Size(75, 23)
        Me.btnAddEditMembersOf.TabIndex = 69
        Me.btnAddEditMembersOf.Text = "&Add/Edit"
        Me.btnAddEditMembersOf.UseVisualStyleBackColor = true
        '
        'lblProfileNameTitle
        '
        Me.lblProfileNameTitle.AutoSize = true
        Me.lblProfileNameTitle.Location = New System.Drawing.Point(3, 3)
        Me.lblProfileNameTitle.Name = "lblProfileNameTitle"
        Me.lblProfileNameTitle.Size = New System.Drawing.Size(70, 13)
        Me.lblProfileNameTitle.TabIndex = 70
        Me.lblProfileNameTitle.Text = "Profile Name:"
        '
        'lstMemberOf
        '
        Me.lstMemberOf.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lstMemberOf.FormattingEnabled = true
        Me.lstMemberOf.Location = New System.Drawing.Point(0, 38)
        Me.lstMemberOf.Name = "lstMemberOf"
        Me.lstMemberOf.Size = New System.Drawing.Size(427, 147)
        Me.lstMemberOf.Sorted = true
        Me.lstMemberOf.TabIndex = 68
        '
        'lblMemberOfTitle
        '
        Me.lblMemberOfTitle.AutoSize = true
        Me.lblMemberOfTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline),System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblMemberOfTitle.ForeColor = System.Drawing.Color.ForestGreen
        Me.lblMemberOfTitle.Location = New System.Drawing.Point(3, 22)
        Me.lblMemberOfTitle.Name = "lblMemberOfTitle"
        Me.lblMemberOfTitle.Size = New System.Drawing.Size(130, 13)
        Me.lblMemberOfTitle.TabIndex = 71
        Me.lblMemberOfTitle.Text = "Member of Categories"
        '
        'lblProfileName
        '
        Me.lblProfileName.AutoEllipsis = true
        Me.lblProfileName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblProfileName.Location = New System.Drawing.Point(76, 3)
        Me.lblProfileName.Name = "lblProfileName"
        Me.lblProfileName.Size = New System.Drawing.Size(345, 24)
        Me.lblProfileName.TabIndex = 72
        Me.lblProfileName.Text = "profile name"
        '
        'frmProfilesManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(722, 506)
        Me.Controls.Add(Me.gbProfileInfo)
        Me.Controls.Add(Me.gbSelectProfile)
        Me.Controls.Add(Me.btnClose)
        Me.MinimizeBox = false
        Me.MinimumSize = New System.Drawing.Size(730, 540)
        Me.Name = "frmProfilesManager"
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmProfilesManager"
        Me.gbSelectProfile.ResumeLayout(false)
        Me.gbSelectProfile.PerformLayout
        Me.gbProfileInfo.ResumeLayout(false)
        Me.TableLayoutPanel1.ResumeLayout(false)
        Me.pnlNotMemberOf.ResumeLayout(false)
        Me.pnlNotMemberOf.PerformLayout
        Me.pnlMemberOf.ResumeLayout(false)
        Me.pnlMemberOf.PerformLayout
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents gbSelectProfile As System.Windows.Forms.GroupBox
    Friend WithEvents lstProfiles As System.Windows.Forms.ListBox
    Friend WithEvents lblFilterListTitle As System.Windows.Forms.Label
    Friend WithEvents txtProfileFilter As System.Windows.Forms.TextBox
    Friend WithEvents btnNewProfile As System.Windows.Forms.Button
    Friend WithEvents btnDeleteProfile As System.Windows.Forms.Button
    Friend WithEvents btnRenameProfile As System.Windows.Forms.Button
    Friend WithEvents gbProfileInfo As System.Windows.Forms.GroupBox
    Friend WithEvents lblClearFilter As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlNotMemberOf As System.Windows.Forms.Panel
    Friend WithEvents btnAddEditNotMemberOf As System.Windows.Forms.Button
    Friend WithEvents lstNotMemberOf As System.Windows.Forms.ListBox
    Friend WithEvents lblNotMemberOfTitle As System.Windows.Forms.Label
    Friend WithEvents pnlMemberOf As System.Windows.Forms.Panel
    Friend WithEvents btnAddEditMembersOf As System.Windows.Forms.Button
    Friend WithEvents lblProfileNameTitle As System.Windows.Forms.Label
    Friend WithEvents lstMemberOf As System.Windows.Forms.ListBox
    Friend WithEvents lblMemberOfTitle As System.Windows.Forms.Label
    Friend WithEvents lblProfileName As System.Windows.Forms.Label
    Friend WithEvents optOnlyShowValidLevels As System.Windows.Forms.CheckBox
End Class
