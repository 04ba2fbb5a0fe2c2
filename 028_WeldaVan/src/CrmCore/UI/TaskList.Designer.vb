Namespace CrmCore.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskList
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
        Me.ctxMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SortByToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ForenameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SurnameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DivisionNameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DescriptionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TypeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DueToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SortDirectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AscendingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DescendingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ShowDueTimeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowUpcomingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.AutoRefreshToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlItemCounts = New System.Windows.Forms.Panel()
        Me.lblItemCount = New System.Windows.Forms.Label()
        Me.pnlList = New System.Windows.Forms.Panel()
        Me.llblShowAllRecalls = New System.Windows.Forms.LinkLabel()
        Me.ctxMenu.SuspendLayout()
        Me.pnlItemCounts.SuspendLayout()
        Me.SuspendLayout()
        '
        'ctxMenu
        '
        Me.ctxMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SortByToolStripMenuItem, Me.SortDirectionToolStripMenuItem, Me.ToolStripSeparator1, Me.ShowDueTimeToolStripMenuItem, Me.ShowUpcomingToolStripMenuItem, Me.ToolStripSeparator2, Me.AutoRefreshToolStripMenuItem})
        Me.ctxMenu.Name = "ContextMenuStrip1"
        Me.ctxMenu.Size = New System.Drawing.Size(163, 126)
        '
        'SortByToolStripMenuItem
        '
        Me.SortByToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ForenameToolStripMenuItem, Me.SurnameToolStripMenuItem, Me.DivisionNameToolStripMenuItem, Me.DescriptionToolStripMenuItem, Me.TypeToolStripMenuItem, Me.DueToolStripMenuItem})
        Me.SortByToolStripMenuItem.Name = "SortByToolStripMenuItem"
        Me.SortByToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.SortByToolStripMenuItem.Text = "Sort By"
        '
        'ForenameToolStripMenuItem
        '
        Me.ForenameToolStripMenuItem.CheckOnClick = True
        Me.ForenameToolStripMenuItem.Name = "ForenameToolStripMenuItem"
        Me.ForenameToolStripMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.ForenameToolStripMenuItem.Tag = "Forename"
        Me.ForenameToolStripMenuItem.Text = "Forename"
        '
        'SurnameToolStripMenuItem
        '
        Me.SurnameToolStripMenuItem.CheckOnClick = True
        Me.SurnameToolStripMenuItem.Name = "SurnameToolStripMenuItem"
        Me.SurnameToolStripMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.SurnameToolStripMenuItem.Tag = "Surname"
        Me.SurnameToolStripMenuItem.Text = "Surname"
        '
        'DivisionNameToolStripMenuItem
        '
        Me.DivisionNameToolStripMenuItem.CheckOnClick = True
        Me.DivisionNameToolStripMenuItem.Name = "DivisionNameToolStripMenuItem"
        Me.DivisionNameToolStripMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.DivisionNameToolStripMenuItem.Tag = "DivisionName"
        Me.DivisionNameToolStripMenuItem.Text = "Division Name"
        '
        'DescriptionToolStripMenuItem
        '
        Me.DescriptionToolStripMenuItem.CheckOnClick = True
        Me.DescriptionToolStripMenuItem.Name = "DescriptionToolStripMenuItem"
        Me.DescriptionToolStripMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.DescriptionToolStripMenuItem.Tag = "Description"
        Me.DescriptionToolStripMenuItem.Text = "Description"
        '
        'TypeToolStripMenuItem
        '
        Me.TypeToolStripMenuItem.CheckOnClick = True
        Me.TypeToolStripMenuItem.Name = "TypeToolStripMenuItem"
        Me.TypeToolStripMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.TypeToolStripMenuItem.Tag = "ObjectType"
        Me.TypeToolStripMenuItem.Text = "Type"
        '
        'DueToolStripMenuItem
        '
        Me.DueToolStripMenuItem.CheckOnClick = True
        Me.DueToolStripMenuItem.Name = "DueToolStripMenuItem"
        Me.DueToolStripMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.DueToolStripMenuItem.Tag = "Due"
        Me.DueToolStripMenuItem.Text = "Due"
        '
        'SortDirectionToolStripMenuItem
        '
        Me.SortDirectionToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AscendingToolStripMenuItem, Me.DescendingToolStripMenuItem})
        Me.SortDirectionToolStripMenuItem.Name = "SortDirectionToolStripMenuItem"
        Me.SortDirectionToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.SortDirectionToolStripMenuItem.Text = "Sort Direction"
        '
        'AscendingToolStripMenuItem
        '
        Me.AscendingToolStripMenuItem.CheckOnClick = True
        Me.AscendingToolStripMenuItem.Name = "AscendingToolStripMenuItem"
        Me.AscendingToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.AscendingToolStripMenuItem.Text = "Ascending"
        '
        'DescendingToolStripMenuItem
        '
        Me.DescendingToolStripMenuItem.CheckOnClick = True
        Me.DescendingToolStripMenuItem.Name = "DescendingToolStripMenuItem"
        Me.DescendingToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.DescendingToolStripMenuItem.Text = "Descending"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(159, 6)
        '
        'ShowDueTimeToolStripMenuItem
        '
        Me.ShowDueTimeToolStripMenuItem.CheckOnClick = True
        Me.ShowDueTimeToolStripMenuItem.Name = "ShowDueTimeToolStripMenuItem"
        Me.ShowDueTimeToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.ShowDueTimeToolStripMenuItem.Text = "Show Due Time"
        '
        'ShowUpcomingToolStripMenuItem
        '
        Me.ShowUpcomingToolStripMenuItem.CheckOnClick = True
        Me.ShowUpcomingToolStripMenuItem.Name = "ShowUpcomingToolStripMenuItem"
        Me.ShowUpcomingToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.ShowUpcomingToolStripMenuItem.Text = "Show Upcoming"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(159, 6)
        '
        'AutoRefreshToolStripMenuItem
        '
        Me.AutoRefreshToolStripMenuItem.CheckOnClick = True
        Me.AutoRefreshToolStripMenuItem.Name = "AutoRefreshToolStripMenuItem"
        Me.AutoRefreshToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.AutoRefreshToolStripMenuItem.Text = "Auto Refresh"
        '
        'pnlItemCounts
        '
        Me.pnlItemCounts.Controls.Add(Me.lblItemCount)
        Me.pnlItemCounts.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlItemCounts.Location = New System.Drawing.Point(0, 351)
        Me.pnlItemCounts.Name = "pnlItemCounts"
        Me.pnlItemCounts.Size = New System.Drawing.Size(313, 22)
        Me.pnlItemCounts.TabIndex = 2
        '
        'lblItemCount
        '
        Me.lblItemCount.AutoSize = True
        Me.lblItemCount.Location = New System.Drawing.Point(3, 2)
        Me.lblItemCount.Name = "lblItemCount"
        Me.lblItemCount.Size = New System.Drawing.Size(158, 17)
        Me.lblItemCount.TabIndex = 0
        Me.lblItemCount.Tag = "Total: {0}       Overdue: {1}"
        Me.lblItemCount.Text = "Total: {0}       Overdue: {1}"
        '
        'pnlList
        '
        Me.pnlList.AutoScroll = True
        Me.pnlList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlList.Location = New System.Drawing.Point(0, 0)
        Me.pnlList.Name = "pnlList"
        Me.pnlList.Size = New System.Drawing.Size(313, 351)
        Me.pnlList.TabIndex = 3
        '
        'llblShowAllRecalls
        '
        Me.llblShowAllRecalls.AutoSize = True
        Me.llblShowAllRecalls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.llblShowAllRecalls.Location = New System.Drawing.Point(0, 373)
        Me.llblShowAllRecalls.Name = "llblShowAllRecalls"
        Me.llblShowAllRecalls.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.llblShowAllRecalls.Size = New System.Drawing.Size(100, 17)
        Me.llblShowAllRecalls.TabIndex = 4
        Me.llblShowAllRecalls.TabStop = True
        Me.llblShowAllRecalls.Text = "Show all recalls"
        Me.llblShowAllRecalls.Visible = False
        '
        'TaskList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(Me.pnlList)
        Me.Controls.Add(Me.pnlItemCounts)
        Me.Controls.Add(Me.llblShowAllRecalls)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "TaskList"
        Me.Size = New System.Drawing.Size(313, 390)
        Me.ctxMenu.ResumeLayout(False)
        Me.pnlItemCounts.ResumeLayout(False)
        Me.pnlItemCounts.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ctxMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SortByToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ForenameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SurnameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DivisionNameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DescriptionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TypeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DueToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SortDirectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AscendingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DescendingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ShowDueTimeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlItemCounts As System.Windows.Forms.Panel
    Friend WithEvents lblItemCount As System.Windows.Forms.Label
    Friend WithEvents pnlList As System.Windows.Forms.Panel
    Friend WithEvents ShowUpcomingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AutoRefreshToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents llblShowAllRecalls As System.Windows.Forms.LinkLabel

End Class
End Namespace
