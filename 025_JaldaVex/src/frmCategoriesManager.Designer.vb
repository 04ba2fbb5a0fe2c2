<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCategoriesManager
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
        Me.components = New System.ComponentModel.Container()
        Me.btnAccept = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.pnlTreeView = New System.Windows.Forms.Panel()
        Me.lblNewTreeInstructions = New System.Windows.Forms.Label()
        Me.pbUpdating = New System.Windows.Forms.ProgressBar()
        Me.cmEditNode = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmEditNode_EditMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmEditNode_DeleteMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmEditNode_InsertNewMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmEditNode_InsertAboveMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmEditNode_InsertBelowMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmEditNode_InsertChildOfMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmEditNode_CopyNameMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmEditNode_CancelMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmMoveNode = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmMoveNode_AboveMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmMoveNode_BelowMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmMoveNode_AsChildOfMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmMoveNode_CancelMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmNewCategory = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmNewCategory_AddNewMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.CancelToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbValidLevels = New System.Windows.Forms.GroupBox()
        Me.chkAllLevels = New System.Windows.Forms.CheckBox()
        Me.chkCampaignActivity = New System.Windows.Forms.CheckBox()
        Me.chkProblem = New System.Windows.Forms.CheckBox()
        Me.chkContact = New System.Windows.Forms.CheckBox()
        Me.chkDivision = New System.Windows.Forms.CheckBox()
        Me.chkCampaign = New System.Windows.Forms.CheckBox()
        Me.chkLead = New System.Windows.Forms.CheckBox()
        Me.chkCompany = New System.Windows.Forms.CheckBox()
        Me.lblSelectModeMessage = New System.Windows.Forms.Label()
        Me.pnlTreeView.SuspendLayout()
        Me.cmEditNode.SuspendLayout()
        Me.cmMoveNode.SuspendLayout()
        Me.cmNewCategory.SuspendLayout()
        Me.gbValidLevels.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnAccept
        '
        Me.btnAccept.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAccept.Location = New System.Drawing.Point(314, 393)
        Me.btnAccept.Name = "btnAccept"
        Me.btnAccept.Size = New System.Drawing.Size(75, 23)
        Me.btnAccept.TabIndex = 3
        Me.btnAccept.Text = "&Save"
        Me.btnAccept.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(395, 393)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "&Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'pnlTreeView
        '
        Me.pnlTreeView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTreeView.Controls.Add(Me.lblNewTreeInstructions)
        Me.pnlTreeView.Controls.Add(Me.pbUpdating)
        Me.pnlTreeView.Location = New System.Drawing.Point(17, 12)
        Me.pnlTreeView.Name = "pnlTreeView"
        Me.pnlTreeView.Size = New System.Drawing.Size(280, 404)
        Me.pnlTreeView.TabIndex = 0
        '
        'lblNewTreeInstructions
        '
        Me.lblNewTreeInstructions.BackColor = System.Drawing.Color.White
        Me.lblNewTreeInstructions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNewTreeInstructions.Location = New System.Drawing.Point(3, 42)
        Me.lblNewTreeInstructions.Name = "lblNewTreeInstructions"
        Me.lblNewTreeInstructions.Size = New System.Drawing.Size(274, 26)
        Me.lblNewTreeInstructions.TabIndex = 11
        Me.lblNewTreeInstructions.Text = "To start creating your category tree" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & " right click in " & _
            "the white space below"
        Me.lblNewTreeInstructions.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblNewTreeInstructions.Visible = False
        '
        'pbUpdating
        '
        Me.pbUpdating.Location = New System.Drawing.Point(0, 386)
        Me.pbUpdating.Name = "pbUpdating"
        Me.pbUpdating.Size = New System.Drawing.Size(78, 18)
        Me.pbUpdating.TabIndex = 10
        '
        'cmEditNode
        '
        Me.cmEditNode.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmEditNode_EditMenuItem, Me.cmEditNode_DeleteMenuItem, Me.cmEditNode_InsertNewMenuItem, Me.cmEditNode_CopyNameMenuItem, Me.ToolStripSeparator2, Me.cmEditNode_CancelMenuItem})
        Me.cmEditNode.Name = "cmEditNode"
        Me.cmEditNode.Size = New System.Drawing.Size(154, 120)
        '
        'cmEditNode_EditMenuItem
        '
        Me.cmEditNode_EditMenuItem.Name = "cmEditNode_EditMenuItem"
        Me.cmEditNode_EditMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.cmEditNode_EditMenuItem.Text = "&Rename"
        '
        'cmEditNode_DeleteMenuItem
        '
        Me.cmEditNode_DeleteMenuItem.Name = "cmEditNode_DeleteMenuItem"
        Me.cmEditNode_DeleteMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.cmEditNode_DeleteMenuItem.Text = "&Delete"
        '
        'cmEditNode_InsertNewMenuItem
        '
        Me.cmEditNode_InsertNewMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmEditNode_InsertAboveMenuItem, Me.cmEditNode_InsertBelowMenuItem, Me.cmEditNode_InsertChildOfMenuItem})
        Me.cmEditNode_InsertNewMenuItem.Name = "cmEditNode_InsertNewMenuItem"
        Me.cmEditNode_InsertNewMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.cmEditNode_InsertNewMenuItem.Text = "&Insert New ..."
        '
        'cmEditNode_InsertAboveMenuItem
        '
        Me.cmEditNode_InsertAboveMenuItem.Name = "cmEditNode_InsertAboveMenuItem"
        Me.cmEditNode_InsertAboveMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.cmEditNode_InsertAboveMenuItem.Text = "&Above {XXX}"
        '
        'cmEditNode_InsertBelowMenuItem
        '
        Me.cmEditNode_InsertBelowMenuItem.Name = "cmEditNode_InsertBelowMenuItem"
        Me.cmEditNode_InsertBelowMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.cmEditNode_InsertBelowMenuItem.Text = "&Below {XXX}"
        '
        'cmEditNode_InsertChildOfMenuItem
        '
        Me.cmEditNode_InsertChildOfMenuItem.Name = "cmEditNode_InsertChildOfMenuItem"
        Me.cmEditNode_InsertChildOfMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.cmEditNode_InsertChildOfMenuItem.Text = "&Child of {XXX}"
        '
        'cmEditNode_CopyNameMenuItem
        '
        Me.cmEditNode_CopyNameMenuItem.Name = "cmEditNode_CopyNameMenuItem"
        Me.cmEditNode_CopyNameMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.cmEditNode_CopyNameMenuItem.Text = "C&opy Name"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(150, 6)
        '
        'cmEditNode_CancelMenuItem
        '
        Me.cmEditNode_CancelMenuItem.Name = "cmEditNode_CancelMenuItem"
        Me.cmEditNode_CancelMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.cmEditNode_CancelMenuItem.Text = "&Cancel"
        '
        'cmMoveNode
        '
        Me.cmMoveNode.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmMoveNode_AboveMenuItem, Me.cmMoveNode_BelowMenuItem, Me.cmMoveNode_AsChildOfMenuItem, Me.ToolStripSeparator1, Me.cmMoveNode_CancelMenuItem})
        Me.cmMoveNode.Name = "cmMoveNode"
        Me.cmMoveNode.Size = New System.Drawing.Size(228, 98)
        '
        'cmMoveNode_AboveMenuItem
        '
        Me.cmMoveNode_AboveMenuItem.Name = "cmMoveNode_AboveMenuItem"
        Me.cmMoveNode_AboveMenuItem.Size = New System.Drawing.Size(227, 22)
        Me.cmMoveNode_AboveMenuItem.Text = "Move {XXX} &above {YYY}"
        '
        'cmMoveNode_BelowMenuItem
        '
        Me.cmMoveNode_BelowMenuItem.Name = "cmMoveNode_BelowMenuItem"
        Me.cmMoveNode_BelowMenuItem.Size = New System.Drawing.Size(227, 22)
        Me.cmMoveNode_BelowMenuItem.Text = "Move {XXX} &below {YYY}"
        '
        'cmMoveNode_AsChildOfMenuItem
        '
        Me.cmMoveNode_AsChildOfMenuItem.Name = "cmMoveNode_AsChildOfMenuItem"
        Me.cmMoveNode_AsChildOfMenuItem.Size = New System.Drawing.Size(227, 22)
        Me.cmMoveNode_AsChildOfMenuItem.Text = "Move {XXX} as child of {YYY} "
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(224, 6)
        '
        'cmMoveNode_CancelMenuItem
        '
        Me.cmMoveNode_CancelMenuItem.Name = "cmMoveNode_CancelMenuItem"
        Me.cmMoveNode_CancelMenuItem.Size = New System.Drawing.Size(227, 22)
        Me.cmMoveNode_CancelMenuItem.Text = "&Cancel"
        '
        'cmNewCategory
        '
        Me.cmNewCategory.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmNewCategory_AddNewMenuItem, Me.ToolStripSeparator5, Me.CancelToolStripMenuItem2})
        Me.cmNewCategory.Name = "cmNewCategory"
        Me.cmNewCategory.Size = New System.Drawing.Size(203, 54)
        '
        'cmNewCategory_AddNewMenuItem
        '
        Me.cmNewCategory_AddNewMenuItem.Name = "cmNewCategory_AddNewMenuItem"
        Me.cmNewCategory_AddNewMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.cmNewCategory_AddNewMenuItem.Text = "&Add New Root Category"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(199, 6)
        '
        'CancelToolStripMenuItem2
        '
        Me.CancelToolStripMenuItem2.Name = "CancelToolStripMenuItem2"
        Me.CancelToolStripMenuItem2.Size = New System.Drawing.Size(202, 22)
        Me.CancelToolStripMenuItem2.Text = "&Cancel"
        '
        'gbValidLevels
        '
        Me.gbValidLevels.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbValidLevels.Controls.Add(Me.chkAllLevels)
        Me.gbValidLevels.Controls.Add(Me.chkCampaignActivity)
        Me.gbValidLevels.Controls.Add(Me.chkProblem)
        Me.gbValidLevels.Controls.Add(Me.chkContact)
        Me.gbValidLevels.Controls.Add(Me.chkDivision)
        Me.gbValidLevels.Controls.Add(Me.chkCampaign)
        Me.gbValidLevels.Controls.Add(Me.chkLead)
        Me.gbValidLevels.Controls.Add(Me.chkCompany)
        Me.gbValidLevels.Location = New System.Drawing.Point(314, 40)
        Me.gbValidLevels.Name = "gbValidLevels"
        Me.gbValidLevels.Size = New System.Drawing.Size(156, 207)
        Me.gbValidLevels.TabIndex = 2
        Me.gbValidLevels.TabStop = False
        Me.gbValidLevels.Text = "Valid Levels:"
        '
        'chkAllLevels
        '
        Me.chkAllLevels.AutoSize = True
        Me.chkAllLevels.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAllLevels.Location = New System.Drawing.Point(6, 19)
        Me.chkAllLevels.Name = "chkAllLevels"
        Me.chkAllLevels.Size = New System.Drawing.Size(48, 17)
        Me.chkAllLevels.TabIndex = 8
        Me.chkAllLevels.Text = "ALL"
        Me.chkAllLevels.UseVisualStyleBackColor = True
        '
        'chkCampaignActivity
        '
        Me.chkCampaignActivity.AutoSize = True
        Me.chkCampaignActivity.Location = New System.Drawing.Point(6, 180)
        Me.chkCampaignActivity.Name = "chkCampaignActivity"
        Me.chkCampaignActivity.Size = New System.Drawing.Size(110, 17)
        Me.chkCampaignActivity.TabIndex = 7
        Me.chkCampaignActivity.Text = "Campaign Activity"
        Me.chkCampaignActivity.UseVisualStyleBackColor = True
        '
        'chkProblem
        '
        Me.chkProblem.AutoSize = True
        Me.chkProblem.Location = New System.Drawing.Point(6, 134)
        Me.chkProblem.Name = "chkProblem"
        Me.chkProblem.Size = New System.Drawing.Size(64, 17)
        Me.chkProblem.TabIndex = 5
        Me.chkProblem.Text = "Problem"
        Me.chkProblem.UseVisualStyleBackColor = True
        '
        'chkContact
        '
        Me.chkContact.AutoSize = True
        Me.chkContact.Location = New System.Drawing.Point(6, 88)
        Me.chkContact.Name = "chkContact"
        Me.chkContact.Size = New System.Drawing.Size(63, 17)
        Me.chkContact.TabIndex = 2
        Me.chkContact.Text = "Contact"
        Me.chkContact.UseVisualStyleBackColor = True
        '
        'chkDivision
        '
        Me.chkDivision.AutoSize = True
        Me.chkDivision.Location = New System.Drawing.Point(6, 65)
        Me.chkDivision.Name = "chkDivision"
        Me.chkDivision.Size = New System.Drawing.Size(63, 17)
        Me.chkDivision.TabIndex = 1
        Me.chkDivision.Text = "Division"
        Me.chkDivision.UseVisualStyleBackColor = True
        '
        'chkCampaign
        '
        Me.chkCampaign.AutoSize = True
        Me.chkCampaign.Location = New System.Drawing.Point(6, 157)
        Me.chkCampaign.Name = "chkCampaign"
        Me.chkCampaign.Size = New System.Drawing.Size(73, 17)
        Me.chkCampaign.TabIndex = 6
        Me.chkCampaign.Text = "Campaign"
        Me.chkCampaign.UseVisualStyleBackColor = True
        '
        'chkLead
        '
        Me.chkLead.AutoSize = True
        Me.chkLead.Location = New System.Drawing.Point(6, 111)
        Me.chkLead.Name = "chkLead"
        Me.chkLead.Size = New System.Drawing.Size(50, 17)
        Me.chkLead.TabIndex = 4
        Me.chkLead.Text = "Lead"
        Me.chkLead.UseVisualStyleBackColor = True
        '
        'chkCompany
        '
        Me.chkCompany.AutoSize = True
        Me.chkCompany.Location = New System.Drawing.Point(6, 42)
        Me.chkCompany.Name = "chkCompany"
        Me.chkCompany.Size = New System.Drawing.Size(70, 17)
        Me.chkCompany.TabIndex = 0
        Me.chkCompany.Text = "Company"
        Me.chkCompany.UseVisualStyleBackColor = True
        '
        'lblSelectModeMessage
        '
        Me.lblSelectModeMessage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSelectModeMessage.Location = New System.Drawing.Point(317, 263)
        Me.lblSelectModeMessage.Name = "lblSelectModeMessage"
        Me.lblSelectModeMessage.Size = New System.Drawing.Size(144, 51)
        Me.lblSelectModeMessage.TabIndex = 5
        Me.lblSelectModeMessage.Text = "Browse the tree to find the category you want to use and double click to select i" & _
            "t."
        Me.lblSelectModeMessage.Visible = False
        '
        'frmCategoriesManager
        '
        Me.AcceptButton = Me.btnAccept
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(482, 428)
        Me.Controls.Add(Me.lblSelectModeMessage)
        Me.Controls.Add(Me.pnlTreeView)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnAccept)
        Me.Controls.Add(Me.gbValidLevels)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(490, 462)
        Me.Name = "frmCategoriesManager"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmCategoriesManager"
        Me.pnlTreeView.ResumeLayout(False)
        Me.cmEditNode.ResumeLayout(False)
        Me.cmMoveNode.ResumeLayout(False)
        Me.cmNewCategory.ResumeLayout(False)
        Me.gbValidLevels.ResumeLayout(False)
        Me.gbValidLevels.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnAccept As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents pnlTreeView As System.Windows.Forms.Panel
    Friend WithEvents cmEditNode As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmEditNode_EditMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmEditNode_InsertNewMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmEditNode_InsertBelowMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmEditNode_InsertAboveMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmMoveNode As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmMoveNode_BelowMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmMoveNode_AboveMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmMoveNode_AsChildOfMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmMoveNode_CancelMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmEditNode_DeleteMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmEditNode_InsertChildOfMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmEditNode_CancelMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmNewCategory As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmNewCategory_AddNewMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pbUpdating As System.Windows.Forms.ProgressBar
    Friend WithEvents gbValidLevels As System.Windows.Forms.GroupBox
    Friend WithEvents chkCampaign As System.Windows.Forms.CheckBox
    Friend WithEvents chkLead As System.Windows.Forms.CheckBox
    Friend WithEvents chkCompany As System.Windows.Forms.CheckBox
    Friend WithEvents chkCampaignActivity As System.Windows.Forms.CheckBox
    Friend WithEvents chkProblem As System.Windows.Forms.CheckBox
    Friend WithEvents chkContact As System.Windows.Forms.CheckBox
    Friend WithEvents chkDivision As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CancelToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkAllLevels As System.Windows.Forms.CheckBox
    Friend WithEvents lblNewTreeInstructions As System.Windows.Forms.Label
    Friend WithEvents cmEditNode_CopyNameMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblSelectModeMessage As System.Windows.Forms.Label
End Class
