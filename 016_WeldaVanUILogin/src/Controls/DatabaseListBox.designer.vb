Imports WeldaVan.UI.Login.Controls

Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DatabaseListBox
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
        Me.pnlList = New System.Windows.Forms.Panel()
        Me.CustomScrollBar1 = New CustomScrollBar()
        Me.pnlFooter = New ClickThroughPanel()
        Me.chkRememberSelection = New System.Windows.Forms.CheckBox()
        Me.ClickThroughPanel2 = New ClickThroughPanel()
        Me.lblOffline = New OpacityLabel()
        Me.pnlHeader = New ClickThroughPanel()
        Me.pnlProfileWrapper = New System.Windows.Forms.Panel()
        Me.lblTitle = New OpacityLabel()
        Me.prgSpinner = New ProgressIndicator()
        Me.llblRefresh = New System.Windows.Forms.LinkLabel()
        Me.llblLogout = New System.Windows.Forms.LinkLabel()
        Me.pnlFooter.SuspendLayout()
        Me.ClickThroughPanel2.SuspendLayout()
        Me.pnlHeader.SuspendLayout()
        Me.pnlProfileWrapper.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlList
        '
        Me.pnlList.AutoScroll = True
        Me.pnlList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlList.Location = New System.Drawing.Point(5, 53)
        Me.pnlList.Name = "pnlList"
        Me.pnlList.Size = New System.Drawing.Size(309, 164)
        Me.pnlList.TabIndex = 6
        '
        'CustomScrollBar1
        '
        Me.CustomScrollBar1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CustomScrollBar1.ArrowColor = System.Drawing.Color.FromArgb(CType(CType(1, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(81, Byte), Integer))
        Me.CustomScrollBar1.ArrowImage = My.Resources.Resources.scrollbar_arrowdown
        Me.CustomScrollBar1.BoundTo = Me.pnlList
        Me.CustomScrollBar1.Location = New System.Drawing.Point(297, 53)
        Me.CustomScrollBar1.Name = "CustomScrollBar1"
        Me.CustomScrollBar1.Size = New System.Drawing.Size(17, 164)
        Me.CustomScrollBar1.TabIndex = 9
        Me.CustomScrollBar1.ThumbColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.CustomScrollBar1.TrackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(71, Byte), Integer), CType(CType(104, Byte), Integer))
        '
        'pnlFooter
        '
        Me.pnlFooter.Controls.Add(Me.chkRememberSelection)
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFooter.Location = New System.Drawing.Point(5, 217)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Size = New System.Drawing.Size(309, 27)
        Me.pnlFooter.TabIndex = 6
        '
        'chkRememberSelection
        '
        Me.chkRememberSelection.AutoSize = True
        Me.chkRememberSelection.Checked = True
        Me.chkRememberSelection.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRememberSelection.Location = New System.Drawing.Point(1, 5)
        Me.chkRememberSelection.Name = "chkRememberSelection"
        Me.chkRememberSelection.Size = New System.Drawing.Size(124, 17)
        Me.chkRememberSelection.TabIndex = 0
        Me.chkRememberSelection.Text = "Remember Selection"
        Me.chkRememberSelection.UseVisualStyleBackColor = True
        '
        'ClickThroughPanel2
        '
        Me.ClickThroughPanel2.AutoSize = True
        Me.ClickThroughPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClickThroughPanel2.Controls.Add(Me.lblOffline)
        Me.ClickThroughPanel2.Controls.Add(Me.pnlHeader)
        Me.ClickThroughPanel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.ClickThroughPanel2.Location = New System.Drawing.Point(5, 5)
        Me.ClickThroughPanel2.Name = "ClickThroughPanel2"
        Me.ClickThroughPanel2.Size = New System.Drawing.Size(309, 48)
        Me.ClickThroughPanel2.TabIndex = 5
        '
        'lblOffline
        '
        Me.lblOffline.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblOffline.Font = New System.Drawing.Font("Segoe UI", 10.25!)
        Me.lblOffline.Location = New System.Drawing.Point(0, 27)
        Me.lblOffline.Name = "lblOffline"
        Me.lblOffline.Opacity = 255
        Me.lblOffline.Size = New System.Drawing.Size(309, 21)
        Me.lblOffline.TabIndex = 4
        Me.lblOffline.Text = "Offline"
        Me.lblOffline.Visible = False
        '
        'pnlHeader
        '
        Me.pnlHeader.Controls.Add(Me.pnlProfileWrapper)
        Me.pnlHeader.Controls.Add(Me.prgSpinner)
        Me.pnlHeader.Controls.Add(Me.llblRefresh)
        Me.pnlHeader.Controls.Add(Me.llblLogout)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(309, 27)
        Me.pnlHeader.TabIndex = 7
        '
        'pnlProfileWrapper
        '
        Me.pnlProfileWrapper.AutoSize = True
        Me.pnlProfileWrapper.Controls.Add(Me.lblTitle)
        Me.pnlProfileWrapper.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlProfileWrapper.Location = New System.Drawing.Point(0, 0)
        Me.pnlProfileWrapper.Name = "pnlProfileWrapper"
        Me.pnlProfileWrapper.Size = New System.Drawing.Size(206, 27)
        Me.pnlProfileWrapper.TabIndex = 14
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = False
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 14.25!)
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(20, 0, 3, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Opacity = 255
        Me.lblTitle.Size = New System.Drawing.Size(145, 25)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Select Database"
        Me.lblTitle.Visible = False
        '
        'prgSpinner
        '
        Me.prgSpinner.AutoStart = True
        Me.prgSpinner.CircleColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.prgSpinner.Dock = System.Windows.Forms.DockStyle.Right
        Me.prgSpinner.Location = New System.Drawing.Point(206, 0)
        Me.prgSpinner.MaximumSize = New System.Drawing.Size(16, 0)
        Me.prgSpinner.Name = "prgSpinner"
        Me.prgSpinner.Size = New System.Drawing.Size(16, 27)
        Me.prgSpinner.TabIndex = 13
        Me.prgSpinner.TabStop = False
        Me.prgSpinner.Text = "ProgressIndicator1"
        '
        'llblRefresh
        '
        Me.llblRefresh.ActiveLinkColor = System.Drawing.Color.White
        Me.llblRefresh.DisabledLinkColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.llblRefresh.Dock = System.Windows.Forms.DockStyle.Right
        Me.llblRefresh.LinkColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.llblRefresh.Location = New System.Drawing.Point(222, 0)
        Me.llblRefresh.Name = "llblRefresh"
        Me.llblRefresh.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.llblRefresh.Size = New System.Drawing.Size(47, 27)
        Me.llblRefresh.TabIndex = 12
        Me.llblRefresh.TabStop = True
        Me.llblRefresh.Text = "Refresh"
        Me.llblRefresh.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'llblLogout
        '
        Me.llblLogout.ActiveLinkColor = System.Drawing.Color.White
        Me.llblLogout.Dock = System.Windows.Forms.DockStyle.Right
        Me.llblLogout.LinkColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.llblLogout.Location = New System.Drawing.Point(269, 0)
        Me.llblLogout.Name = "llblLogout"
        Me.llblLogout.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.llblLogout.Size = New System.Drawing.Size(40, 27)
        Me.llblLogout.TabIndex = 5
        Me.llblLogout.TabStop = True
        Me.llblLogout.Text = "Logout"
        Me.llblLogout.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.llblLogout.Visible = False
        '
        'DatabaseListBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(Me.CustomScrollBar1)
        Me.Controls.Add(Me.pnlList)
        Me.Controls.Add(Me.pnlFooter)
        Me.Controls.Add(Me.ClickThroughPanel2)
        Me.Name = "DatabaseListBox"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.Size = New System.Drawing.Size(319, 249)
        Me.pnlFooter.ResumeLayout(False)
        Me.pnlFooter.PerformLayout()
        Me.ClickThroughPanel2.ResumeLayout(False)
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlHeader.PerformLayout()
        Me.pnlProfileWrapper.ResumeLayout(False)
        Me.pnlProfileWrapper.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblTitle As OpacityLabel
    Friend WithEvents llblLogout As System.Windows.Forms.LinkLabel
    Friend WithEvents lblOffline As OpacityLabel
    Friend WithEvents ClickThroughPanel2 As ClickThroughPanel
    Friend WithEvents pnlFooter As ClickThroughPanel
    Friend WithEvents chkRememberSelection As System.Windows.Forms.CheckBox
    Friend WithEvents pnlList As System.Windows.Forms.Panel
    Friend WithEvents pnlHeader As ClickThroughPanel
    Friend WithEvents prgSpinner As ProgressIndicator
    Friend WithEvents llblRefresh As System.Windows.Forms.LinkLabel
    Friend WithEvents CustomScrollBar1 As CustomScrollBar
    Friend WithEvents pnlProfileWrapper As System.Windows.Forms.Panel
End Class
End Namespace
