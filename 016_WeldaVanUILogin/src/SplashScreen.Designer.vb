<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplashScreen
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SplashScreen))
        Me.pctMinimize = New System.Windows.Forms.PictureBox()
        Me.pctClose = New System.Windows.Forms.PictureBox()
        Me.pnlBrowser = New System.Windows.Forms.Panel()
        Me.loginBrowser = New WeldaVan.UI.Login.Controls.LoginBrowser()
        Me.llblRetry = New System.Windows.Forms.LinkLabel()
        Me.lstDatabases = New WeldaVan.UI.Login.Controls.DatabaseListBox()
        Me.ProgressBar1 = New WeldaVan.UI.Login.Controls.ProgressBar()
        Me.animSub = New WeldaVan.UI.Login.Controls.OpacityLabel()
        Me.animMain = New WeldaVan.UI.Login.Controls.OpacityLabel()
        Me.AnimatedLogo1 = New WeldaVan.UI.Login.Controls.AnimatedLogo()
        Me.lblInfo = New WeldaVan.UI.Login.Controls.OpacityLabel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.pctMinimize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pctClose, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBrowser.SuspendLayout()
        Me.SuspendLayout()
        '
        'pctMinimize
        '
        Me.pctMinimize.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pctMinimize.BackColor = System.Drawing.Color.Transparent
        Me.pctMinimize.Image = CType(resources.GetObject("pctMinimize.Image"), System.Drawing.Image)
        Me.pctMinimize.Location = New System.Drawing.Point(600, 12)
        Me.pctMinimize.Name = "pctMinimize"
        Me.pctMinimize.Size = New System.Drawing.Size(16, 16)
        Me.pctMinimize.TabIndex = 1
        Me.pctMinimize.TabStop = False
        '
        'pctClose
        '
        Me.pctClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pctClose.Image = CType(resources.GetObject("pctClose.Image"), System.Drawing.Image)
        Me.pctClose.Location = New System.Drawing.Point(627, 12)
        Me.pctClose.Name = "pctClose"
        Me.pctClose.Size = New System.Drawing.Size(16, 16)
        Me.pctClose.TabIndex = 1
        Me.pctClose.TabStop = False
        '
        'pnlBrowser
        '
        Me.pnlBrowser.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBrowser.BackColor = System.Drawing.Color.Transparent
        Me.pnlBrowser.Controls.Add(Me.loginBrowser)
        Me.pnlBrowser.Location = New System.Drawing.Point(446, 38)
        Me.pnlBrowser.Name = "pnlBrowser"
        Me.pnlBrowser.Size = New System.Drawing.Size(200, 203)
        Me.pnlBrowser.TabIndex = 6
        Me.pnlBrowser.Visible = False
        '
        'loginBrowser
        '
        Me.loginBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.loginBrowser.Location = New System.Drawing.Point(0, 0)
        Me.loginBrowser.Name = "loginBrowser"
        Me.loginBrowser.Size = New System.Drawing.Size(200, 203)
        Me.loginBrowser.TabIndex = 0
        '
        'llblRetry
        '
        Me.llblRetry.AutoSize = True
        Me.llblRetry.LinkColor = System.Drawing.Color.White
        Me.llblRetry.Location = New System.Drawing.Point(12, 202)
        Me.llblRetry.Name = "llblRetry"
        Me.llblRetry.Size = New System.Drawing.Size(34, 15)
        Me.llblRetry.TabIndex = 10
        Me.llblRetry.TabStop = True
        Me.llblRetry.Text = "Retry"
        Me.llblRetry.Visible = False
        '
        'lstDatabases
        '
        Me.lstDatabases.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstDatabases.AutoScroll = True
        Me.lstDatabases.BackColor = System.Drawing.Color.FromArgb(CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer), CType(CType(70, Byte), Integer))
        Me.lstDatabases.ForeColor = System.Drawing.Color.White
        Me.lstDatabases.HasReloaded = False
        Me.lstDatabases.Location = New System.Drawing.Point(446, 35)
        Me.lstDatabases.Name = "lstDatabases"
        Me.lstDatabases.Padding = New System.Windows.Forms.Padding(5)
        Me.lstDatabases.Size = New System.Drawing.Size(200, 203)
        Me.lstDatabases.TabIndex = 9
        Me.lstDatabases.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.ForeColor = System.Drawing.Color.White
        Me.ProgressBar1.Location = New System.Drawing.Point(0, 148)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(656, 22)
        Me.ProgressBar1.TabIndex = 2
        '
        'animSub
        '
        Me.animSub.Font = New System.Drawing.Font("Segoe UI", 18.75!)
        Me.animSub.ForeColor = System.Drawing.Color.White
        Me.animSub.Location = New System.Drawing.Point(0, 110)
        Me.animSub.Name = "animSub"
        Me.animSub.Opacity = 0
        Me.animSub.Size = New System.Drawing.Size(258, 35)
        Me.animSub.TabIndex = 8
        Me.animSub.Text = "OpacityLabel2"
        Me.animSub.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'animMain
        '
        Me.animMain.AutoSize = True
        Me.animMain.Font = New System.Drawing.Font("Segoe UI", 28.0!)
        Me.animMain.ForeColor = System.Drawing.Color.White
        Me.animMain.Location = New System.Drawing.Point(0, 64)
        Me.animMain.Name = "animMain"
        Me.animMain.Opacity = 0
        Me.animMain.Size = New System.Drawing.Size(258, 51)
        Me.animMain.TabIndex = 7
        Me.animMain.Text = "OpacityLabel1"
        '
        'AnimatedLogo1
        '
        Me.AnimatedLogo1.Font = New System.Drawing.Font("Segoe UI", 11.25!)
        Me.AnimatedLogo1.ForeColor = System.Drawing.Color.White
        Me.AnimatedLogo1.Location = New System.Drawing.Point(12, 12)
        Me.AnimatedLogo1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.AnimatedLogo1.Name = "AnimatedLogo1"
        Me.AnimatedLogo1.Size = New System.Drawing.Size(120, 24)
        Me.AnimatedLogo1.TabIndex = 3
        Me.AnimatedLogo1.Text = "Prospect 365"
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblInfo.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.ForeColor = System.Drawing.Color.White
        Me.lblInfo.Location = New System.Drawing.Point(12, 217)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Opacity = 255
        Me.lblInfo.Size = New System.Drawing.Size(416, 24)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "Starting..."
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SplashScreen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(655, 250)
        Me.ControlBox = False
        Me.Controls.Add(Me.llblRetry)
        Me.Controls.Add(Me.lstDatabases)
        Me.Controls.Add(Me.pnlBrowser)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.animSub)
        Me.Controls.Add(Me.animMain)
        Me.Controls.Add(Me.AnimatedLogo1)
        Me.Controls.Add(Me.pctMinimize)
        Me.Controls.Add(Me.pctClose)
        Me.Controls.Add(Me.lblInfo)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SplashScreen"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "WeldaVan CRM"
        CType(Me.pctMinimize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pctClose, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBrowser.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblInfo As Controls.OpacityLabel
    Friend WithEvents pctClose As PictureBox
    Friend WithEvents pctMinimize As PictureBox
    Friend WithEvents ProgressBar1 As Controls.ProgressBar
    Friend WithEvents AnimatedLogo1 As Controls.AnimatedLogo
    Friend WithEvents pnlBrowser As Panel
    Friend WithEvents loginBrowser As Controls.LoginBrowser
    Friend WithEvents animMain As Controls.OpacityLabel
    Friend WithEvents animSub As Controls.OpacityLabel
    Friend WithEvents lstDatabases As Controls.DatabaseListBox
    Friend WithEvents llblRetry As LinkLabel
    Friend WithEvents ToolTip1 As ToolTip
End Class
