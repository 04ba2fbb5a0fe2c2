Namespace CrmCore.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BackstageViewMenu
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

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BackstageViewMenu))
        Me.rpvPages = New Telerik.WinControls.UI.RadPageView()
        Me.pgShare = New Telerik.WinControls.UI.RadPageViewPage()
        Me.pnlGetALink = New System.Windows.Forms.Panel()
        Me.llblCopyDesktopLink = New System.Windows.Forms.LinkLabel()
        Me.llblCopyWebLink = New System.Windows.Forms.LinkLabel()
        Me.txtWebCrmLink = New System.Windows.Forms.TextBox()
        Me.txtDesktopCrmLink = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.lblShareRecord = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.lstShare = New WeldaVan.UI.CustomListBox()
        Me.ilShare = New System.Windows.Forms.ImageList(Me.components)
        Me.pgExport = New Telerik.WinControls.UI.RadPageViewPage()
        Me.pnlSaveAs = New System.Windows.Forms.Panel()
        Me.lstSaveAs = New WeldaVan.UI.CustomListBox()
        Me.ilSaveAs = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lblExportRecord = New System.Windows.Forms.Label()
        Me.pnlBorder = New System.Windows.Forms.Panel()
        Me.lblExport = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.pnlSendTo = New System.Windows.Forms.Panel()
        Me.lstSendTo = New WeldaVan.UI.CustomListBox()
        Me.ilSaveTo = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.lstExportMethod = New WeldaVan.UI.CustomListBox()
        Me.ilSaveMethod = New System.Windows.Forms.ImageList(Me.components)
        Me.pgPrint = New Telerik.WinControls.UI.RadPageViewPage()
        Me.lblPrintRecord = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.lstPrint = New WeldaVan.UI.CustomListBox()
        Me.ilPrint = New System.Windows.Forms.ImageList(Me.components)
        Me.pgAccount = New Telerik.WinControls.UI.RadPageViewPage()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.lblSpellCheckToggle = New System.Windows.Forms.Label()
        Me.lblStartAccountsConnectedToggle = New System.Windows.Forms.Label()
        Me.tglSpellCheck = New Telerik.WinControls.UI.RadToggleSwitch()
        Me.tglStartAccountsConnected = New Telerik.WinControls.UI.RadToggleSwitch()
        Me.llblConnectedUsers = New System.Windows.Forms.LinkLabel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.llblLicensedModules = New System.Windows.Forms.LinkLabel()
        Me.llblChoosePlugins = New System.Windows.Forms.LinkLabel()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.lblLicensedProducts = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lblPublisher = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.llblLoadedPlugins = New System.Windows.Forms.LinkLabel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.llblSwitchAccount = New System.Windows.Forms.LinkLabel()
        Me.llblSignOut = New System.Windows.Forms.LinkLabel()
        Me.llblAboutMe = New System.Windows.Forms.LinkLabel()
        Me.llblChangePhoto = New System.Windows.Forms.LinkLabel()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.lblUsername = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblConnectedTo = New System.Windows.Forms.Label()
        Me.btnAboutCRM = New System.Windows.Forms.Button()
        Me.btnAboutUpdates = New System.Windows.Forms.Button()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.pbAvatar = New System.Windows.Forms.PictureBox()
        Me.pgIntegration = New Telerik.WinControls.UI.RadPageViewPage()
        Me.pbAccountsConnected = New System.Windows.Forms.PictureBox()
        Me.btnToggleAccounts = New System.Windows.Forms.Button()
        Me.pnlOpcos = New System.Windows.Forms.Panel()
        Me.llblBackOfficeProfiles = New System.Windows.Forms.LinkLabel()
        Me.lblConnectedToAccounts = New System.Windows.Forms.Label()
        Me.llblViewConnParams = New System.Windows.Forms.LinkLabel()
        Me.lblAutoMan = New System.Windows.Forms.Label()
        Me.llblAutoManStatus = New System.Windows.Forms.LinkLabel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.rbAccountsImport = New Telerik.WinControls.UI.RadButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.pgTools = New Telerik.WinControls.UI.RadPageViewPage()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.llblClearData = New System.Windows.Forms.LinkLabel()
        Me.rbtnOrdersWiz = New Telerik.WinControls.UI.RadButton()
        Me.rbtnQuarantinedWiz = New Telerik.WinControls.UI.RadButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Office2013LightTheme1 = New Telerik.WinControls.Themes.Office2013LightTheme()
        Me.pbBackButton = New System.Windows.Forms.PictureBox()
        CType(Me.rpvPages, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pgShare.SuspendLayout()
        Me.pnlGetALink.SuspendLayout()
        Me.pgExport.SuspendLayout()
        Me.pnlSaveAs.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.pnlSendTo.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel13.SuspendLayout()
        Me.pgPrint.SuspendLayout()
        Me.pgAccount.SuspendLayout()
        CType(Me.tglSpellCheck, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tglStartAccountsConnected, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbAvatar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pgIntegration.SuspendLayout()
        CType(Me.pbAccountsConnected, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rbAccountsImport, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pgTools.SuspendLayout()
        CType(Me.rbtnOrdersWiz, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rbtnQuarantinedWiz, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbBackButton, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'rpvPages
        '
        Me.rpvPages.Controls.Add(Me.pgShare)
        Me.rpvPages.Controls.Add(Me.pgExport)
        Me.rpvPages.Controls.Add(Me.pgPrint)
        Me.rpvPages.Controls.Add(Me.pgAccount)
        Me.rpvPages.Controls.Add(Me.pgIntegration)
        Me.rpvPages.Controls.Add(Me.pgTools)
        Me.rpvPages.DefaultPage = Me.pgAccount
        Me.rpvPages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rpvPages.EnableTheming = False
        Me.rpvPages.Location = New System.Drawing.Point(0, 0)
        Me.rpvPages.Name = "rpvPages"
        Me.rpvPages.SelectedPage = Me.pgAccount
        Me.rpvPages.Size = New System.Drawing.Size(804, 689)
        Me.rpvPages.TabIndex = 0
        Me.rpvPages.Text = "RadPageView1"
        Me.rpvPages.ThemeName = "Office2013Light"
        Me.rpvPages.ViewMode = Telerik.WinControls.UI.PageViewMode.Backstage
        DirectCast(Me.rpvPages.GetChildAt(0).GetChildAt(0), Telerik.WinControls.UI.StripViewItemContainer).BackColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(178, Byte), Integer), CType(CType(210, Byte), Integer))
        DirectCast(Me.rpvPages.GetChildAt(0).GetChildAt(0), Telerik.WinControls.UI.StripViewItemContainer).MinSize = New System.Drawing.Size(120, 0)
        DirectCast(Me.rpvPages.GetChildAt(0).GetChildAt(0), Telerik.WinControls.UI.StripViewItemContainer).PositionOffset = New System.Drawing.SizeF(0.0!, 0.0!)
        DirectCast(Me.rpvPages.GetChildAt(0).GetChildAt(0).GetChildAt(0), Telerik.WinControls.UI.StripViewItemLayout).PositionOffset = New System.Drawing.SizeF(0.0!, 62.0!)
        DirectCast(Me.rpvPages.GetChildAt(0).GetChildAt(0).GetChildAt(1), Telerik.WinControls.UI.StripViewButtonsPanel).PositionOffset = New System.Drawing.SizeF(0.0!, 0.0!)
        Me.rpvPages.RootElement.AccessibleDescription = Nothing
        Me.rpvPages.RootElement.AccessibleName = Nothing
        Me.rpvPages.RootElement.ControlBounds = New System.Drawing.Rectangle(0, 0, 400, 300)
        Me.rpvPages.SelectedPage = Me.pgAccount
        Me.rpvPages.Size = New System.Drawing.Size(804, 689)
        Me.rpvPages.TabIndex = 0
        Me.rpvPages.Text = "RadPageView1"
        Me.rpvPages.ThemeName = "Office2013Light"
        Me.rpvPages.ViewMode = Telerik.WinControls.UI.PageViewMode.Backstage
        '
        'pgShare
        '
        Me.pgShare.Controls.Add(Me.pnlGetALink)
        Me.pgShare.Controls.Add(Me.lblShareRecord)
        Me.pgShare.Controls.Add(Me.Label22)
        Me.pgShare.Controls.Add(Me.Label21)
        Me.pgShare.Controls.Add(Me.lstShare)
        Me.pgShare.ItemSize = New System.Drawing.SizeF(96.0!, 33.0!)
        Me.pgShare.Location = New System.Drawing.Point(126, 6)
        Me.pgShare.Name = "pgShare"
        Me.pgShare.Size = New System.Drawing.Size(672, 677)
        Me.pgShare.Text = "Share"
        '
        'pnlGetALink
        '
        Me.pnlGetALink.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlGetALink.Controls.Add(Me.llblCopyDesktopLink)
        Me.pnlGetALink.Controls.Add(Me.llblCopyWebLink)
        Me.pnlGetALink.Controls.Add(Me.txtWebCrmLink)
        Me.pnlGetALink.Controls.Add(Me.txtDesktopCrmLink)
        Me.pnlGetALink.Controls.Add(Me.Label31)
        Me.pnlGetALink.Controls.Add(Me.Label30)
        Me.pnlGetALink.Controls.Add(Me.Label28)
        Me.pnlGetALink.Controls.Add(Me.Label29)
        Me.pnlGetALink.Location = New System.Drawing.Point(264, 121)
        Me.pnlGetALink.MinimumSize = New System.Drawing.Size(250, 310)
        Me.pnlGetALink.Name = "pnlGetALink"
        Me.pnlGetALink.Size = New System.Drawing.Size(381, 310)
        Me.pnlGetALink.TabIndex = 32
        Me.pnlGetALink.Visible = False
        '
        'llblCopyDesktopLink
        '
        Me.llblCopyDesktopLink.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.llblCopyDesktopLink.AutoSize = True
        Me.llblCopyDesktopLink.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llblCopyDesktopLink.LinkColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.llblCopyDesktopLink.Location = New System.Drawing.Point(343, 140)
        Me.llblCopyDesktopLink.Name = "llblCopyDesktopLink"
        Me.llblCopyDesktopLink.Size = New System.Drawing.Size(35, 15)
        Me.llblCopyDesktopLink.TabIndex = 36
        Me.llblCopyDesktopLink.TabStop = True
        Me.llblCopyDesktopLink.Text = "Copy"
        '
        'llblCopyWebLink
        '
        Me.llblCopyWebLink.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.llblCopyWebLink.AutoSize = True
        Me.llblCopyWebLink.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llblCopyWebLink.LinkColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.llblCopyWebLink.Location = New System.Drawing.Point(343, 88)
        Me.llblCopyWebLink.Name = "llblCopyWebLink"
        Me.llblCopyWebLink.Size = New System.Drawing.Size(35, 15)
        Me.llblCopyWebLink.TabIndex = 35
        Me.llblCopyWebLink.TabStop = True
        Me.llblCopyWebLink.Text = "Copy"
        '
        'txtWebCrmLink
        '
        Me.txtWebCrmLink.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWebCrmLink.Location = New System.Drawing.Point(8, 85)
        Me.txtWebCrmLink.Name = "txtWebCrmLink"
        Me.txtWebCrmLink.ReadOnly = True
        Me.txtWebCrmLink.Size = New System.Drawing.Size(329, 22)
        Me.txtWebCrmLink.TabIndex = 33
        '
        'txtDesktopCrmLink
        '
        Me.txtDesktopCrmLink.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDesktopCrmLink.Location = New System.Drawing.Point(8, 137)
        Me.txtDesktopCrmLink.Name = "txtDesktopCrmLink"
        Me.txtDesktopCrmLink.ReadOnly = True
        Me.txtDesktopCrmLink.Size = New System.Drawing.Size(329, 22)
        Me.txtDesktopCrmLink.TabIndex = 34
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(5, 67)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(85, 15)
        Me.Label31.TabIndex = 33
        Me.Label31.Text = "Web CRM Link"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(5, 119)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(104, 15)
        Me.Label30.TabIndex = 32
        Me.Label30.Text = "Desktop CRM Link"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.Label28.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Label28.Location = New System.Drawing.Point(3, 11)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(165, 25)
        Me.Label28.TabIndex = 14
        Me.Label28.Text = "Get a Sharing Link"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.Label29.Location = New System.Drawing.Point(4, 41)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(215, 13)
        Me.Label29.TabIndex = 31
        Me.Label29.Text = "Share a link of the currently open record"
        '
        'lblShareRecord
        '
        Me.lblShareRecord.AutoSize = True
        Me.lblShareRecord.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.lblShareRecord.ForeColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.lblShareRecord.Location = New System.Drawing.Point(41, 93)
        Me.lblShareRecord.Name = "lblShareRecord"
        Me.lblShareRecord.Size = New System.Drawing.Size(53, 20)
        Me.lblShareRecord.TabIndex = 13
        Me.lblShareRecord.Text = "Label3"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.Label22.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Label22.Location = New System.Drawing.Point(42, 132)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(39, 25)
        Me.Label22.TabIndex = 6
        Me.Label22.Text = "Via"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Segoe UI Semilight", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(40, 53)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(88, 40)
        Me.Label21.TabIndex = 3
        Me.Label21.Text = "Share"
        '
        'lstShare
        '
        Me.lstShare.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstShare.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstShare.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.lstShare.FormattingEnabled = True
        Me.lstShare.HighlightBackColor = System.Drawing.Color.FromArgb(CType(CType(146, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lstShare.HoverBackColor = System.Drawing.Color.FromArgb(CType(CType(180, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.lstShare.ImageList = Me.ilShare
        Me.lstShare.ImageSpacingLeft = 5
        Me.lstShare.ImageSpacingRight = 10
        Me.lstShare.ItemHeight = 45
        Me.lstShare.Items.AddRange(New Object() {"Email", "Get a Link"})
        Me.lstShare.Location = New System.Drawing.Point(47, 161)
        Me.lstShare.Name = "lstShare"
        Me.lstShare.Size = New System.Drawing.Size(172, 180)
        Me.lstShare.SpacingBottom = 10
        Me.lstShare.SpacingTop = 10
        Me.lstShare.TabIndex = 5
        '
        'ilShare
        '
        Me.ilShare.ImageStream = CType(resources.GetObject("ilShare.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilShare.TransparentColor = System.Drawing.Color.Transparent
        Me.ilShare.Images.SetKeyName(0, "Mail.png")
        Me.ilShare.Images.SetKeyName(1, "Url.png")
        '
        'pgExport
        '
        Me.pgExport.Controls.Add(Me.pnlSaveAs)
        Me.pgExport.Controls.Add(Me.lblExportRecord)
        Me.pgExport.Controls.Add(Me.pnlBorder)
        Me.pgExport.Controls.Add(Me.lblExport)
        Me.pgExport.Controls.Add(Me.Label17)
        Me.pgExport.Controls.Add(Me.pnlSendTo)
        Me.pgExport.Controls.Add(Me.Label6)
        Me.pgExport.Controls.Add(Me.Panel13)
        Me.pgExport.Controls.Add(Me.lstExportMethod)
        Me.pgExport.ItemSize = New System.Drawing.SizeF(96.0!, 33.0!)
        Me.pgExport.Location = New System.Drawing.Point(126, 6)
        Me.pgExport.Name = "pgExport"
        Me.pgExport.Size = New System.Drawing.Size(672, 677)
        Me.pgExport.Text = "Export"
        '
        'pnlSaveAs
        '
        Me.pnlSaveAs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlSaveAs.Controls.Add(Me.lstSaveAs)
        Me.pnlSaveAs.Controls.Add(Me.Panel6)
        Me.pnlSaveAs.Controls.Add(Me.Panel5)
        Me.pnlSaveAs.Controls.Add(Me.Panel4)
        Me.pnlSaveAs.Controls.Add(Me.Panel3)
        Me.pnlSaveAs.Controls.Add(Me.Panel2)
        Me.pnlSaveAs.Location = New System.Drawing.Point(318, 164)
        Me.pnlSaveAs.Name = "pnlSaveAs"
        Me.pnlSaveAs.Size = New System.Drawing.Size(387, 400)
        Me.pnlSaveAs.TabIndex = 7
        '
        'lstSaveAs
        '
        Me.lstSaveAs.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstSaveAs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstSaveAs.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstSaveAs.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.lstSaveAs.FormattingEnabled = True
        Me.lstSaveAs.HighlightBackColor = System.Drawing.Color.FromArgb(CType(CType(146, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lstSaveAs.HoverBackColor = System.Drawing.Color.FromArgb(CType(CType(180, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.lstSaveAs.ImageList = Me.ilSaveAs
        Me.lstSaveAs.ImageSpacingLeft = 5
        Me.lstSaveAs.ImageSpacingRight = 10
        Me.lstSaveAs.ItemHeight = 40
        Me.lstSaveAs.Location = New System.Drawing.Point(1, 26)
        Me.lstSaveAs.Name = "lstSaveAs"
        Me.lstSaveAs.Size = New System.Drawing.Size(385, 373)
        Me.lstSaveAs.SpacingBottom = 0
        Me.lstSaveAs.SpacingTop = 0
        Me.lstSaveAs.TabIndex = 6
        '
        'ilSaveAs
        '
        Me.ilSaveAs.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilSaveAs.ImageSize = New System.Drawing.Size(32, 32)
        Me.ilSaveAs.TransparentColor = System.Drawing.Color.Transparent
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.Color.FromArgb(CType(CType(237, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.Panel6.Controls.Add(Me.Label18)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(1, 1)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(385, 25)
        Me.Panel6.TabIndex = 9
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label18.Location = New System.Drawing.Point(4, 3)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(68, 19)
        Me.Label18.TabIndex = 8
        Me.Label18.Text = "File Types"
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel5.Location = New System.Drawing.Point(1, 399)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(385, 1)
        Me.Panel5.TabIndex = 8
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(1, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(385, 1)
        Me.Panel4.TabIndex = 7
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(1, 400)
        Me.Panel3.TabIndex = 6
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(386, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1, 400)
        Me.Panel2.TabIndex = 5
        '
        'lblExportRecord
        '
        Me.lblExportRecord.AutoSize = True
        Me.lblExportRecord.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.lblExportRecord.ForeColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.lblExportRecord.Location = New System.Drawing.Point(41, 93)
        Me.lblExportRecord.Name = "lblExportRecord"
        Me.lblExportRecord.Size = New System.Drawing.Size(53, 20)
        Me.lblExportRecord.TabIndex = 11
        Me.lblExportRecord.Text = "Label3"
        '
        'pnlBorder
        '
        Me.pnlBorder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlBorder.BackColor = System.Drawing.Color.Gainsboro
        Me.pnlBorder.Location = New System.Drawing.Point(277, 53)
        Me.pnlBorder.Name = "pnlBorder"
        Me.pnlBorder.Size = New System.Drawing.Size(1, 599)
        Me.pnlBorder.TabIndex = 4
        '
        'lblExport
        '
        Me.lblExport.AutoSize = True
        Me.lblExport.Font = New System.Drawing.Font("Segoe UI Semilight", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExport.Location = New System.Drawing.Point(40, 53)
        Me.lblExport.Name = "lblExport"
        Me.lblExport.Size = New System.Drawing.Size(99, 40)
        Me.lblExport.TabIndex = 1
        Me.lblExport.Text = "Export"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.Label17.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Label17.Location = New System.Drawing.Point(42, 132)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(160, 25)
        Me.Label17.TabIndex = 2
        Me.Label17.Text = "1. Export Method:"
        '
        'pnlSendTo
        '
        Me.pnlSendTo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlSendTo.Controls.Add(Me.lstSendTo)
        Me.pnlSendTo.Controls.Add(Me.Panel8)
        Me.pnlSendTo.Controls.Add(Me.Panel9)
        Me.pnlSendTo.Controls.Add(Me.Panel10)
        Me.pnlSendTo.Controls.Add(Me.Panel11)
        Me.pnlSendTo.Controls.Add(Me.Panel12)
        Me.pnlSendTo.Location = New System.Drawing.Point(318, 164)
        Me.pnlSendTo.Name = "pnlSendTo"
        Me.pnlSendTo.Size = New System.Drawing.Size(387, 400)
        Me.pnlSendTo.TabIndex = 8
        '
        'lstSendTo
        '
        Me.lstSendTo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstSendTo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstSendTo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstSendTo.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.lstSendTo.FormattingEnabled = True
        Me.lstSendTo.HighlightBackColor = System.Drawing.Color.FromArgb(CType(CType(146, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lstSendTo.HoverBackColor = System.Drawing.Color.FromArgb(CType(CType(180, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.lstSendTo.ImageList = Me.ilSaveTo
        Me.lstSendTo.ImageSpacingLeft = 5
        Me.lstSendTo.ImageSpacingRight = 10
        Me.lstSendTo.ItemHeight = 40
        Me.lstSendTo.Location = New System.Drawing.Point(1, 26)
        Me.lstSendTo.Name = "lstSendTo"
        Me.lstSendTo.Size = New System.Drawing.Size(385, 373)
        Me.lstSendTo.SpacingBottom = 0
        Me.lstSendTo.SpacingTop = 0
        Me.lstSendTo.TabIndex = 6
        '
        'ilSaveTo
        '
        Me.ilSaveTo.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilSaveTo.ImageSize = New System.Drawing.Size(32, 32)
        Me.ilSaveTo.TransparentColor = System.Drawing.Color.Transparent
        '
        'Panel8
        '
        Me.Panel8.BackColor = System.Drawing.Color.FromArgb(CType(CType(237, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.Panel8.Controls.Add(Me.Label19)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel8.Location = New System.Drawing.Point(1, 1)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(385, 25)
        Me.Panel8.TabIndex = 9
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label19.Location = New System.Drawing.Point(4, 3)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(79, 19)
        Me.Label19.TabIndex = 8
        Me.Label19.Text = "Destination"
        '
        'Panel9
        '
        Me.Panel9.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel9.Location = New System.Drawing.Point(1, 399)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(385, 1)
        Me.Panel9.TabIndex = 8
        '
        'Panel10
        '
        Me.Panel10.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel10.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel10.Location = New System.Drawing.Point(1, 0)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(385, 1)
        Me.Panel10.TabIndex = 7
        '
        'Panel11
        '
        Me.Panel11.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel11.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel11.Location = New System.Drawing.Point(0, 0)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(1, 400)
        Me.Panel11.TabIndex = 6
        '
        'Panel12
        '
        Me.Panel12.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel12.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel12.Location = New System.Drawing.Point(386, 0)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(1, 400)
        Me.Panel12.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.Label6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Label6.Location = New System.Drawing.Point(314, 132)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(149, 25)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "2. Select Format:"
        '
        'Panel13
        '
        Me.Panel13.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Panel13.Controls.Add(Me.btnExport)
        Me.Panel13.Location = New System.Drawing.Point(318, 564)
        Me.Panel13.Name = "Panel13"
        Me.Panel13.Size = New System.Drawing.Size(318, 88)
        Me.Panel13.TabIndex = 10
        '
        'btnExport
        '
        Me.btnExport.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnExport.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer))
        Me.btnExport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExport.Image = CType(resources.GetObject("btnExport.Image"), System.Drawing.Image)
        Me.btnExport.Location = New System.Drawing.Point(0, 6)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(75, 75)
        Me.btnExport.TabIndex = 17
        Me.btnExport.Text = "Export"
        Me.btnExport.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnExport.UseVisualStyleBackColor = False
        '
        'lstExportMethod
        '
        Me.lstExportMethod.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstExportMethod.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstExportMethod.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.lstExportMethod.FormattingEnabled = True
        Me.lstExportMethod.HighlightBackColor = System.Drawing.Color.FromArgb(CType(CType(146, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lstExportMethod.HoverBackColor = System.Drawing.Color.FromArgb(CType(CType(180, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.lstExportMethod.ImageList = Me.ilSaveMethod
        Me.lstExportMethod.ImageSpacingLeft = 5
        Me.lstExportMethod.ImageSpacingRight = 10
        Me.lstExportMethod.ItemHeight = 45
        Me.lstExportMethod.Items.AddRange(New Object() {"Save As", "Send To"})
        Me.lstExportMethod.Location = New System.Drawing.Point(47, 161)
        Me.lstExportMethod.Name = "lstExportMethod"
        Me.lstExportMethod.Size = New System.Drawing.Size(231, 180)
        Me.lstExportMethod.SpacingBottom = 10
        Me.lstExportMethod.SpacingTop = 10
        Me.lstExportMethod.TabIndex = 0
        '
        'ilSaveMethod
        '
        Me.ilSaveMethod.ImageStream = CType(resources.GetObject("ilSaveMethod.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilSaveMethod.TransparentColor = System.Drawing.Color.Transparent
        Me.ilSaveMethod.Images.SetKeyName(0, "Save.png")
        Me.ilSaveMethod.Images.SetKeyName(1, "Export.png")
        '
        'pgPrint
        '
        Me.pgPrint.Controls.Add(Me.lblPrintRecord)
        Me.pgPrint.Controls.Add(Me.Label20)
        Me.pgPrint.Controls.Add(Me.lstPrint)
        Me.pgPrint.ItemSize = New System.Drawing.SizeF(96.0!, 33.0!)
        Me.pgPrint.Location = New System.Drawing.Point(126, 6)
        Me.pgPrint.Name = "pgPrint"
        Me.pgPrint.Size = New System.Drawing.Size(672, 677)
        Me.pgPrint.Text = "Print"
        '
        'lblPrintRecord
        '
        Me.lblPrintRecord.AutoSize = True
        Me.lblPrintRecord.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.lblPrintRecord.ForeColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.lblPrintRecord.Location = New System.Drawing.Point(41, 93)
        Me.lblPrintRecord.Name = "lblPrintRecord"
        Me.lblPrintRecord.Size = New System.Drawing.Size(53, 20)
        Me.lblPrintRecord.TabIndex = 12
        Me.lblPrintRecord.Text = "Label3"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Segoe UI Semilight", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(40, 53)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(74, 40)
        Me.Label20.TabIndex = 2
        Me.Label20.Text = "Print"
        '
        'lstPrint
        '
        Me.lstPrint.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstPrint.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstPrint.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.lstPrint.FormattingEnabled = True
        Me.lstPrint.HighlightBackColor = System.Drawing.Color.FromArgb(CType(CType(146, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lstPrint.HoverBackColor = System.Drawing.Color.FromArgb(CType(CType(180, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.lstPrint.ImageList = Me.ilPrint
        Me.lstPrint.ImageSpacingLeft = 5
        Me.lstPrint.ImageSpacingRight = 10
        Me.lstPrint.ItemHeight = 45
        Me.lstPrint.Items.AddRange(New Object() {"Print", "Print Preview", "Page Setup"})
        Me.lstPrint.Location = New System.Drawing.Point(47, 123)
        Me.lstPrint.Name = "lstPrint"
        Me.lstPrint.Size = New System.Drawing.Size(231, 135)
        Me.lstPrint.SpacingBottom = 0
        Me.lstPrint.SpacingTop = 0
        Me.lstPrint.TabIndex = 3
        '
        'ilPrint
        '
        Me.ilPrint.ImageStream = CType(resources.GetObject("ilPrint.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilPrint.TransparentColor = System.Drawing.Color.Transparent
        Me.ilPrint.Images.SetKeyName(0, "Print.png")
        Me.ilPrint.Images.SetKeyName(1, "Preview.png")
        Me.ilPrint.Images.SetKeyName(2, "Page-Setup.png")
        '
        'pgAccount
        '
        Me.pgAccount.AutoScroll = True
        Me.pgAccount.Controls.Add(Me.Label16)
        Me.pgAccount.Controls.Add(Me.lblSpellCheckToggle)
        Me.pgAccount.Controls.Add(Me.lblStartAccountsConnectedToggle)
        Me.pgAccount.Controls.Add(Me.tglSpellCheck)
        Me.pgAccount.Controls.Add(Me.tglStartAccountsConnected)
        Me.pgAccount.Controls.Add(Me.llblConnectedUsers)
        Me.pgAccount.Controls.Add(Me.PictureBox1)
        Me.pgAccount.Controls.Add(Me.llblLicensedModules)
        Me.pgAccount.Controls.Add(Me.llblChoosePlugins)
        Me.pgAccount.Controls.Add(Me.Label14)
        Me.pgAccount.Controls.Add(Me.Label15)
        Me.pgAccount.Controls.Add(Me.lblVersion)
        Me.pgAccount.Controls.Add(Me.Label12)
        Me.pgAccount.Controls.Add(Me.lblLicensedProducts)
        Me.pgAccount.Controls.Add(Me.Label10)
        Me.pgAccount.Controls.Add(Me.lblPublisher)
        Me.pgAccount.Controls.Add(Me.Label7)
        Me.pgAccount.Controls.Add(Me.llblLoadedPlugins)
        Me.pgAccount.Controls.Add(Me.Label5)
        Me.pgAccount.Controls.Add(Me.llblSwitchAccount)
        Me.pgAccount.Controls.Add(Me.llblSignOut)
        Me.pgAccount.Controls.Add(Me.llblAboutMe)
        Me.pgAccount.Controls.Add(Me.llblChangePhoto)
        Me.pgAccount.Controls.Add(Me.lblEmail)
        Me.pgAccount.Controls.Add(Me.lblUsername)
        Me.pgAccount.Controls.Add(Me.Label2)
        Me.pgAccount.Controls.Add(Me.Label1)
        Me.pgAccount.Controls.Add(Me.lblConnectedTo)
        Me.pgAccount.Controls.Add(Me.btnAboutCRM)
        Me.pgAccount.Controls.Add(Me.btnAboutUpdates)
        Me.pgAccount.Controls.Add(Me.PictureBox2)
        Me.pgAccount.Controls.Add(Me.pbAvatar)
        Me.pgAccount.ItemSize = New System.Drawing.SizeF(96.0!, 33.0!)
        Me.pgAccount.Location = New System.Drawing.Point(206, 6)
        Me.pgAccount.Name = "pgAccount"
        Me.pgAccount.Size = New System.Drawing.Size(592, 677)
        Me.pgAccount.Text = "Account"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.Label16.ForeColor = System.Drawing.Color.Black
        Me.Label16.Location = New System.Drawing.Point(42, 458)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(79, 25)
        Me.Label16.TabIndex = 36
        Me.Label16.Text = "Settings"
        '
        'lblSpellCheckToggle
        '
        Me.lblSpellCheckToggle.AutoSize = True
        Me.lblSpellCheckToggle.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblSpellCheckToggle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSpellCheckToggle.Location = New System.Drawing.Point(43, 503)
        Me.lblSpellCheckToggle.Name = "lblSpellCheckToggle"
        Me.lblSpellCheckToggle.Size = New System.Drawing.Size(148, 19)
        Me.lblSpellCheckToggle.TabIndex = 35
        Me.lblSpellCheckToggle.Text = "Automatic Spell Check:"
        Me.lblSpellCheckToggle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStartAccountsConnectedToggle
        '
        Me.lblStartAccountsConnectedToggle.AutoSize = True
        Me.lblStartAccountsConnectedToggle.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblStartAccountsConnectedToggle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblStartAccountsConnectedToggle.Location = New System.Drawing.Point(43, 530)
        Me.lblStartAccountsConnectedToggle.Name = "lblStartAccountsConnectedToggle"
        Me.lblStartAccountsConnectedToggle.Size = New System.Drawing.Size(201, 19)
        Me.lblStartAccountsConnectedToggle.TabIndex = 35
        Me.lblStartAccountsConnectedToggle.Text = "Start with Accounts Connected:"
        Me.lblStartAccountsConnectedToggle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tglSpellCheck
        '
        Me.tglSpellCheck.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tglSpellCheck.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.tglSpellCheck.Location = New System.Drawing.Point(250, 503)
        Me.tglSpellCheck.Name = "tglSpellCheck"
        Me.tglSpellCheck.RootElement.AccessibleDescription = Nothing
        Me.tglSpellCheck.RootElement.AccessibleName = Nothing
        Me.tglSpellCheck.RootElement.ControlBounds = New System.Drawing.Rectangle(250, 503, 50, 20)
        Me.tglSpellCheck.TabIndex = 34
        Me.tglSpellCheck.ThemeName = "Office2013Light"
        '
        'tglStartAccountsConnected
        '
        Me.tglStartAccountsConnected.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tglStartAccountsConnected.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.tglStartAccountsConnected.Location = New System.Drawing.Point(250, 530)
        Me.tglStartAccountsConnected.Name = "tglStartAccountsConnected"
        Me.tglStartAccountsConnected.RootElement.AccessibleDescription = Nothing
        Me.tglStartAccountsConnected.RootElement.AccessibleName = Nothing
        Me.tglStartAccountsConnected.RootElement.ControlBounds = New System.Drawing.Rectangle(250, 530, 50, 20)
        Me.tglStartAccountsConnected.TabIndex = 34
        Me.tglStartAccountsConnected.ThemeName = "Office2013Light"
        Me.tglStartAccountsConnected.Value = False
        '
        'llblConnectedUsers
        '
        Me.llblConnectedUsers.AutoSize = True
        Me.llblConnectedUsers.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llblConnectedUsers.LinkColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.llblConnectedUsers.Location = New System.Drawing.Point(87, 408)
        Me.llblConnectedUsers.Name = "llblConnectedUsers"
        Me.llblConnectedUsers.Size = New System.Drawing.Size(121, 15)
        Me.llblConnectedUsers.TabIndex = 29
        Me.llblConnectedUsers.TabStop = True
        Me.llblConnectedUsers.Text = "View connected users"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(47, 369)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 27
        Me.PictureBox1.TabStop = False
        '
        'llblLicensedModules
        '
        Me.llblLicensedModules.AutoSize = True
        Me.llblLicensedModules.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.llblLicensedModules.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llblLicensedModules.LinkColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.llblLicensedModules.Location = New System.Drawing.Point(384, 200)
        Me.llblLicensedModules.Name = "llblLicensedModules"
        Me.llblLicensedModules.Size = New System.Drawing.Size(146, 19)
        Me.llblLicensedModules.TabIndex = 26
        Me.llblLicensedModules.TabStop = True
        Me.llblLicensedModules.Text = "View licensed modules"
        '
        'llblChoosePlugins
        '
        Me.llblChoosePlugins.AutoSize = True
        Me.llblChoosePlugins.BackColor = System.Drawing.Color.White
        Me.llblChoosePlugins.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.llblChoosePlugins.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llblChoosePlugins.LinkColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.llblChoosePlugins.Location = New System.Drawing.Point(384, 245)
        Me.llblChoosePlugins.Name = "llblChoosePlugins"
        Me.llblChoosePlugins.Size = New System.Drawing.Size(103, 19)
        Me.llblChoosePlugins.TabIndex = 13
        Me.llblChoosePlugins.TabStop = True
        Me.llblChoosePlugins.Text = "Choose Plugins"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label14.Location = New System.Drawing.Point(477, 472)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(150, 15)
        Me.Label14.TabIndex = 24
        Me.Label14.Text = "Learn more about the CRM"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.Label15.ForeColor = System.Drawing.Color.Black
        Me.Label15.Location = New System.Drawing.Point(475, 442)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(108, 25)
        Me.Label15.TabIndex = 23
        Me.Label15.Text = "About CRM"
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblVersion.Location = New System.Drawing.Point(476, 377)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(91, 15)
        Me.lblVersion.TabIndex = 21
        Me.lblVersion.Text = "Version 6.99.607"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.Label12.ForeColor = System.Drawing.Color.Black
        Me.Label12.Location = New System.Drawing.Point(474, 347)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(121, 25)
        Me.Label12.TabIndex = 20
        Me.Label12.Text = "CRM Version"
        '
        'lblLicensedProducts
        '
        Me.lblLicensedProducts.AutoSize = True
        Me.lblLicensedProducts.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblLicensedProducts.ForeColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.lblLicensedProducts.Location = New System.Drawing.Point(520, 271)
        Me.lblLicensedProducts.Name = "lblLicensedProducts"
        Me.lblLicensedProducts.Size = New System.Drawing.Size(94, 15)
        Me.lblLicensedProducts.TabIndex = 18
        Me.lblLicensedProducts.Text = "CRM  CMS  EPM"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label10.Location = New System.Drawing.Point(383, 269)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(119, 19)
        Me.Label10.TabIndex = 17
        Me.Label10.Text = "Licensed Products"
        '
        'lblPublisher
        '
        Me.lblPublisher.AutoSize = True
        Me.lblPublisher.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblPublisher.Location = New System.Drawing.Point(85, 389)
        Me.lblPublisher.Name = "lblPublisher"
        Me.lblPublisher.Size = New System.Drawing.Size(114, 15)
        Me.lblPublisher.TabIndex = 15
        Me.lblPublisher.Text = "Consolidated Profile"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.Label7.ForeColor = System.Drawing.Color.Black
        Me.Label7.Location = New System.Drawing.Point(42, 317)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(213, 25)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Connection Information"
        '
        'llblLoadedPlugins
        '
        Me.llblLoadedPlugins.AutoSize = True
        Me.llblLoadedPlugins.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.llblLoadedPlugins.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llblLoadedPlugins.LinkColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.llblLoadedPlugins.Location = New System.Drawing.Point(384, 223)
        Me.llblLoadedPlugins.Name = "llblLoadedPlugins"
        Me.llblLoadedPlugins.Size = New System.Drawing.Size(131, 19)
        Me.llblLoadedPlugins.TabIndex = 12
        Me.llblLoadedPlugins.TabStop = True
        Me.llblLoadedPlugins.Text = "View loaded plugins"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 16.0!)
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Label5.Location = New System.Drawing.Point(382, 111)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(207, 30)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Product Information"
        '
        'llblSwitchAccount
        '
        Me.llblSwitchAccount.AutoSize = True
        Me.llblSwitchAccount.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llblSwitchAccount.LinkColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.llblSwitchAccount.Location = New System.Drawing.Point(44, 270)
        Me.llblSwitchAccount.Name = "llblSwitchAccount"
        Me.llblSwitchAccount.Size = New System.Drawing.Size(90, 15)
        Me.llblSwitchAccount.TabIndex = 8
        Me.llblSwitchAccount.TabStop = True
        Me.llblSwitchAccount.Text = "Switch Account"
        '
        'llblSignOut
        '
        Me.llblSignOut.AutoSize = True
        Me.llblSignOut.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llblSignOut.LinkColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.llblSignOut.Location = New System.Drawing.Point(44, 244)
        Me.llblSignOut.Name = "llblSignOut"
        Me.llblSignOut.Size = New System.Drawing.Size(51, 15)
        Me.llblSignOut.TabIndex = 7
        Me.llblSignOut.TabStop = True
        Me.llblSignOut.Text = "Sign out"
        '
        'llblAboutMe
        '
        Me.llblAboutMe.AutoSize = True
        Me.llblAboutMe.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llblAboutMe.LinkColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.llblAboutMe.Location = New System.Drawing.Point(44, 218)
        Me.llblAboutMe.Name = "llblAboutMe"
        Me.llblAboutMe.Size = New System.Drawing.Size(60, 15)
        Me.llblAboutMe.TabIndex = 6
        Me.llblAboutMe.TabStop = True
        Me.llblAboutMe.Text = "About me"
        '
        'llblChangePhoto
        '
        Me.llblChangePhoto.AutoSize = True
        Me.llblChangePhoto.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llblChangePhoto.LinkColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.llblChangePhoto.Location = New System.Drawing.Point(44, 192)
        Me.llblChangePhoto.Name = "llblChangePhoto"
        Me.llblChangePhoto.Size = New System.Drawing.Size(83, 15)
        Me.llblChangePhoto.TabIndex = 5
        Me.llblChangePhoto.TabStop = True
        Me.llblChangePhoto.Text = "Change photo"
        '
        'lblEmail
        '
        Me.lblEmail.AutoSize = True
        Me.lblEmail.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblEmail.Location = New System.Drawing.Point(87, 167)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(114, 15)
        Me.lblEmail.TabIndex = 4
        Me.lblEmail.Text = "email@address.com"
        '
        'lblUsername
        '
        Me.lblUsername.AutoSize = True
        Me.lblUsername.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblUsername.Location = New System.Drawing.Point(85, 147)
        Me.lblUsername.Name = "lblUsername"
        Me.lblUsername.Size = New System.Drawing.Size(77, 19)
        Me.lblUsername.TabIndex = 3
        Me.lblUsername.Text = "User Name"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 16.0!)
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(42, 111)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(176, 30)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "User Information"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI Semilight", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(40, 53)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(273, 40)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Account Information"
        '
        'lblConnectedTo
        '
        Me.lblConnectedTo.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblConnectedTo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblConnectedTo.Location = New System.Drawing.Point(85, 367)
        Me.lblConnectedTo.Name = "lblConnectedTo"
        Me.lblConnectedTo.Size = New System.Drawing.Size(295, 23)
        Me.lblConnectedTo.TabIndex = 14
        Me.lblConnectedTo.Text = "Connected to WeldaVan Main"
        Me.lblConnectedTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnAboutCRM
        '
        Me.btnAboutCRM.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnAboutCRM.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer))
        Me.btnAboutCRM.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAboutCRM.Image = CType(resources.GetObject("btnAboutCRM.Image"), System.Drawing.Image)
        Me.btnAboutCRM.Location = New System.Drawing.Point(387, 442)
        Me.btnAboutCRM.Name = "btnAboutCRM"
        Me.btnAboutCRM.Size = New System.Drawing.Size(75, 75)
        Me.btnAboutCRM.TabIndex = 22
        Me.btnAboutCRM.Text = "About CRM"
        Me.btnAboutCRM.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnAboutCRM.UseVisualStyleBackColor = False
        '
        'btnAboutUpdates
        '
        Me.btnAboutUpdates.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnAboutUpdates.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer))
        Me.btnAboutUpdates.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAboutUpdates.Image = CType(resources.GetObject("btnAboutUpdates.Image"), System.Drawing.Image)
        Me.btnAboutUpdates.Location = New System.Drawing.Point(386, 347)
        Me.btnAboutUpdates.Name = "btnAboutUpdates"
        Me.btnAboutUpdates.Size = New System.Drawing.Size(75, 75)
        Me.btnAboutUpdates.TabIndex = 16
        Me.btnAboutUpdates.Text = "Get Support"
        Me.btnAboutUpdates.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnAboutUpdates.UseVisualStyleBackColor = False
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox2.Image = Global.WeldaVan.CrmCore.Resources.Resources.Backstage_Logo
        Me.PictureBox2.Location = New System.Drawing.Point(383, 147)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(217, 47)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.TabIndex = 10
        Me.PictureBox2.TabStop = False
        '
        'pbAvatar
        '
        Me.pbAvatar.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pbAvatar.Location = New System.Drawing.Point(47, 148)
        Me.pbAvatar.Name = "pbAvatar"
        Me.pbAvatar.Size = New System.Drawing.Size(32, 32)
        Me.pbAvatar.TabIndex = 2
        Me.pbAvatar.TabStop = False
        '
        'pgIntegration
        '
        Me.pgIntegration.Controls.Add(Me.pbAccountsConnected)
        Me.pgIntegration.Controls.Add(Me.btnToggleAccounts)
        Me.pgIntegration.Controls.Add(Me.pnlOpcos)
        Me.pgIntegration.Controls.Add(Me.llblBackOfficeProfiles)
        Me.pgIntegration.Controls.Add(Me.lblConnectedToAccounts)
        Me.pgIntegration.Controls.Add(Me.llblViewConnParams)
        Me.pgIntegration.Controls.Add(Me.lblAutoMan)
        Me.pgIntegration.Controls.Add(Me.llblAutoManStatus)
        Me.pgIntegration.Controls.Add(Me.Label11)
        Me.pgIntegration.Controls.Add(Me.Label8)
        Me.pgIntegration.Controls.Add(Me.rbAccountsImport)
        Me.pgIntegration.Controls.Add(Me.Label4)
        Me.pgIntegration.ItemSize = New System.Drawing.SizeF(96.0!, 33.0!)
        Me.pgIntegration.Location = New System.Drawing.Point(126, 6)
        Me.pgIntegration.Name = "pgIntegration"
        Me.pgIntegration.Size = New System.Drawing.Size(672, 677)
        Me.pgIntegration.Text = "Integration"
        '
        'pbAccountsConnected
        '
        Me.pbAccountsConnected.Image = CType(resources.GetObject("pbAccountsConnected.Image"), System.Drawing.Image)
        Me.pbAccountsConnected.Location = New System.Drawing.Point(380, 158)
        Me.pbAccountsConnected.Name = "pbAccountsConnected"
        Me.pbAccountsConnected.Size = New System.Drawing.Size(32, 32)
        Me.pbAccountsConnected.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbAccountsConnected.TabIndex = 36
        Me.pbAccountsConnected.TabStop = False
        '
        'btnToggleAccounts
        '
        Me.btnToggleAccounts.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnToggleAccounts.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnToggleAccounts.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer))
        Me.btnToggleAccounts.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnToggleAccounts.Location = New System.Drawing.Point(386, 199)
        Me.btnToggleAccounts.Name = "btnToggleAccounts"
        Me.btnToggleAccounts.Size = New System.Drawing.Size(92, 27)
        Me.btnToggleAccounts.TabIndex = 35
        Me.btnToggleAccounts.Text = "Disconnect"
        Me.btnToggleAccounts.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnToggleAccounts.UseVisualStyleBackColor = False
        '
        'pnlOpcos
        '
        Me.pnlOpcos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlOpcos.AutoScroll = True
        Me.pnlOpcos.BackColor = System.Drawing.Color.Transparent
        Me.pnlOpcos.Location = New System.Drawing.Point(47, 308)
        Me.pnlOpcos.Name = "pnlOpcos"
        Me.pnlOpcos.Size = New System.Drawing.Size(194, 337)
        Me.pnlOpcos.TabIndex = 34
        '
        'llblBackOfficeProfiles
        '
        Me.llblBackOfficeProfiles.AutoSize = True
        Me.llblBackOfficeProfiles.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.llblBackOfficeProfiles.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llblBackOfficeProfiles.LinkColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.llblBackOfficeProfiles.Location = New System.Drawing.Point(383, 306)
        Me.llblBackOfficeProfiles.Name = "llblBackOfficeProfiles"
        Me.llblBackOfficeProfiles.Size = New System.Drawing.Size(169, 15)
        Me.llblBackOfficeProfiles.TabIndex = 33
        Me.llblBackOfficeProfiles.TabStop = True
        Me.llblBackOfficeProfiles.Text = "Manage Operating Companies"
        '
        'lblConnectedToAccounts
        '
        Me.lblConnectedToAccounts.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblConnectedToAccounts.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblConnectedToAccounts.Location = New System.Drawing.Point(421, 162)
        Me.lblConnectedToAccounts.Name = "lblConnectedToAccounts"
        Me.lblConnectedToAccounts.Size = New System.Drawing.Size(199, 23)
        Me.lblConnectedToAccounts.TabIndex = 24
        Me.lblConnectedToAccounts.Text = "Connected to Accounts"
        Me.lblConnectedToAccounts.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'llblViewConnParams
        '
        Me.llblViewConnParams.AutoSize = True
        Me.llblViewConnParams.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.llblViewConnParams.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llblViewConnParams.LinkColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.llblViewConnParams.Location = New System.Drawing.Point(383, 275)
        Me.llblViewConnParams.Name = "llblViewConnParams"
        Me.llblViewConnParams.Size = New System.Drawing.Size(159, 15)
        Me.llblViewConnParams.TabIndex = 31
        Me.llblViewConnParams.TabStop = True
        Me.llblViewConnParams.Text = "View Connection Parameters"
        '
        'lblAutoMan
        '
        Me.lblAutoMan.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblAutoMan.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAutoMan.Location = New System.Drawing.Point(41, 177)
        Me.lblAutoMan.Name = "lblAutoMan"
        Me.lblAutoMan.Size = New System.Drawing.Size(199, 23)
        Me.lblAutoMan.TabIndex = 30
        Me.lblAutoMan.Text = "Automation Manager 1.9"
        Me.lblAutoMan.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'llblAutoManStatus
        '
        Me.llblAutoManStatus.AutoSize = True
        Me.llblAutoManStatus.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.llblAutoManStatus.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llblAutoManStatus.LinkColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.llblAutoManStatus.Location = New System.Drawing.Point(41, 200)
        Me.llblAutoManStatus.Name = "llblAutoManStatus"
        Me.llblAutoManStatus.Size = New System.Drawing.Size(215, 19)
        Me.llblAutoManStatus.TabIndex = 29
        Me.llblAutoManStatus.TabStop = True
        Me.llblAutoManStatus.Text = "View Automation Manager status"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Segoe UI", 16.0!)
        Me.Label11.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Label11.Location = New System.Drawing.Point(42, 269)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(225, 30)
        Me.Label11.TabIndex = 25
        Me.Label11.Text = "Operating Companies"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 16.0!)
        Me.Label8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Label8.Location = New System.Drawing.Point(382, 111)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(197, 30)
        Me.Label8.TabIndex = 23
        Me.Label8.Text = "Accounting System"
        '
        'rbAccountsImport
        '
        Me.rbAccountsImport.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.rbAccountsImport.Image = CType(resources.GetObject("rbAccountsImport.Image"), System.Drawing.Image)
        Me.rbAccountsImport.Location = New System.Drawing.Point(42, 122)
        Me.rbAccountsImport.Name = "rbAccountsImport"
        Me.rbAccountsImport.RootElement.AccessibleDescription = Nothing
        Me.rbAccountsImport.RootElement.AccessibleName = Nothing
        Me.rbAccountsImport.RootElement.ControlBounds = New System.Drawing.Rectangle(42, 122, 110, 24)
        Me.rbAccountsImport.Size = New System.Drawing.Size(199, 46)
        Me.rbAccountsImport.TabIndex = 21
        Me.rbAccountsImport.Text = "Accounts Import Tool"
        Me.rbAccountsImport.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        Me.rbAccountsImport.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbAccountsImport.TextWrap = True
        Me.rbAccountsImport.ThemeName = "Office2013Light"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Segoe UI Semilight", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(40, 53)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(154, 40)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Integration"
        '
        'pgTools
        '
        Me.pgTools.Controls.Add(Me.Label13)
        Me.pgTools.Controls.Add(Me.Label9)
        Me.pgTools.Controls.Add(Me.llblClearData)
        Me.pgTools.Controls.Add(Me.rbtnOrdersWiz)
        Me.pgTools.Controls.Add(Me.rbtnQuarantinedWiz)
        Me.pgTools.Controls.Add(Me.Label3)
        Me.pgTools.ItemSize = New System.Drawing.SizeF(96.0!, 33.0!)
        Me.pgTools.Location = New System.Drawing.Point(126, 6)
        Me.pgTools.Name = "pgTools"
        Me.pgTools.Size = New System.Drawing.Size(672, 677)
        Me.pgTools.Text = "Tools"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.Label13.ForeColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.Label13.Location = New System.Drawing.Point(37, 266)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(160, 20)
        Me.Label13.TabIndex = 29
        Me.Label13.Text = "Clear Application Data"
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label9.Location = New System.Drawing.Point(39, 290)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(242, 49)
        Me.Label9.TabIndex = 28
        Me.Label9.Text = "This will allow you to remove data such as exported report definitions, logs, cac" & _
            "he files and authentication data."
        '
        'llblClearData
        '
        Me.llblClearData.AutoSize = True
        Me.llblClearData.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.llblClearData.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llblClearData.LinkColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.llblClearData.Location = New System.Drawing.Point(38, 340)
        Me.llblClearData.Name = "llblClearData"
        Me.llblClearData.Size = New System.Drawing.Size(61, 15)
        Me.llblClearData.TabIndex = 27
        Me.llblClearData.TabStop = True
        Me.llblClearData.Text = "Clear Data"
        '
        'rbtnOrdersWiz
        '
        Me.rbtnOrdersWiz.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.rbtnOrdersWiz.Image = CType(resources.GetObject("rbtnOrdersWiz.Image"), System.Drawing.Image)
        Me.rbtnOrdersWiz.Location = New System.Drawing.Point(42, 196)
        Me.rbtnOrdersWiz.Name = "rbtnOrdersWiz"
        Me.rbtnOrdersWiz.RootElement.AccessibleDescription = Nothing
        Me.rbtnOrdersWiz.RootElement.AccessibleName = Nothing
        Me.rbtnOrdersWiz.RootElement.ControlBounds = New System.Drawing.Rectangle(42, 266, 110, 24)
        Me.rbtnOrdersWiz.Size = New System.Drawing.Size(199, 46)
        Me.rbtnOrdersWiz.TabIndex = 22
        Me.rbtnOrdersWiz.Text = "Run the Offline Orders Wizard"
        Me.rbtnOrdersWiz.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        Me.rbtnOrdersWiz.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbtnOrdersWiz.TextWrap = True
        Me.rbtnOrdersWiz.ThemeName = "Office2013Light"
        '
        'rbtnQuarantinedWiz
        '
        Me.rbtnQuarantinedWiz.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.rbtnQuarantinedWiz.Image = CType(resources.GetObject("rbtnQuarantinedWiz.Image"), System.Drawing.Image)
        Me.rbtnQuarantinedWiz.Location = New System.Drawing.Point(42, 122)
        Me.rbtnQuarantinedWiz.Name = "rbtnQuarantinedWiz"
        Me.rbtnQuarantinedWiz.RootElement.AccessibleDescription = Nothing
        Me.rbtnQuarantinedWiz.RootElement.AccessibleName = Nothing
        Me.rbtnQuarantinedWiz.RootElement.ControlBounds = New System.Drawing.Rectangle(42, 194, 110, 24)
        Me.rbtnQuarantinedWiz.Size = New System.Drawing.Size(199, 46)
        Me.rbtnQuarantinedWiz.TabIndex = 21
        Me.rbtnQuarantinedWiz.Text = "Run the Quarantined Records Wizard"
        Me.rbtnQuarantinedWiz.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        Me.rbtnQuarantinedWiz.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbtnQuarantinedWiz.TextWrap = True
        Me.rbtnQuarantinedWiz.ThemeName = "Office2013Light"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Segoe UI Semilight", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(40, 53)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(81, 40)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Tools"
        '
        'pbBackButton
        '
        Me.pbBackButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(178, Byte), Integer), CType(CType(210, Byte), Integer))
        Me.pbBackButton.Image = Global.WeldaVan.CrmCore.Resources.Resources.Backstage_Back
        Me.pbBackButton.Location = New System.Drawing.Point(20, 14)
        Me.pbBackButton.Name = "pbBackButton"
        Me.pbBackButton.Size = New System.Drawing.Size(36, 36)
        Me.pbBackButton.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbBackButton.TabIndex = 1
        Me.pbBackButton.TabStop = False
        '
        'BackstageViewMenu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(Me.pbBackButton)
        Me.Controls.Add(Me.rpvPages)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "BackstageViewMenu"
        Me.Size = New System.Drawing.Size(804, 689)
        CType(Me.rpvPages, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pgShare.ResumeLayout(False)
        Me.pgShare.PerformLayout()
        Me.pnlGetALink.ResumeLayout(False)
        Me.pnlGetALink.PerformLayout()
        Me.pgExport.ResumeLayout(False)
        Me.pgExport.PerformLayout()
        Me.pnlSaveAs.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.pnlSendTo.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.Panel13.ResumeLayout(False)
        Me.pgPrint.ResumeLayout(False)
        Me.pgPrint.PerformLayout()
        Me.pgAccount.ResumeLayout(False)
        Me.pgAccount.PerformLayout()
        CType(Me.tglSpellCheck, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tglStartAccountsConnected, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbAvatar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pgIntegration.ResumeLayout(False)
        Me.pgIntegration.PerformLayout()
        CType(Me.pbAccountsConnected, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rbAccountsImport, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pgTools.ResumeLayout(False)
        Me.pgTools.PerformLayout()
        CType(Me.rbtnOrdersWiz, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rbtnQuarantinedWiz, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbBackButton, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pbBackButton As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pbAvatar As System.Windows.Forms.PictureBox
    Friend WithEvents llblSwitchAccount As System.Windows.Forms.LinkLabel
    Friend WithEvents llblSignOut As System.Windows.Forms.LinkLabel
    Friend WithEvents llblAboutMe As System.Windows.Forms.LinkLabel
    Friend WithEvents llblChangePhoto As System.Windows.Forms.LinkLabel
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents lblUsername As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents llblLoadedPlugins As System.Windows.Forms.LinkLabel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblConnectedTo As System.Windows.Forms.Label
    Friend WithEvents lblPublisher As System.Windows.Forms.Label
    Friend WithEvents btnAboutUpdates As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblLicensedProducts As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents btnAboutCRM As System.Windows.Forms.Button
    Friend WithEvents lblExport As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents llblLicensedModules As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlBorder As System.Windows.Forms.Panel
    Friend WithEvents lstExportMethod As WeldaVan.UI.CustomListBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ilSaveMethod As System.Windows.Forms.ImageList
    Friend WithEvents lstSaveAs As WeldaVan.UI.CustomListBox
    Friend WithEvents pnlSaveAs As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents ilSaveAs As System.Windows.Forms.ImageList
    Friend WithEvents pnlSendTo As System.Windows.Forms.Panel
    Friend WithEvents lstSendTo As WeldaVan.UI.CustomListBox
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents Panel11 As System.Windows.Forms.Panel
    Friend WithEvents Panel12 As System.Windows.Forms.Panel
    Friend WithEvents Panel13 As System.Windows.Forms.Panel
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents ilSaveTo As System.Windows.Forms.ImageList
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents lstPrint As WeldaVan.UI.CustomListBox
    Friend WithEvents ilPrint As System.Windows.Forms.ImageList
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents lstShare As WeldaVan.UI.CustomListBox
    Friend WithEvents ilShare As System.Windows.Forms.ImageList
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblExportRecord As System.Windows.Forms.Label
    Friend WithEvents lblPrintRecord As System.Windows.Forms.Label
    Friend WithEvents lblShareRecord As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents llblConnectedUsers As System.Windows.Forms.LinkLabel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblConnectedToAccounts As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents llblAutoManStatus As System.Windows.Forms.LinkLabel
    Friend WithEvents lblAutoMan As System.Windows.Forms.Label
    Friend WithEvents llblViewConnParams As System.Windows.Forms.LinkLabel
    Friend WithEvents llblBackOfficeProfiles As System.Windows.Forms.LinkLabel
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents pnlGetALink As System.Windows.Forms.Panel
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents txtWebCrmLink As System.Windows.Forms.TextBox
    Friend WithEvents txtDesktopCrmLink As System.Windows.Forms.TextBox
    Friend WithEvents llblCopyDesktopLink As System.Windows.Forms.LinkLabel
    Friend WithEvents llblCopyWebLink As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlOpcos As System.Windows.Forms.Panel
    Friend WithEvents btnToggleAccounts As System.Windows.Forms.Button
    Friend WithEvents pbAccountsConnected As System.Windows.Forms.PictureBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents llblClearData As System.Windows.Forms.LinkLabel
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents lblSpellCheckToggle As System.Windows.Forms.Label
    Friend WithEvents lblStartAccountsConnectedToggle As System.Windows.Forms.Label
    Friend WithEvents llblChoosePlugins As System.Windows.Forms.LinkLabel
    Private WithEvents rpvPages As Telerik.WinControls.UI.RadPageView
    Private WithEvents pgAccount As Telerik.WinControls.UI.RadPageViewPage
    Private WithEvents pgExport As Telerik.WinControls.UI.RadPageViewPage
    Private WithEvents pgPrint As Telerik.WinControls.UI.RadPageViewPage
    Private WithEvents pgShare As Telerik.WinControls.UI.RadPageViewPage
    Private WithEvents Office2013LightTheme1 As Telerik.WinControls.Themes.Office2013LightTheme
    Private WithEvents pgTools As Telerik.WinControls.UI.RadPageViewPage
    Private WithEvents pgIntegration As Telerik.WinControls.UI.RadPageViewPage
    Private WithEvents rbtnQuarantinedWiz As Telerik.WinControls.UI.RadButton
    Private WithEvents rbtnOrdersWiz As Telerik.WinControls.UI.RadButton
    Private WithEvents rbAccountsImport As Telerik.WinControls.UI.RadButton
    Private WithEvents tglSpellCheck As Telerik.WinControls.UI.RadToggleSwitch
    Private WithEvents tglStartAccountsConnected As Telerik.WinControls.UI.RadToggleSwitch
End Class
End Namespace
