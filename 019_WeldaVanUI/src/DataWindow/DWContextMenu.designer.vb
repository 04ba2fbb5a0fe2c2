Namespace DataWindow
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DWContextMenu
    Inherits System.Windows.Forms.ContextMenuStrip

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <Global.System.Diagnostics.DebuggerNonUserCode()> _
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
    
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BeforeOpenDetailsSeperator = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BeforeExportSeperator = New System.Windows.Forms.ToolStripSeparator()
        Me.ChooseMoveMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BeforeSortSeperator = New System.Windows.Forms.ToolStripSeparator()
        Me.OpenDetailsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BeforeFilterSeperator = New System.Windows.Forms.ToolStripSeparator()
        Me.FilterBySelectionMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FilterExcludingSelectionMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveSelectionFilterMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OriginalFilterMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SortAscendingMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SortDescendingMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OriginalSortMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BeforeSpecifySeperator = New System.Windows.Forms.ToolStripSeparator()
        Me.BeforeChooseColumnsSeperator = New System.Windows.Forms.ToolStripSeparator()
        Me.SpecifyFilterMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpecifySortMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BeforeNotifySeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.NotifyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BeforeSendToActivitySeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.SendContactsToActivity = New System.Windows.Forms.ToolStripMenuItem()
        Me.SuspendLayout()
        '
        'CutToolStripMenuItem
        '
        Me.CutToolStripMenuItem.Name = "CutToolStripMenuItem"
        Me.CutToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.CutToolStripMenuItem.Text = "Cut"
        Me.CutToolStripMenuItem.Visible = False
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.CopyToolStripMenuItem.Text = "Copy"
        Me.CopyToolStripMenuItem.Visible = False
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.PasteToolStripMenuItem.Text = "Paste"
        Me.PasteToolStripMenuItem.Visible = False
        '
        'BeforeOpenDetailsSeperator
        '
        Me.BeforeOpenDetailsSeperator.Name = "BeforeOpenDetailsSeperator"
        Me.BeforeOpenDetailsSeperator.Size = New System.Drawing.Size(202, 6)
        Me.BeforeOpenDetailsSeperator.Visible = False
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save As"
        '
        'PrintToolStripMenuItem
        '
        Me.PrintToolStripMenuItem.Name = "PrintToolStripMenuItem"
        Me.PrintToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.PrintToolStripMenuItem.Text = "Print"
        '
        'BeforeExportSeperator
        '
        Me.BeforeExportSeperator.Name = "BeforeExportSeperator"
        Me.BeforeExportSeperator.Size = New System.Drawing.Size(202, 6)
        '
        'ChooseMoveMenuItem
        '
        Me.ChooseMoveMenuItem.Name = "ChooseMoveMenuItem"
        Me.ChooseMoveMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.ChooseMoveMenuItem.Text = "Choose/Move Columns"
        '
        'BeforeSortSeperator
        '
        Me.BeforeSortSeperator.Name = "BeforeSortSeperator"
        Me.BeforeSortSeperator.Size = New System.Drawing.Size(202, 6)
        '
        'OpenDetailsMenuItem
        '
        Me.OpenDetailsMenuItem.Name = "OpenDetailsMenuItem"
        Me.OpenDetailsMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.OpenDetailsMenuItem.Text = "Open Details..."
        '
        'BeforeFilterSeperator
        '
        Me.BeforeFilterSeperator.Name = "BeforeFilterSeperator"
        Me.BeforeFilterSeperator.Size = New System.Drawing.Size(202, 6)
        '
        'FilterBySelectionMenuItem
        '
        Me.FilterBySelectionMenuItem.Name = "FilterBySelectionMenuItem"
        Me.FilterBySelectionMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.FilterBySelectionMenuItem.Text = "Filter By Selection"
        '
        'FilterExcludingSelectionMenuItem
        '
        Me.FilterExcludingSelectionMenuItem.Name = "FilterExcludingSelectionMenuItem"
        Me.FilterExcludingSelectionMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.FilterExcludingSelectionMenuItem.Text = "Filter Excluding Selection"
        '
        'RemoveSelectionFilterMenuItem
        '
        Me.RemoveSelectionFilterMenuItem.Name = "RemoveSelectionFilterMenuItem"
        Me.RemoveSelectionFilterMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.RemoveSelectionFilterMenuItem.Text = "Remove Selection Filter"
        '
        'OriginalFilterMenuItem
        '
        Me.OriginalFilterMenuItem.Name = "OriginalFilterMenuItem"
        Me.OriginalFilterMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.OriginalFilterMenuItem.Text = "Original Filter"
        '
        'SortAscendingMenuItem
        '
        Me.SortAscendingMenuItem.Name = "SortAscendingMenuItem"
        Me.SortAscendingMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.SortAscendingMenuItem.Text = "Sort Ascending"
        '
        'SortDescendingMenuItem
        '
        Me.SortDescendingMenuItem.Name = "SortDescendingMenuItem"
        Me.SortDescendingMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.SortDescendingMenuItem.Text = "Sort Descending"
        '
        'OriginalSortMenuItem
        '
        Me.OriginalSortMenuItem.Name = "OriginalSortMenuItem"
        Me.OriginalSortMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.OriginalSortMenuItem.Text = "Original Sort"
        '
        'BeforeSpecifySeperator
        '
        Me.BeforeSpecifySeperator.Name = "BeforeSpecifySeperator"
        Me.BeforeSpecifySeperator.Size = New System.Drawing.Size(202, 6)
        '
        'BeforeChooseColumnsSeperator
        '
        Me.BeforeChooseColumnsSeperator.Name = "BeforeChooseColumnsSeperator"
        Me.BeforeChooseColumnsSeperator.Size = New System.Drawing.Size(202, 6)
        '
        'SpecifyFilterMenuItem
        '
        Me.SpecifyFilterMenuItem.Name = "SpecifyFilterMenuItem"
        Me.SpecifyFilterMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.SpecifyFilterMenuItem.Text = "Specify Filter..."
        '
        'SpecifySortMenuItem
        '
        Me.SpecifySortMenuItem.Name = "SpecifySortMenuItem"
        Me.SpecifySortMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.SpecifySortMenuItem.Text = "Specify Sort..."
        '
        'BeforeNotifySeparator
        '
        Me.BeforeNotifySeparator.Name = "BeforeNotifySeparator"
        Me.BeforeNotifySeparator.Size = New System.Drawing.Size(202, 6)
        '
        'NotifyToolStripMenuItem
        '
        Me.NotifyToolStripMenuItem.Name = "NotifyToolStripMenuItem"
        Me.NotifyToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.NotifyToolStripMenuItem.Text = "Notify..."
        '
        'SendContactsToActivity
        '
        Me.SendContactsToActivity.Name = "SendContactsToActivity"
        Me.SendContactsToActivity.Size = New System.Drawing.Size(205, 22)
        Me.SendContactsToActivity.Text = "Send Contacts To Activity"
        '
        'DWContextMenu
        '
        Me.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CutToolStripMenuItem, Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem, Me.BeforeOpenDetailsSeperator, Me.OpenDetailsMenuItem, Me.BeforeFilterSeperator, Me.FilterBySelectionMenuItem, Me.FilterExcludingSelectionMenuItem, Me.RemoveSelectionFilterMenuItem, Me.OriginalFilterMenuItem, Me.BeforeSortSeperator, Me.SortAscendingMenuItem, Me.SortDescendingMenuItem, Me.OriginalSortMenuItem, Me.BeforeSpecifySeperator, Me.SpecifyFilterMenuItem, Me.SpecifySortMenuItem, Me.BeforeChooseColumnsSeperator, Me.ChooseMoveMenuItem, Me.BeforeSendToActivitySeparator, Me.SendContactsToActivity, Me.BeforeExportSeperator, Me.PrintToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.BeforeNotifySeparator, Me.NotifyToolStripMenuItem})
        Me.Size = New System.Drawing.Size(206, 420)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents BeforeOpenDetailsSeperator As ToolStripSeparator
    Public WithEvents SaveAsToolStripMenuItem As ToolStripMenuItem
    Public WithEvents CutToolStripMenuItem As ToolStripMenuItem
    Public WithEvents CopyToolStripMenuItem As ToolStripMenuItem
    Public WithEvents PasteToolStripMenuItem As ToolStripMenuItem
    Public WithEvents PrintToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents BeforeExportSeperator As ToolStripSeparator
    Friend WithEvents ChooseMoveMenuItem As ToolStripMenuItem
    Friend WithEvents BeforeSortSeperator As ToolStripSeparator
    Friend WithEvents OpenDetailsMenuItem As ToolStripMenuItem
    Friend WithEvents BeforeFilterSeperator As ToolStripSeparator
    Friend WithEvents FilterBySelectionMenuItem As ToolStripMenuItem
    Friend WithEvents FilterExcludingSelectionMenuItem As ToolStripMenuItem
    Friend WithEvents RemoveSelectionFilterMenuItem As ToolStripMenuItem
    Friend WithEvents OriginalFilterMenuItem As ToolStripMenuItem
    Friend WithEvents SortAscendingMenuItem As ToolStripMenuItem
    Friend WithEvents SortDescendingMenuItem As ToolStripMenuItem
    Friend WithEvents OriginalSortMenuItem As ToolStripMenuItem
    Friend WithEvents BeforeSpecifySeperator As ToolStripSeparator
    Friend WithEvents BeforeChooseColumnsSeperator As ToolStripSeparator
    Friend WithEvents SpecifyFilterMenuItem As ToolStripMenuItem
    Friend WithEvents SpecifySortMenuItem As ToolStripMenuItem
    Friend WithEvents BeforeNotifySeparator As ToolStripSeparator
    Friend WithEvents NotifyToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SendContactsToActivity As ToolStripMenuItem
    Friend WithEvents BeforeSendToActivitySeparator As ToolStripSeparator
End Class
End Namespace
