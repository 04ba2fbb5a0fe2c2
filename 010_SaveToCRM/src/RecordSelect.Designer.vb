<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RecordSelect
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
        Me.components = New System.ComponentModel.Container()
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Suggested", 4, 4)
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Contact", 3, 3)
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Lead", 1, 1)
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Problem", 0, 0)
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Quote", 2, 2)
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RecordSelect))
        Me.Label1 = New WeldaVan.UI.Forms.Label()
        Me.txtDescription = New WeldaVan.UI.Forms.TextBox()
        Me.lblAttachDesc = New WeldaVan.UI.Forms.Label()
        Me.btnManageAttachments = New WeldaVan.UI.Forms.Button()
        Me.btnOK = New WeldaVan.UI.Forms.Button()
        Me.btnCancel = New WeldaVan.UI.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.tvType = New System.Windows.Forms.TreeView()
        Me.v6icons = New System.Windows.Forms.ImageList(Me.components)
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.tabSuggested = New System.Windows.Forms.TabPage()
        Me.SuggestedSearchReportControl = New WeldaVan.UI.CRM.Search.Controls.SearchControl()
        Me.tabContact = New System.Windows.Forms.TabPage()
        Me.ContactSearchReportControl = New WeldaVan.UI.CRM.Search.Controls.SearchControl()
        Me.tabLead = New System.Windows.Forms.TabPage()
        Me.LeadSearchReportControl = New WeldaVan.UI.CRM.Search.Controls.SearchControl()
        Me.tabProblem = New System.Windows.Forms.TabPage()
        Me.ProblemSearchReportControl = New WeldaVan.UI.CRM.Search.Controls.SearchControl()
        Me.tabQuote = New System.Windows.Forms.TabPage()
        Me.QuoteSearchReportControl = New WeldaVan.UI.CRM.Search.Controls.SearchControl()
        Me.cboDirection = New System.Windows.Forms.ComboBox()
        Me.btnOptions = New WeldaVan.UI.Forms.Button()
        Me.lblBodyPreview = New WeldaVan.UI.Forms.Label()
        Me.lblDupelicateDoc = New WeldaVan.UI.Forms.Label()
        Me.pnlHideTabs = New System.Windows.Forms.Panel()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.tabSuggested.SuspendLayout()
        Me.tabContact.SuspendLayout()
        Me.tabLead.SuspendLayout()
        Me.tabProblem.SuspendLayout()
        Me.tabQuote.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(12, 384)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(142, 19)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Description:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDescription.CompatibilityName = Nothing
        Me.txtDescription.FullName = "txtDescription"
        Me.txtDescription.Location = New System.Drawing.Point(160, 382)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(713, 22)
        Me.txtDescription.TabIndex = 0
        '
        'lblAttachDesc
        '
        Me.lblAttachDesc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAttachDesc.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblAttachDesc.Location = New System.Drawing.Point(12, 442)
        Me.lblAttachDesc.Name = "lblAttachDesc"
        Me.lblAttachDesc.Size = New System.Drawing.Size(1009, 32)
        Me.lblAttachDesc.TabIndex = 2
        Me.lblAttachDesc.Text = "Attachments"
        Me.lblAttachDesc.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'btnManageAttachments
        '
        Me.btnManageAttachments.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnManageAttachments.CompatibilityName = Nothing
        Me.btnManageAttachments.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.btnManageAttachments.FullName = "btnManageAttachments"
        Me.btnManageAttachments.Location = New System.Drawing.Point(53, 480)
        Me.btnManageAttachments.Name = "btnManageAttachments"
        Me.btnManageAttachments.Size = New System.Drawing.Size(188, 33)
        Me.btnManageAttachments.TabIndex = 5
        Me.btnManageAttachments.Text = "Manage Attachments"
        Me.btnManageAttachments.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.CompatibilityName = Nothing
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FullName = "btnOK"
        Me.btnOK.Location = New System.Drawing.Point(865, 479)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 33)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "Save"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.CompatibilityName = Nothing
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FullName = "btnCancel"
        Me.btnCancel.Location = New System.Drawing.Point(946, 479)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 33)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.BackColor = System.Drawing.Color.White
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.BackColor = System.Drawing.Color.White
        Me.SplitContainer1.Panel1.Controls.Add(Me.tvType)
        Me.SplitContainer1.Panel1MinSize = 155
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.BackColor = System.Drawing.Color.White
        Me.SplitContainer1.Panel2.Controls.Add(Me.TabControl)
        Me.SplitContainer1.Size = New System.Drawing.Size(1033, 377)
        Me.SplitContainer1.SplitterDistance = 155
        Me.SplitContainer1.TabIndex = 7
        Me.SplitContainer1.TabStop = False
        '
        'tvType
        '
        Me.tvType.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvType.FullRowSelect = True
        Me.tvType.HideSelection = False
        Me.tvType.ImageIndex = 0
        Me.tvType.ImageList = Me.v6icons
        Me.tvType.ItemHeight = 45
        Me.tvType.Location = New System.Drawing.Point(0, 0)
        Me.tvType.Name = "tvType"
        TreeNode1.ImageIndex = 4
        TreeNode1.Name = "Suggested"
        TreeNode1.SelectedImageIndex = 4
        TreeNode1.Text = "Suggested"
        TreeNode2.ImageIndex = 3
        TreeNode2.Name = "Contact"
        TreeNode2.SelectedImageIndex = 3
        TreeNode2.Text = "Contact"
        TreeNode3.ImageIndex = 1
        TreeNode3.Name = "Lead"
        TreeNode3.SelectedImageIndex = 1
        TreeNode3.Text = "Lead"
        TreeNode4.ImageIndex = 0
        TreeNode4.Name = "Problem"
        TreeNode4.SelectedImageIndex = 0
        TreeNode4.Text = "Problem"
        TreeNode5.ImageIndex = 2
        TreeNode5.Name = "Quote"
        TreeNode5.SelectedImageIndex = 2
        TreeNode5.Text = "Quote"
        Me.tvType.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4, TreeNode5})
        Me.tvType.SelectedImageIndex = 0
        Me.tvType.ShowLines = False
        Me.tvType.ShowPlusMinus = False
        Me.tvType.ShowRootLines = False
        Me.tvType.Size = New System.Drawing.Size(155, 377)
        Me.tvType.TabIndex = 6
        '
        'v6icons
        '
        Me.v6icons.ImageStream = CType(resources.GetObject("v6icons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.v6icons.TransparentColor = System.Drawing.Color.Transparent
        Me.v6icons.Images.SetKeyName(0, "problem_32_32.gif")
        Me.v6icons.Images.SetKeyName(1, "lead_32_32.gif")
        Me.v6icons.Images.SetKeyName(2, "quote_32_32.gif")
        Me.v6icons.Images.SetKeyName(3, "contact_32_32.gif")
        Me.v6icons.Images.SetKeyName(4, "menu_32_32.gif")
        '
        'TabControl
        '
        Me.TabControl.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl.Controls.Add(Me.tabSuggested)
        Me.TabControl.Controls.Add(Me.tabContact)
        Me.TabControl.Controls.Add(Me.tabLead)
        Me.TabControl.Controls.Add(Me.tabProblem)
        Me.TabControl.Controls.Add(Me.tabQuote)
        Me.TabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl.ItemSize = New System.Drawing.Size(0, 1)
        Me.TabControl.Location = New System.Drawing.Point(0, 0)
        Me.TabControl.Margin = New System.Windows.Forms.Padding(0)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.Padding = New System.Drawing.Point(0, 0)
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(874, 377)
        Me.TabControl.TabIndex = 7
        Me.TabControl.TabStop = False
        '
        'tabSuggested
        '
        Me.tabSuggested.BackColor = System.Drawing.Color.White
        Me.tabSuggested.Controls.Add(Me.SuggestedSearchReportControl)
        Me.tabSuggested.Location = New System.Drawing.Point(4, 5)
        Me.tabSuggested.Margin = New System.Windows.Forms.Padding(0)
        Me.tabSuggested.Name = "tabSuggested"
        Me.tabSuggested.Size = New System.Drawing.Size(866, 368)
        Me.tabSuggested.TabIndex = 4
        Me.tabSuggested.Text = "Suggested"
        '
        'SuggestedSearchReportControl
        '
        Me.SuggestedSearchReportControl.BackColor = System.Drawing.Color.White
        Me.SuggestedSearchReportControl.CompatibilityName = Nothing
        Me.SuggestedSearchReportControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuggestedSearchReportControl.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SuggestedSearchReportControl.FullName = "SearchControl"
        Me.SuggestedSearchReportControl.IsBaseControl = True
        Me.SuggestedSearchReportControl.Location = New System.Drawing.Point(0, 0)
        Me.SuggestedSearchReportControl.Margin = New System.Windows.Forms.Padding(6, 9, 6, 9)
        Me.SuggestedSearchReportControl.MultiSelect = False
        Me.SuggestedSearchReportControl.Name = "SuggestedSearchReportControl"
        Me.SuggestedSearchReportControl.Size = New System.Drawing.Size(866, 368)
        Me.SuggestedSearchReportControl.TabIndex = 1
        '
        'tabContact
        '
        Me.tabContact.BackColor = System.Drawing.Color.White
        Me.tabContact.Controls.Add(Me.ContactSearchReportControl)
        Me.tabContact.Location = New System.Drawing.Point(4, 5)
        Me.tabContact.Name = "tabContact"
        Me.tabContact.Size = New System.Drawing.Size(866, 368)
        Me.tabContact.TabIndex = 0
        Me.tabContact.Text = "Contact"
        '
        'ContactSearchReportControl
        '
        Me.ContactSearchReportControl.BackColor = System.Drawing.Color.White
        Me.ContactSearchReportControl.CompatibilityName = Nothing
        Me.ContactSearchReportControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContactSearchReportControl.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ContactSearchReportControl.FullName = "SearchControl"
        Me.ContactSearchReportControl.IsBaseControl = True
        Me.ContactSearchReportControl.Location = New System.Drawing.Point(0, 0)
        Me.ContactSearchReportControl.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.ContactSearchReportControl.MultiSelect = False
        Me.ContactSearchReportControl.Name = "ContactSearchReportControl"
        Me.ContactSearchReportControl.Size = New System.Drawing.Size(866, 368)
        Me.ContactSearchReportControl.TabIndex = 8
        '
        'tabLead
        '
        Me.tabLead.BackColor = System.Drawing.Color.White
        Me.tabLead.Controls.Add(Me.LeadSearchReportControl)
        Me.tabLead.Location = New System.Drawing.Point(4, 5)
        Me.tabLead.Name = "tabLead"
        Me.tabLead.Size = New System.Drawing.Size(866, 368)
        Me.tabLead.TabIndex = 1
        Me.tabLead.Text = "Lead"
        '
        'LeadSearchReportControl
        '
        Me.LeadSearchReportControl.BackColor = System.Drawing.Color.White
        Me.LeadSearchReportControl.CompatibilityName = Nothing
        Me.LeadSearchReportControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LeadSearchReportControl.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LeadSearchReportControl.FullName = "SearchControl"
        Me.LeadSearchReportControl.IsBaseControl = True
        Me.LeadSearchReportControl.Location = New System.Drawing.Point(0, 0)
        Me.LeadSearchReportControl.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.LeadSearchReportControl.MultiSelect = False
        Me.LeadSearchReportControl.Name = "LeadSearchReportControl"
        Me.LeadSearchReportControl.Size = New System.Drawing.Size(866, 368)
        Me.LeadSearchReportControl.TabIndex = 8
        '
        'tabProblem
        '
        Me.tabProblem.BackColor = System.Drawing.Color.White
        Me.tabProblem.Controls.Add(Me.ProblemSearchReportControl)
        Me.tabProblem.Location = New System.Drawing.Point(4, 5)
        Me.tabProblem.Name = "tabProblem"
        Me.tabProblem.Size = New System.Drawing.Size(866, 368)
        Me.tabProblem.TabIndex = 2
        Me.tabProblem.Text = "Problem"
        '
        'ProblemSearchReportControl
        '
        Me.ProblemSearchReportControl.BackColor = System.Drawing.Color.White
        Me.ProblemSearchReportControl.CompatibilityName = Nothing
        Me.ProblemSearchReportControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProblemSearchReportControl.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProblemSearchReportControl.FullName = "SearchControl"
        Me.ProblemSearchReportControl.IsBaseControl = True
        Me.ProblemSearchReportControl.Location = New System.Drawing.Point(0, 0)
        Me.ProblemSearchReportControl.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.ProblemSearchReportControl.MultiSelect = False
        Me.ProblemSearchReportControl.Name = "ProblemSearchReportControl"
        Me.ProblemSearchReportControl.Size = New System.Drawing.Size(866, 368)
        Me.ProblemSearchReportControl.TabIndex = 8
        '
        'tabQuote
        '
        Me.tabQuote.BackColor = System.Drawing.Color.White
        Me.tabQuote.Controls.Add(Me.QuoteSearchReportControl)
        Me.tabQuote.Location = New System.Drawing.Point(4, 5)
        Me.tabQuote.Name = "tabQuote"
        Me.tabQuote.Size = New System.Drawing.Size(866, 368)
        Me.tabQuote.TabIndex = 3
        Me.tabQuote.Text = "Quote"
        '
        'QuoteSearchReportControl
        '
        Me.QuoteSearchReportControl.BackColor = System.Drawing.Color.White
        Me.QuoteSearchReportControl.CompatibilityName = Nothing
        Me.QuoteSearchReportControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QuoteSearchReportControl.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.QuoteSearchReportControl.FullName = "SearchControl"
        Me.QuoteSearchReportControl.IsBaseControl = True
        Me.QuoteSearchReportControl.Location = New System.Drawing.Point(0, 0)
        Me.QuoteSearchReportControl.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.QuoteSearchReportControl.MultiSelect = False
        Me.QuoteSearchReportControl.Name = "QuoteSearchReportControl"
        Me.QuoteSearchReportControl.Size = New System.Drawing.Size(866, 368)
        Me.QuoteSearchReportControl.TabIndex = 8
        '
        'cboDirection
        '
        Me.cboDirection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDirection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDirection.FormattingEnabled = True
        Me.cboDirection.Items.AddRange(New Object() {"Incoming", "Outgoing", "Internal", "Unknown"})
        Me.cboDirection.Location = New System.Drawing.Point(879, 382)
        Me.cboDirection.Name = "cboDirection"
        Me.cboDirection.Size = New System.Drawing.Size(142, 21)
        Me.cboDirection.TabIndex = 1
        '
        'btnOptions
        '
        Me.btnOptions.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOptions.CompatibilityName = Nothing
        Me.btnOptions.FullName = "btnOptions"
        Me.btnOptions.Image = CType(resources.GetObject("btnOptions.Image"), System.Drawing.Image)
        Me.btnOptions.Location = New System.Drawing.Point(15, 480)
        Me.btnOptions.Name = "btnOptions"
        Me.btnOptions.Size = New System.Drawing.Size(32, 32)
        Me.btnOptions.TabIndex = 4
        Me.btnOptions.UseVisualStyleBackColor = True
        '
        'lblBodyPreview
        '
        Me.lblBodyPreview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBodyPreview.AutoSize = True
        Me.lblBodyPreview.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBodyPreview.ForeColor = System.Drawing.Color.Gray
        Me.lblBodyPreview.Location = New System.Drawing.Point(160, 412)
        Me.lblBodyPreview.Name = "lblBodyPreview"
        Me.lblBodyPreview.Size = New System.Drawing.Size(26, 12)
        Me.lblBodyPreview.TabIndex = 8
        Me.lblBodyPreview.Text = "Body:"
        '
        'lblDupelicateDoc
        '
        Me.lblDupelicateDoc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDupelicateDoc.AutoSize = True
        Me.lblDupelicateDoc.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblDupelicateDoc.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Underline)
        Me.lblDupelicateDoc.ForeColor = System.Drawing.Color.Maroon
        Me.lblDupelicateDoc.Location = New System.Drawing.Point(247, 489)
        Me.lblDupelicateDoc.Name = "lblDupelicateDoc"
        Me.lblDupelicateDoc.Size = New System.Drawing.Size(402, 13)
        Me.lblDupelicateDoc.TabIndex = 9
        Me.lblDupelicateDoc.Text = "This document matches a document already in the system, click here to open."
        Me.lblDupelicateDoc.Visible = False
        '
        'pnlHideTabs
        '
        Me.pnlHideTabs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlHideTabs.Location = New System.Drawing.Point(0, 0)
        Me.pnlHideTabs.Name = "pnlHideTabs"
        Me.pnlHideTabs.Size = New System.Drawing.Size(1033, 2)
        Me.pnlHideTabs.TabIndex = 10
        '
        'RecordSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(1033, 518)
        Me.Controls.Add(Me.pnlHideTabs)
        Me.Controls.Add(Me.lblDupelicateDoc)
        Me.Controls.Add(Me.lblBodyPreview)
        Me.Controls.Add(Me.btnOptions)
        Me.Controls.Add(Me.cboDirection)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnManageAttachments)
        Me.Controls.Add(Me.lblAttachDesc)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.Name = "RecordSelect"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Save To CRM"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.TabControl.ResumeLayout(False)
        Me.tabSuggested.ResumeLayout(False)
        Me.tabContact.ResumeLayout(False)
        Me.tabLead.ResumeLayout(False)
        Me.tabProblem.ResumeLayout(False)
        Me.tabQuote.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As WeldaVan.UI.Forms.Label
    Friend WithEvents txtDescription As WeldaVan.UI.Forms.TextBox
    Friend WithEvents lblAttachDesc As WeldaVan.UI.Forms.Label
    Friend WithEvents btnManageAttachments As WeldaVan.UI.Forms.Button
    Friend WithEvents btnOK As WeldaVan.UI.Forms.Button
    Friend WithEvents btnCancel As WeldaVan.UI.Forms.Button
    Friend WithEvents ContactSearchReportControl As WeldaVan.UI.CRM.Search.Controls.SearchControl
    Friend WithEvents LeadSearchReportControl As WeldaVan.UI.CRM.Search.Controls.SearchControl
    Friend WithEvents tvType As System.Windows.Forms.TreeView
    Friend WithEvents cboDirection As System.Windows.Forms.ComboBox
    Friend WithEvents ProblemSearchReportControl As WeldaVan.UI.CRM.Search.Controls.SearchControl
    Friend WithEvents QuoteSearchReportControl As WeldaVan.UI.CRM.Search.Controls.SearchControl
    Friend WithEvents btnOptions As WeldaVan.UI.Forms.Button
    Friend WithEvents SuggestedSearchReportControl As WeldaVan.UI.CRM.Search.Controls.SearchControl
    Friend WithEvents v6icons As System.Windows.Forms.ImageList
    Friend WithEvents lblBodyPreview As WeldaVan.UI.Forms.Label
    Friend WithEvents lblDupelicateDoc As WeldaVan.UI.Forms.Label
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents tabContact As System.Windows.Forms.TabPage
    Friend WithEvents tabLead As System.Windows.Forms.TabPage
    Friend WithEvents tabSuggested As System.Windows.Forms.TabPage
    Friend WithEvents tabProblem As System.Windows.Forms.TabPage
    Friend WithEvents tabQuote As System.Windows.Forms.TabPage
    Friend WithEvents pnlHideTabs As System.Windows.Forms.Panel

End Class
