<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ClearDataDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ClearDataDialog))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.chkReportPbd = New System.Windows.Forms.CheckBox()
        Me.chkLoginAuth = New System.Windows.Forms.CheckBox()
        Me.chkReportFS = New System.Windows.Forms.CheckBox()
        Me.chkDbPing = New System.Windows.Forms.CheckBox()
        Me.chkProfilesXml = New System.Windows.Forms.CheckBox()
        Me.chkXmlVer = New System.Windows.Forms.CheckBox()
        Me.chkSearchPref = New System.Windows.Forms.CheckBox()
        Me.chkIE = New System.Windows.Forms.CheckBox()
        Me.chkLogs = New System.Windows.Forms.CheckBox()
        Me.chkAppData = New System.Windows.Forms.CheckBox()
        Me.llblSelectNone = New System.Windows.Forms.LinkLabel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbApply = New System.Windows.Forms.Button()
        Me.cbClose = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblStatus = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label1.Location = New System.Drawing.Point(50, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(163, 19)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Clear the following items:"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.WeldaVan.UI.Resources.PSCRM32.icons_general_bin_32_bin_png
        Me.PictureBox1.Location = New System.Drawing.Point(12, 13)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'chkReportPbd
        '
        Me.chkReportPbd.AutoSize = True
        Me.chkReportPbd.Checked = True
        Me.chkReportPbd.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkReportPbd.Location = New System.Drawing.Point(0, 0)
        Me.chkReportPbd.Name = "chkReportPbd"
        Me.chkReportPbd.Size = New System.Drawing.Size(238, 19)
        Me.chkReportPbd.TabIndex = 2
        Me.chkReportPbd.Text = "Exported report definitions (reports.pbd)"
        Me.ToolTip1.SetToolTip(Me.chkReportPbd, "Database reports exported locally to your report.pbd. If this option is selected " & _
        "the report definitions will be re-exported automatically.")
        Me.chkReportPbd.UseVisualStyleBackColor = True
        '
        'chkLoginAuth
        '
        Me.chkLoginAuth.AutoSize = True
        Me.chkLoginAuth.Checked = True
        Me.chkLoginAuth.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLoginAuth.Location = New System.Drawing.Point(0, 124)
        Me.chkLoginAuth.Name = "chkLoginAuth"
        Me.chkLoginAuth.Size = New System.Drawing.Size(162, 19)
        Me.chkLoginAuth.TabIndex = 3
        Me.chkLoginAuth.Text = "Login authentication data"
        Me.ToolTip1.SetToolTip(Me.chkLoginAuth, "Stored login session data")
        Me.chkLoginAuth.UseVisualStyleBackColor = True
        '
        'chkReportFS
        '
        Me.chkReportFS.AutoSize = True
        Me.chkReportFS.Checked = True
        Me.chkReportFS.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkReportFS.Location = New System.Drawing.Point(0, 31)
        Me.chkReportFS.Name = "chkReportFS"
        Me.chkReportFS.Size = New System.Drawing.Size(134, 19)
        Me.chkReportFS.TabIndex = 4
        Me.chkReportFS.Text = "Cached report states"
        Me.ToolTip1.SetToolTip(Me.chkReportFS, "Report full state caches")
        Me.chkReportFS.UseVisualStyleBackColor = True
        '
        'chkDbPing
        '
        Me.chkDbPing.AutoSize = True
        Me.chkDbPing.Checked = True
        Me.chkDbPing.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDbPing.Location = New System.Drawing.Point(0, 93)
        Me.chkDbPing.Name = "chkDbPing"
        Me.chkDbPing.Size = New System.Drawing.Size(138, 19)
        Me.chkDbPing.TabIndex = 5
        Me.chkDbPing.Text = "Database ping results"
        Me.ToolTip1.SetToolTip(Me.chkDbPing, "Connectivity results to your databases")
        Me.chkDbPing.UseVisualStyleBackColor = True
        '
        'chkProfilesXml
        '
        Me.chkProfilesXml.AutoSize = True
        Me.chkProfilesXml.Location = New System.Drawing.Point(0, 217)
        Me.chkProfilesXml.Name = "chkProfilesXml"
        Me.chkProfilesXml.Size = New System.Drawing.Size(135, 19)
        Me.chkProfilesXml.TabIndex = 6
        Me.chkProfilesXml.Text = "Profile configuration"
        Me.ToolTip1.SetToolTip(Me.chkProfilesXml, "The list of profiles that are accessible from this machine")
        Me.chkProfilesXml.UseVisualStyleBackColor = True
        '
        'chkXmlVer
        '
        Me.chkXmlVer.AutoSize = True
        Me.chkXmlVer.Checked = True
        Me.chkXmlVer.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkXmlVer.Location = New System.Drawing.Point(0, 62)
        Me.chkXmlVer.Name = "chkXmlVer"
        Me.chkXmlVer.Size = New System.Drawing.Size(146, 19)
        Me.chkXmlVer.TabIndex = 7
        Me.chkXmlVer.Text = "XML API version cache"
        Me.ToolTip1.SetToolTip(Me.chkXmlVer, "Version information for determining the XML API to use.")
        Me.chkXmlVer.UseVisualStyleBackColor = True
        '
        'chkSearchPref
        '
        Me.chkSearchPref.AutoSize = True
        Me.chkSearchPref.Location = New System.Drawing.Point(0, 155)
        Me.chkSearchPref.Name = "chkSearchPref"
        Me.chkSearchPref.Size = New System.Drawing.Size(125, 19)
        Me.chkSearchPref.TabIndex = 8
        Me.chkSearchPref.Text = "Search preferences"
        Me.ToolTip1.SetToolTip(Me.chkSearchPref, "Currently selected searches and search history.")
        Me.chkSearchPref.UseVisualStyleBackColor = True
        '
        'chkIE
        '
        Me.chkIE.AutoSize = True
        Me.chkIE.Location = New System.Drawing.Point(0, 248)
        Me.chkIE.Name = "chkIE"
        Me.chkIE.Size = New System.Drawing.Size(146, 19)
        Me.chkIE.TabIndex = 9
        Me.chkIE.Text = "Internet Explorer cache"
        Me.ToolTip1.SetToolTip(Me.chkIE, "Temporary internet files and WeldaVan authentication cookies.")
        Me.chkIE.UseVisualStyleBackColor = True
        '
        'chkLogs
        '
        Me.chkLogs.AutoSize = True
        Me.chkLogs.Location = New System.Drawing.Point(0, 279)
        Me.chkLogs.Name = "chkLogs"
        Me.chkLogs.Size = New System.Drawing.Size(70, 19)
        Me.chkLogs.TabIndex = 10
        Me.chkLogs.Text = "Log files"
        Me.ToolTip1.SetToolTip(Me.chkLogs, "Log files created by the application to help with diagnostics.")
        Me.chkLogs.UseVisualStyleBackColor = True
        '
        'chkAppData
        '
        Me.chkAppData.AutoSize = True
        Me.chkAppData.Location = New System.Drawing.Point(0, 186)
        Me.chkAppData.Name = "chkAppData"
        Me.chkAppData.Size = New System.Drawing.Size(151, 19)
        Me.chkAppData.TabIndex = 11
        Me.chkAppData.Text = "Application preferences"
        Me.ToolTip1.SetToolTip(Me.chkAppData, "Window locations and sizes. DataWindow column orders and widths, sorting and filt" & _
        "ering. Selected tabs, task list preferences and panel docking.")
        Me.chkAppData.UseVisualStyleBackColor = True
        '
        'llblSelectNone
        '
        Me.llblSelectNone.AutoSize = True
        Me.llblSelectNone.Location = New System.Drawing.Point(51, 47)
        Me.llblSelectNone.Name = "llblSelectNone"
        Me.llblSelectNone.Size = New System.Drawing.Size(68, 15)
        Me.llblSelectNone.TabIndex = 12
        Me.llblSelectNone.TabStop = True
        Me.llblSelectNone.Text = "Select none"
        '
        'cbApply
        '
        Me.cbApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbApply.Location = New System.Drawing.Point(155, 425)
        Me.cbApply.Name = "cbApply"
        Me.cbApply.Size = New System.Drawing.Size(75, 23)
        Me.cbApply.TabIndex = 13
        Me.cbApply.Text = "Apply"
        Me.cbApply.UseVisualStyleBackColor = True
        '
        'cbClose
        '
        Me.cbClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cbClose.Location = New System.Drawing.Point(236, 425)
        Me.cbClose.Name = "cbClose"
        Me.cbClose.Size = New System.Drawing.Size(75, 23)
        Me.cbClose.TabIndex = 14
        Me.cbClose.Text = "Close"
        Me.cbClose.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.chkLogs)
        Me.Panel1.Controls.Add(Me.chkIE)
        Me.Panel1.Controls.Add(Me.chkProfilesXml)
        Me.Panel1.Controls.Add(Me.chkAppData)
        Me.Panel1.Controls.Add(Me.chkSearchPref)
        Me.Panel1.Controls.Add(Me.chkLoginAuth)
        Me.Panel1.Controls.Add(Me.chkDbPing)
        Me.Panel1.Controls.Add(Me.chkXmlVer)
        Me.Panel1.Controls.Add(Me.chkReportFS)
        Me.Panel1.Controls.Add(Me.chkReportPbd)
        Me.Panel1.Location = New System.Drawing.Point(54, 76)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(257, 314)
        Me.Panel1.TabIndex = 15
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(52, 393)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(127, 15)
        Me.lblStatus.TabIndex = 16
        Me.lblStatus.Text = "Downloading reports..."
        Me.lblStatus.Visible = False
        '
        'ClearDataDialog
        '
        Me.AcceptButton = Me.cbApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cbClose
        Me.ClientSize = New System.Drawing.Size(329, 467)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cbClose)
        Me.Controls.Add(Me.cbApply)
        Me.Controls.Add(Me.llblSelectNone)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ClearDataDialog"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Clear Application Data"
        Me.ToolTip1.SetToolTip(Me, "Log files created by the application.")
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents chkReportPbd As System.Windows.Forms.CheckBox
    Friend WithEvents chkLoginAuth As System.Windows.Forms.CheckBox
    Friend WithEvents chkReportFS As System.Windows.Forms.CheckBox
    Friend WithEvents chkDbPing As System.Windows.Forms.CheckBox
    Friend WithEvents chkProfilesXml As System.Windows.Forms.CheckBox
    Friend WithEvents chkXmlVer As System.Windows.Forms.CheckBox
    Friend WithEvents chkSearchPref As System.Windows.Forms.CheckBox
    Friend WithEvents chkIE As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogs As System.Windows.Forms.CheckBox
    Friend WithEvents chkAppData As System.Windows.Forms.CheckBox
    Friend WithEvents llblSelectNone As System.Windows.Forms.LinkLabel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cbApply As System.Windows.Forms.Button
    Friend WithEvents cbClose As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblStatus As System.Windows.Forms.Label
End Class
