<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class MainForm
  Inherits WeldaVan.UI.Forms.BaseForm

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()>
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
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
    Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
    Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
    Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.AdminToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.RegisterDLLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.tsmiShowExtensionLoadExceptions = New System.Windows.Forms.ToolStripMenuItem()
    Me.ValidateSetupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
    Me.ListOfServicesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.LogFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.DefineLogSectionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
    Me.ConfigureLoggingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.ConfigureSystemOptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.ManageConfigFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.UtilitiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.ODBCDataSourcesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.WindowsServicesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.EventLogToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
    Me.SybaseCentralToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.InteractiveSQLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.pnlMain = New System.Windows.Forms.Panel()
    Me.rvSchedules = New WeldaVan.UI.DataWindow.ReportViewer()
    Me.cbDelete = New System.Windows.Forms.Button()
    Me.cbAddSchedule = New System.Windows.Forms.Button()
    Me.cbCancel = New System.Windows.Forms.Button()
    Me.cbOpen = New System.Windows.Forms.Button()
    Me.lblSchedules = New System.Windows.Forms.Label()
    Me.lblExtensions = New System.Windows.Forms.Label()
    Me.lstExtensions = New System.Windows.Forms.ListBox()
    Me.MainStatusStrip = New System.Windows.Forms.StatusStrip()
    Me.lblStatus = New System.Windows.Forms.ToolStripStatusLabel()
    Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar()
    Me.MenuStrip1.SuspendLayout()
    Me.pnlMain.SuspendLayout()
    Me.MainStatusStrip.SuspendLayout()
    Me.SuspendLayout()
    '
    'MenuStrip1
    '
    Me.MenuStrip1.BackColor = System.Drawing.Color.Transparent
    Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.AdminToolStripMenuItem, Me.UtilitiesToolStripMenuItem, Me.HelpToolStripMenuItem})
    Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
    Me.MenuStrip1.Name = "MenuStrip1"
    Me.MenuStrip1.Size = New System.Drawing.Size(902, 24)
    Me.MenuStrip1.TabIndex = 1
    Me.MenuStrip1.Text = "MenuStrip1"
    '
    'ToolStripMenuItem1
    '
    Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolStripMenuItem})
    Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
    Me.ToolStripMenuItem1.Size = New System.Drawing.Size(37, 20)
    Me.ToolStripMenuItem1.Text = "&File"
    '
    'ExitToolStripMenuItem
    '
    Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
    Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(92, 22)
    Me.ExitToolStripMenuItem.Text = "E&xit"
    '
    'AdminToolStripMenuItem
    '
    Me.AdminToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OptionsToolStripMenuItem, Me.RegisterDLLToolStripMenuItem, Me.tsmiShowExtensionLoadExceptions, Me.ValidateSetupToolStripMenuItem, Me.ToolStripSeparator2, Me.ListOfServicesToolStripMenuItem, Me.LogFilesToolStripMenuItem, Me.DefineLogSectionsToolStripMenuItem, Me.ToolStripSeparator3, Me.ConfigureLoggingToolStripMenuItem, Me.ConfigureSystemOptionsToolStripMenuItem, Me.ManageConfigFileToolStripMenuItem})
    Me.AdminToolStripMenuItem.Name = "AdminToolStripMenuItem"
    Me.AdminToolStripMenuItem.Size = New System.Drawing.Size(55, 20)
    Me.AdminToolStripMenuItem.Text = "&Admin"
    '
    'OptionsToolStripMenuItem
    '
    Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
    Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
    Me.OptionsToolStripMenuItem.Text = "&Options"
    '
    'RegisterDLLToolStripMenuItem
    '
    Me.RegisterDLLToolStripMenuItem.Name = "RegisterDLLToolStripMenuItem"
    Me.RegisterDLLToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
    Me.RegisterDLLToolStripMenuItem.Text = "&Register Extension"
    '
    'tsmiShowExtensionLoadExceptions
    '
    Me.tsmiShowExtensionLoadExceptions.Name = "tsmiShowExtensionLoadExceptions"
    Me.tsmiShowExtensionLoadExceptions.Size = New System.Drawing.Size(237, 22)
    Me.tsmiShowExtensionLoadExceptions.Text = "&Show Load Exceptions"
    '
    'ValidateSetupToolStripMenuItem
    '
    Me.ValidateSetupToolStripMenuItem.Name = "ValidateSetupToolStripMenuItem"
    Me.ValidateSetupToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
    Me.ValidateSetupToolStripMenuItem.Text = "&Validate Setup"
    '
    'ToolStripSeparator2
    '
    Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
    Me.ToolStripSeparator2.Size = New System.Drawing.Size(234, 6)
    '
    'ListOfServicesToolStripMenuItem
    '
    Me.ListOfServicesToolStripMenuItem.Name = "ListOfServicesToolStripMenuItem"
    Me.ListOfServicesToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
    Me.ListOfServicesToolStripMenuItem.Text = "List of &Services"
    '
    'LogFilesToolStripMenuItem
    '
    Me.LogFilesToolStripMenuItem.Name = "LogFilesToolStripMenuItem"
    Me.LogFilesToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
    Me.LogFilesToolStripMenuItem.Text = "Show Log Files"
    '
    'DefineLogSectionsToolStripMenuItem
    '
    Me.DefineLogSectionsToolStripMenuItem.Name = "DefineLogSectionsToolStripMenuItem"
    Me.DefineLogSectionsToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
    Me.DefineLogSectionsToolStripMenuItem.Text = "Define Log Sections"
    '
    'ToolStripSeparator3
    '
    Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
    Me.ToolStripSeparator3.Size = New System.Drawing.Size(234, 6)
    '
    'ConfigureLoggingToolStripMenuItem
    '
    Me.ConfigureLoggingToolStripMenuItem.Name = "ConfigureLoggingToolStripMenuItem"
    Me.ConfigureLoggingToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
    Me.ConfigureLoggingToolStripMenuItem.Text = "Configure &Logging"
    '
    'ConfigureSystemOptionsToolStripMenuItem
    '
    Me.ConfigureSystemOptionsToolStripMenuItem.Name = "ConfigureSystemOptionsToolStripMenuItem"
    Me.ConfigureSystemOptionsToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
    Me.ConfigureSystemOptionsToolStripMenuItem.Text = "Configure Co&nnection Options"
    '
    'ManageConfigFileToolStripMenuItem
    '
    Me.ManageConfigFileToolStripMenuItem.Name = "ManageConfigFileToolStripMenuItem"
    Me.ManageConfigFileToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
    Me.ManageConfigFileToolStripMenuItem.Text = "&Configure Monitor"
    '
    'UtilitiesToolStripMenuItem
    '
    Me.UtilitiesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ODBCDataSourcesToolStripMenuItem, Me.WindowsServicesToolStripMenuItem, Me.EventLogToolStripMenuItem, Me.ToolStripSeparator1, Me.SybaseCentralToolStripMenuItem, Me.InteractiveSQLToolStripMenuItem})
    Me.UtilitiesToolStripMenuItem.Name = "UtilitiesToolStripMenuItem"
    Me.UtilitiesToolStripMenuItem.Size = New System.Drawing.Size(58, 20)
    Me.UtilitiesToolStripMenuItem.Text = "&Utilities"
    '
    'ODBCDataSourcesToolStripMenuItem
    '
    Me.ODBCDataSourcesToolStripMenuItem.Name = "ODBCDataSourcesToolStripMenuItem"
    Me.ODBCDataSourcesToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
    Me.ODBCDataSourcesToolStripMenuItem.Text = "&ODBC Data Sources"
    '
    'WindowsServicesToolStripMenuItem
    '
    Me.WindowsServicesToolStripMenuItem.Name = "WindowsServicesToolStripMenuItem"
    Me.WindowsServicesToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
    Me.WindowsServicesToolStripMenuItem.Text = "Windows &Services"
    '
    'EventLogToolStripMenuItem
    '
    Me.EventLogToolStripMenuItem.Name = "EventLogToolStripMenuItem"
    Me.EventLogToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
    Me.EventLogToolStripMenuItem.Text = "&Event Viewer"
    '
    'ToolStripSeparator1
    '
    Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
    Me.ToolStripSeparator1.Size = New System.Drawing.Size(174, 6)
    '
    'SybaseCentralToolStripMenuItem
    '
    Me.SybaseCentralToolStripMenuItem.Name = "SybaseCentralToolStripMenuItem"
    Me.SybaseCentralToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
    Me.SybaseCentralToolStripMenuItem.Text = "&Sybase Central"
    '
    'InteractiveSQLToolStripMenuItem
    '
    Me.InteractiveSQLToolStripMenuItem.Name = "InteractiveSQLToolStripMenuItem"
    Me.InteractiveSQLToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
    Me.InteractiveSQLToolStripMenuItem.Text = "&Interactive SQL"
    '
    'HelpToolStripMenuItem
    '
    Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutToolStripMenuItem})
    Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
    Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
    Me.HelpToolStripMenuItem.Text = "&Help"
    '
    'AboutToolStripMenuItem
    '
    Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
    Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(107, 22)
    Me.AboutToolStripMenuItem.Text = "&About"
    '
    'pnlMain
    '
    Me.pnlMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.pnlMain.Controls.Add(Me.rvSchedules)
    Me.pnlMain.Controls.Add(Me.cbDelete)
    Me.pnlMain.Controls.Add(Me.cbAddSchedule)
    Me.pnlMain.Controls.Add(Me.cbCancel)
    Me.pnlMain.Controls.Add(Me.cbOpen)
    Me.pnlMain.Controls.Add(Me.lblSchedules)
    Me.pnlMain.Controls.Add(Me.lblExtensions)
    Me.pnlMain.Controls.Add(Me.lstExtensions)
    Me.pnlMain.Location = New System.Drawing.Point(0, 27)
    Me.pnlMain.Name = "pnlMain"
    Me.pnlMain.Size = New System.Drawing.Size(902, 386)
    Me.pnlMain.TabIndex = 2
    '
    'rvSchedules
    '
    Me.rvSchedules.AllowFullRowSelect = True
    Me.rvSchedules.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.rvSchedules.CompatibilityName = Nothing
    Me.rvSchedules.DrillDownEnabled = True
    Me.rvSchedules.FullName = "ReportViewer"
    Me.rvSchedules.Location = New System.Drawing.Point(249, 30)
    Me.rvSchedules.Name = "rvSchedules"
    Me.rvSchedules.Size = New System.Drawing.Size(560, 356)
    Me.rvSchedules.StylesEnabled = True
    Me.rvSchedules.TabIndex = 17
    '
    'cbDelete
    '
    Me.cbDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cbDelete.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cbDelete.Location = New System.Drawing.Point(814, 100)
    Me.cbDelete.Name = "cbDelete"
    Me.cbDelete.Size = New System.Drawing.Size(75, 29)
    Me.cbDelete.TabIndex = 16
    Me.cbDelete.Text = "&Delete"
    Me.cbDelete.UseVisualStyleBackColor = True
    '
    'cbAddSchedule
    '
    Me.cbAddSchedule.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cbAddSchedule.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cbAddSchedule.Location = New System.Drawing.Point(815, 65)
    Me.cbAddSchedule.Name = "cbAddSchedule"
    Me.cbAddSchedule.Size = New System.Drawing.Size(75, 29)
    Me.cbAddSchedule.TabIndex = 13
    Me.cbAddSchedule.Text = "&Add New"
    Me.cbAddSchedule.UseVisualStyleBackColor = True
    '
    'cbCancel
    '
    Me.cbCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cbCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.cbCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cbCancel.Location = New System.Drawing.Point(815, 357)
    Me.cbCancel.Name = "cbCancel"
    Me.cbCancel.Size = New System.Drawing.Size(75, 29)
    Me.cbCancel.TabIndex = 12
    Me.cbCancel.Text = "&Close"
    Me.cbCancel.UseVisualStyleBackColor = True
    Me.cbCancel.Visible = False
    '
    'cbOpen
    '
    Me.cbOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cbOpen.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cbOpen.Location = New System.Drawing.Point(815, 30)
    Me.cbOpen.Name = "cbOpen"
    Me.cbOpen.Size = New System.Drawing.Size(75, 29)
    Me.cbOpen.TabIndex = 11
    Me.cbOpen.Text = "&Open"
    Me.cbOpen.UseVisualStyleBackColor = True
    '
    'lblSchedules
    '
    Me.lblSchedules.AutoSize = True
    Me.lblSchedules.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblSchedules.Location = New System.Drawing.Point(246, 14)
    Me.lblSchedules.Name = "lblSchedules"
    Me.lblSchedules.Size = New System.Drawing.Size(55, 13)
    Me.lblSchedules.TabIndex = 9
    Me.lblSchedules.Text = "Schedules"
    '
    'lblExtensions
    '
    Me.lblExtensions.AutoSize = True
    Me.lblExtensions.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblExtensions.Location = New System.Drawing.Point(12, 14)
    Me.lblExtensions.Name = "lblExtensions"
    Me.lblExtensions.Size = New System.Drawing.Size(59, 13)
    Me.lblExtensions.TabIndex = 8
    Me.lblExtensions.Text = "Extensions"
    '
    'lstExtensions
    '
    Me.lstExtensions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.lstExtensions.FormattingEnabled = True
    Me.lstExtensions.Location = New System.Drawing.Point(12, 30)
    Me.lstExtensions.Name = "lstExtensions"
    Me.lstExtensions.Size = New System.Drawing.Size(231, 355)
    Me.lstExtensions.TabIndex = 7
    '
    'MainStatusStrip
    '
    Me.MainStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStatus, Me.ToolStripProgressBar1})
    Me.MainStatusStrip.Location = New System.Drawing.Point(0, 416)
    Me.MainStatusStrip.Name = "MainStatusStrip"
    Me.MainStatusStrip.Size = New System.Drawing.Size(902, 22)
    Me.MainStatusStrip.TabIndex = 3
    Me.MainStatusStrip.Text = "StatusStrip1"
    '
    'lblStatus
    '
    Me.lblStatus.BackColor = System.Drawing.Color.Transparent
    Me.lblStatus.Name = "lblStatus"
    Me.lblStatus.Size = New System.Drawing.Size(123, 17)
    Me.lblStatus.Text = "Loading Application..."
    '
    'ToolStripProgressBar1
    '
    Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
    Me.ToolStripProgressBar1.Size = New System.Drawing.Size(100, 16)
    Me.ToolStripProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Marquee
    Me.ToolStripProgressBar1.Visible = False
    '
    'MainForm
    '
    Me.AcceptButton = Me.cbOpen
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.cbCancel
    Me.ClientSize = New System.Drawing.Size(902, 438)
    Me.Controls.Add(Me.pnlMain)
    Me.Controls.Add(Me.MainStatusStrip)
    Me.Controls.Add(Me.MenuStrip1)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MainMenuStrip = Me.MenuStrip1
    Me.Name = "MainForm"
    Me.Text = "Automation Manager"
    Me.MenuStrip1.ResumeLayout(False)
    Me.MenuStrip1.PerformLayout()
    Me.pnlMain.ResumeLayout(False)
    Me.pnlMain.PerformLayout()
    Me.MainStatusStrip.ResumeLayout(False)
    Me.MainStatusStrip.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
  Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents AdminToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents pnlMain As System.Windows.Forms.Panel
  Friend WithEvents MainStatusStrip As System.Windows.Forms.StatusStrip
  Friend WithEvents lblStatus As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
  Friend WithEvents lblSchedules As System.Windows.Forms.Label
  Friend WithEvents lblExtensions As System.Windows.Forms.Label
  Friend WithEvents lstExtensions As System.Windows.Forms.ListBox
  Friend WithEvents cbAddSchedule As System.Windows.Forms.Button
  Friend WithEvents cbCancel As System.Windows.Forms.Button
  Friend WithEvents cbOpen As System.Windows.Forms.Button
  Friend WithEvents cbDelete As System.Windows.Forms.Button
  Friend WithEvents ListOfServicesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents RegisterDLLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents rvSchedules As WeldaVan.UI.DataWindow.ReportViewer
  Friend WithEvents ValidateSetupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents UtilitiesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ODBCDataSourcesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents WindowsServicesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents EventLogToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents InteractiveSQLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents SybaseCentralToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents LogFilesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents DefineLogSectionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents ManageConfigFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsmiShowExtensionLoadExceptions As ToolStripMenuItem
  Friend WithEvents ConfigureLoggingToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents ConfigureSystemOptionsToolStripMenuItem As ToolStripMenuItem

End Class
