Namespace CrmCore.UI
Partial Class CrmHostForm

    ''' <summary>
    ''' Set while a popup of the shell (user menu, dialler, breadcrumb list) is open; the popup
    ''' clears it when it closes.
    ''' </summary>
    Friend Property HasOpenDialog As Boolean

    ''' <summary>
    ''' The designer part the form's designer file declares fields for: the ribbon at the top (form
    ''' icon, user name and picture on it), the status bar at the bottom, and between them the dock
    ''' container whose main panel holds the window tabs over the host panel that takes the
    ''' adopted frame's MDI area.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Windows8Theme1 = New Telerik.WinControls.Themes.Windows8Theme()
        Me.rbMain = New Telerik.WinControls.UI.RadRibbonBar()
        Me.RadRibbonBarBackstageView1 = New Telerik.WinControls.UI.RadRibbonBarBackstageView()
        Me.OfficeShape1 = New Telerik.WinControls.UI.OfficeShape()
        Me.TabOffice12Shape1 = New Telerik.WinControls.UI.TabOffice12Shape()
        Me.pbFormIcon = New System.Windows.Forms.PictureBox()
        Me.pbUserIcon = New System.Windows.Forms.PictureBox()
        Me.lblUserName = New ImageLabel()
        Me.pnlStatusBar = New System.Windows.Forms.Panel()
        Me.statusStrip = New Telerik.WinControls.UI.RadStatusStrip()
        Me.RadLabelElement1 = New Telerik.WinControls.UI.RadLabelElement()
        Me.RadButtonElement1 = New Telerik.WinControls.UI.RadButtonElement()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.DockContainer1 = New DockContainer()
        Me.pnlCrmControls = New System.Windows.Forms.Panel()
        Me.CrmTabs = New CrmTabControl()
        Me.pnlCrmPadding = New System.Windows.Forms.Panel()
        Me.pnlCrmHost = New System.Windows.Forms.Panel()
        Me.TreeViewDataBindingListBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ReportsMenuRowBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.rbMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.statusStrip, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbFormIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbUserIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'rbMain
        '
        Me.rbMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.rbMain.Name = "rbMain"
        Me.rbMain.Size = New System.Drawing.Size(1000, 150)
        Me.rbMain.TabIndex = 0
        Me.rbMain.Text = "WeldaVan CRM"
        Me.rbMain.ThemeName = "Windows8"
        '
        'pbFormIcon
        '
        Me.pbFormIcon.Location = New System.Drawing.Point(4, 4)
        Me.pbFormIcon.Name = "pbFormIcon"
        Me.pbFormIcon.Size = New System.Drawing.Size(16, 16)
        Me.pbFormIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbFormIcon.Image = Global.WeldaVan.CrmCore.Resources.logo_pscrm_formicon
        Me.rbMain.Controls.Add(Me.pbFormIcon)
        '
        'pbUserIcon
        '
        Me.pbUserIcon.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.pbUserIcon.Location = New System.Drawing.Point(960, 30)
        Me.pbUserIcon.Name = "pbUserIcon"
        Me.pbUserIcon.Size = New System.Drawing.Size(24, 24)
        Me.pbUserIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.rbMain.Controls.Add(Me.pbUserIcon)
        '
        'lblUserName
        '
        Me.lblUserName.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.lblUserName.AutoSize = True
        Me.lblUserName.Location = New System.Drawing.Point(880, 34)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Image = Global.WeldaVan.CrmCore.Resources.usermenu_arrow
        '
        'pnlStatusBar / statusStrip
        '
        Me.statusStrip.Items.AddRange(New Telerik.WinControls.RadItem() {Me.RadLabelElement1, Me.RadButtonElement1})
        Me.statusStrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.statusStrip.Name = "statusStrip"
        Me.RadLabelElement1.Name = "RadLabelElement1"
        Me.RadButtonElement1.Name = "RadButtonElement1"
        Me.pnlStatusBar.Controls.Add(Me.statusStrip)
        Me.pnlStatusBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlStatusBar.Name = "pnlStatusBar"
        Me.pnlStatusBar.Size = New System.Drawing.Size(1000, 24)
        '
        'pnlCrmHost: the adopted frame's MDI area goes here
        '
        Me.pnlCrmHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlCrmHost.Name = "pnlCrmHost"
        Me.pnlCrmPadding.Controls.Add(Me.pnlCrmHost)
        Me.pnlCrmPadding.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlCrmPadding.Name = "pnlCrmPadding"
        Me.pnlCrmPadding.Padding = New System.Windows.Forms.Padding(1, 0, 1, 0)
        '
        'CrmTabs
        '
        Me.CrmTabs.Dock = System.Windows.Forms.DockStyle.Top
        Me.CrmTabs.Name = "CrmTabs"
        Me.CrmTabs.Size = New System.Drawing.Size(1000, 30)
        Me.pnlCrmControls.Controls.Add(Me.pnlCrmPadding)
        Me.pnlCrmControls.Controls.Add(Me.CrmTabs)
        Me.pnlCrmControls.Name = "pnlCrmControls"
        '
        'DockContainer1 in pnlMain
        '
        Me.DockContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DockContainer1.Name = "DockContainer1"
        Me.pnlMain.Controls.Add(Me.DockContainer1)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Name = "pnlMain"
        '
        'CrmHostForm
        '
        Me.ClientSize = New System.Drawing.Size(1000, 700)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlStatusBar)
        Me.Controls.Add(Me.rbMain)
        Me.Controls.Add(Me.lblUserName)
        Me.KeyPreview = True
        Me.Name = "CrmHostForm"
        Me.Text = "WeldaVan CRM"
        Me.ThemeName = "Windows8"
        CType(Me.rbMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.statusStrip, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbFormIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbUserIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
End Namespace
