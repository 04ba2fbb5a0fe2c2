Namespace CrmCore.UI
Partial Class CrmTabControl

    ''' <summary>
    ''' The designer part the tab control's designer file declares fields for: a strip of page
    ''' tabs (one per open window) across the whole control and the tab context menu.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pvMain = New Telerik.WinControls.UI.RadPageView()
        Me.Office2013LightTheme1 = New Telerik.WinControls.Themes.Office2013LightTheme()
        Me.ctxMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxCloseTab = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxCloseOtherTabs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxCloseAllTabs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ctxDuplicateTab = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.pvMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctxMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'pvMain
        '
        Me.pvMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pvMain.Location = New System.Drawing.Point(0, 0)
        Me.pvMain.Name = "pvMain"
        Me.pvMain.Size = New System.Drawing.Size(800, 30)
        Me.pvMain.TabIndex = 0
        Me.pvMain.ThemeName = "Office2013Light"
        '
        'ctxMenu
        '
        Me.ctxMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxCloseTab, Me.ctxCloseOtherTabs, Me.ctxCloseAllTabs, Me.ToolStripSeparator1, Me.ctxDuplicateTab})
        Me.ctxMenu.Name = "ctxMenu"
        Me.ctxCloseTab.Name = "ctxCloseTab"
        Me.ctxCloseTab.Text = "Close Tab"
        Me.ctxCloseOtherTabs.Name = "ctxCloseOtherTabs"
        Me.ctxCloseOtherTabs.Text = "Close Other Tabs"
        Me.ctxCloseAllTabs.Name = "ctxCloseAllTabs"
        Me.ctxCloseAllTabs.Text = "Close All Tabs"
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ctxDuplicateTab.Name = "ctxDuplicateTab"
        Me.ctxDuplicateTab.Text = "Duplicate Tab"
        '
        'CrmTabControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.pvMain)
        Me.Name = "CrmTabControl"
        Me.Size = New System.Drawing.Size(800, 30)
        CType(Me.pvMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctxMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
End Namespace
