Namespace CrmCore.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UserInfoPopup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UserInfoPopup))
        Me.pbUserImage = New System.Windows.Forms.PictureBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.pnlBorderLeft = New System.Windows.Forms.Panel()
        Me.pnlBorderRight = New System.Windows.Forms.Panel()
        Me.pnlBorderBottom = New System.Windows.Forms.Panel()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.pnlAboutMe = New System.Windows.Forms.Panel()
        Me.lblAboutMe = New System.Windows.Forms.LinkLabel()
        Me.pnlHr2 = New System.Windows.Forms.Panel()
        Me.pnlHr3 = New System.Windows.Forms.Panel()
        Me.pnlAccountSettings = New System.Windows.Forms.Panel()
        Me.lblAccountSettings = New System.Windows.Forms.LinkLabel()
        Me.pnlSwitch = New System.Windows.Forms.Panel()
        Me.lblLogOut = New System.Windows.Forms.LinkLabel()
        Me.pnlMy365 = New System.Windows.Forms.Panel()
        Me.lblMy365 = New System.Windows.Forms.LinkLabel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.llblMyRecord = New System.Windows.Forms.LinkLabel()
        Me.pnlBorderTop = New System.Windows.Forms.Panel()
        CType(Me.pbUserImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeader.SuspendLayout()
        Me.pnlAboutMe.SuspendLayout()
        Me.pnlAccountSettings.SuspendLayout()
        Me.pnlSwitch.SuspendLayout()
        Me.pnlMy365.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'pbUserImage
        '
        Me.pbUserImage.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pbUserImage.ImageLocation = ""
        Me.pbUserImage.Location = New System.Drawing.Point(12, 9)
        Me.pbUserImage.Name = "pbUserImage"
        Me.pbUserImage.Size = New System.Drawing.Size(72, 72)
        Me.pbUserImage.TabIndex = 0
        Me.pbUserImage.TabStop = False
        '
        'lblTitle
        '
        Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.25!)
        Me.lblTitle.Location = New System.Drawing.Point(88, 8)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(312, 37)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Text = "User Name"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEmail
        '
        Me.lblEmail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEmail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblEmail.Location = New System.Drawing.Point(91, 52)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(301, 32)
        Me.lblEmail.TabIndex = 2
        Me.lblEmail.Text = "Email"
        '
        'pnlBorderLeft
        '
        Me.pnlBorderLeft.BackColor = System.Drawing.Color.FromArgb(CType(CType(198, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.pnlBorderLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlBorderLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlBorderLeft.Name = "pnlBorderLeft"
        Me.pnlBorderLeft.Size = New System.Drawing.Size(1, 259)
        Me.pnlBorderLeft.TabIndex = 3
        '
        'pnlBorderRight
        '
        Me.pnlBorderRight.BackColor = System.Drawing.Color.FromArgb(CType(CType(198, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.pnlBorderRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlBorderRight.Location = New System.Drawing.Point(405, 0)
        Me.pnlBorderRight.Name = "pnlBorderRight"
        Me.pnlBorderRight.Size = New System.Drawing.Size(1, 259)
        Me.pnlBorderRight.TabIndex = 4
        '
        'pnlBorderBottom
        '
        Me.pnlBorderBottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(198, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.pnlBorderBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBorderBottom.Location = New System.Drawing.Point(1, 258)
        Me.pnlBorderBottom.Name = "pnlBorderBottom"
        Me.pnlBorderBottom.Size = New System.Drawing.Size(404, 1)
        Me.pnlBorderBottom.TabIndex = 5
        '
        'pnlHeader
        '
        Me.pnlHeader.Controls.Add(Me.pbUserImage)
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        Me.pnlHeader.Controls.Add(Me.lblEmail)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(1, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(404, 90)
        Me.pnlHeader.TabIndex = 11
        '
        'pnlAboutMe
        '
        Me.pnlAboutMe.Controls.Add(Me.lblAboutMe)
        Me.pnlAboutMe.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlAboutMe.Location = New System.Drawing.Point(1, 127)
        Me.pnlAboutMe.Name = "pnlAboutMe"
        Me.pnlAboutMe.Size = New System.Drawing.Size(404, 30)
        Me.pnlAboutMe.TabIndex = 12
        '
        'lblAboutMe
        '
        Me.lblAboutMe.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblAboutMe.AutoSize = True
        Me.lblAboutMe.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lblAboutMe.LinkColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblAboutMe.Location = New System.Drawing.Point(14, 11)
        Me.lblAboutMe.Name = "lblAboutMe"
        Me.lblAboutMe.Size = New System.Drawing.Size(52, 13)
        Me.lblAboutMe.TabIndex = 11
        Me.lblAboutMe.TabStop = True
        Me.lblAboutMe.Text = "About me"
        '
        'pnlHr2
        '
        Me.pnlHr2.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.pnlHr2.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHr2.Location = New System.Drawing.Point(1, 221)
        Me.pnlHr2.Name = "pnlHr2"
        Me.pnlHr2.Size = New System.Drawing.Size(404, 1)
        Me.pnlHr2.TabIndex = 8
        '
        'pnlHr3
        '
        Me.pnlHr3.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.pnlHr3.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHr3.Location = New System.Drawing.Point(1, 187)
        Me.pnlHr3.Name = "pnlHr3"
        Me.pnlHr3.Size = New System.Drawing.Size(404, 1)
        Me.pnlHr3.TabIndex = 9
        '
        'pnlAccountSettings
        '
        Me.pnlAccountSettings.Controls.Add(Me.lblAccountSettings)
        Me.pnlAccountSettings.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlAccountSettings.Location = New System.Drawing.Point(1, 157)
        Me.pnlAccountSettings.Name = "pnlAccountSettings"
        Me.pnlAccountSettings.Size = New System.Drawing.Size(404, 30)
        Me.pnlAccountSettings.TabIndex = 13
        '
        'lblAccountSettings
        '
        Me.lblAccountSettings.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblAccountSettings.AutoSize = True
        Me.lblAccountSettings.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lblAccountSettings.LinkColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblAccountSettings.Location = New System.Drawing.Point(14, 7)
        Me.lblAccountSettings.Name = "lblAccountSettings"
        Me.lblAccountSettings.Size = New System.Drawing.Size(86, 13)
        Me.lblAccountSettings.TabIndex = 11
        Me.lblAccountSettings.TabStop = True
        Me.lblAccountSettings.Text = "Account settings"
        '
        'pnlSwitch
        '
        Me.pnlSwitch.Controls.Add(Me.lblLogOut)
        Me.pnlSwitch.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlSwitch.Location = New System.Drawing.Point(1, 222)
        Me.pnlSwitch.Name = "pnlSwitch"
        Me.pnlSwitch.Size = New System.Drawing.Size(404, 35)
        Me.pnlSwitch.TabIndex = 14
        '
        'lblLogOut
        '
        Me.lblLogOut.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblLogOut.AutoSize = True
        Me.lblLogOut.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lblLogOut.LinkColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblLogOut.Location = New System.Drawing.Point(14, 11)
        Me.lblLogOut.Name = "lblLogOut"
        Me.lblLogOut.Size = New System.Drawing.Size(45, 13)
        Me.lblLogOut.TabIndex = 11
        Me.lblLogOut.TabStop = True
        Me.lblLogOut.Text = "Log Out"
        '
        'pnlMy365
        '
        Me.pnlMy365.Controls.Add(Me.lblMy365)
        Me.pnlMy365.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMy365.Location = New System.Drawing.Point(1, 188)
        Me.pnlMy365.Name = "pnlMy365"
        Me.pnlMy365.Size = New System.Drawing.Size(404, 33)
        Me.pnlMy365.TabIndex = 15
        '
        'lblMy365
        '
        Me.lblMy365.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblMy365.AutoSize = True
        Me.lblMy365.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lblMy365.LinkColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblMy365.Location = New System.Drawing.Point(14, 10)
        Me.lblMy365.Name = "lblMy365"
        Me.lblMy365.Size = New System.Drawing.Size(72, 13)
        Me.lblMy365.TabIndex = 11
        Me.lblMy365.TabStop = True
        Me.lblMy365.Text = "My 365 Portal"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(1, 90)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(404, 1)
        Me.Panel1.TabIndex = 16
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.llblMyRecord)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(1, 91)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(404, 35)
        Me.Panel2.TabIndex = 17
        '
        'llblMyRecord
        '
        Me.llblMyRecord.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.llblMyRecord.AutoSize = True
        Me.llblMyRecord.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llblMyRecord.LinkColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.llblMyRecord.Location = New System.Drawing.Point(14, 11)
        Me.llblMyRecord.Name = "llblMyRecord"
        Me.llblMyRecord.Size = New System.Drawing.Size(81, 13)
        Me.llblMyRecord.TabIndex = 11
        Me.llblMyRecord.TabStop = True
        Me.llblMyRecord.Text = "My CRM record"
        '
        'pnlBorderTop
        '
        Me.pnlBorderTop.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.pnlBorderTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlBorderTop.Location = New System.Drawing.Point(1, 126)
        Me.pnlBorderTop.Name = "pnlBorderTop"
        Me.pnlBorderTop.Size = New System.Drawing.Size(404, 1)
        Me.pnlBorderTop.TabIndex = 6
        '
        'UserInfoPopup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(406, 259)
        Me.Controls.Add(Me.pnlSwitch)
        Me.Controls.Add(Me.pnlHr2)
        Me.Controls.Add(Me.pnlBorderBottom)
        Me.Controls.Add(Me.pnlMy365)
        Me.Controls.Add(Me.pnlHr3)
        Me.Controls.Add(Me.pnlAccountSettings)
        Me.Controls.Add(Me.pnlAboutMe)
        Me.Controls.Add(Me.pnlBorderTop)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnlHeader)
        Me.Controls.Add(Me.pnlBorderRight)
        Me.Controls.Add(Me.pnlBorderLeft)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(244, 0)
        Me.Name = "UserInfoPopup"
        CType(Me.pbUserImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlAboutMe.ResumeLayout(False)
        Me.pnlAboutMe.PerformLayout()
        Me.pnlAccountSettings.ResumeLayout(False)
        Me.pnlAccountSettings.PerformLayout()
        Me.pnlSwitch.ResumeLayout(False)
        Me.pnlSwitch.PerformLayout()
        Me.pnlMy365.ResumeLayout(False)
        Me.pnlMy365.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pbUserImage As System.Windows.Forms.PictureBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents pnlBorderLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlBorderRight As System.Windows.Forms.Panel
    Friend WithEvents pnlBorderBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents pnlAboutMe As System.Windows.Forms.Panel
    Friend WithEvents lblAboutMe As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlHr2 As System.Windows.Forms.Panel
    Friend WithEvents pnlHr3 As System.Windows.Forms.Panel
    Friend WithEvents pnlAccountSettings As System.Windows.Forms.Panel
    Friend WithEvents lblAccountSettings As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlSwitch As System.Windows.Forms.Panel
    Friend WithEvents lblLogOut As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlMy365 As System.Windows.Forms.Panel
    Friend WithEvents lblMy365 As System.Windows.Forms.LinkLabel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents llblMyRecord As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlBorderTop As System.Windows.Forms.Panel
End Class
End Namespace
