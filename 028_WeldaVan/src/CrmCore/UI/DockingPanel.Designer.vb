Namespace CrmCore.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DockingPanel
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DockingPanel))
        Me.pnlContainer = New System.Windows.Forms.Panel()
        Me.lblTitle = New WeldaVan.CrmCore.UI.TransparentLabel()
        Me.rlBackground = New WeldaVan.CrmCore.UI.TransparentRadLabel()
        Me.pnlBorder = New WeldaVan.CrmCore.UI.TransparentPanel()
        Me.pbPin = New System.Windows.Forms.PictureBox()
        Me.pbClose = New System.Windows.Forms.PictureBox()
        CType(Me.rlBackground, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbPin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbClose, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlContainer
        '
        Me.pnlContainer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlContainer.Location = New System.Drawing.Point(15, 52)
        Me.pnlContainer.Name = "pnlContainer"
        Me.pnlContainer.Size = New System.Drawing.Size(190, 333)
        Me.pnlContainer.TabIndex = 6
        '
        'lblTitle
        '
        Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.AutoSize = True
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI Light", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblTitle.Location = New System.Drawing.Point(10, 14)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(101, 30)
        Me.lblTitle.TabIndex = 4
        Me.lblTitle.Text = "Panel Title"
        '
        'rlBackground
        '
        Me.rlBackground.AutoSize = False
        Me.rlBackground.BackColor = System.Drawing.Color.White
        Me.rlBackground.Controls.Add(Me.pnlBorder)
        Me.rlBackground.Controls.Add(Me.pbPin)
        Me.rlBackground.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rlBackground.Location = New System.Drawing.Point(0, 0)
        Me.rlBackground.MinimumSize = New System.Drawing.Size(50, 50)
        Me.rlBackground.Name = "rlBackground"
        '
        '
        '
        Me.rlBackground.RootElement.AccessibleDescription = Nothing
        Me.rlBackground.RootElement.AccessibleName = Nothing
        Me.rlBackground.RootElement.ControlBounds = New System.Drawing.Rectangle(0, 0, 100, 50)
        Me.rlBackground.RootElement.MinSize = New System.Drawing.Size(50, 50)
        Me.rlBackground.Size = New System.Drawing.Size(220, 400)
        Me.rlBackground.TabIndex = 8
        '
        'pnlBorder
        '
        Me.pnlBorder.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(217, Byte), Integer))
        Me.pnlBorder.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlBorder.Location = New System.Drawing.Point(219, 0)
        Me.pnlBorder.Name = "pnlBorder"
        Me.pnlBorder.Size = New System.Drawing.Size(1, 400)
        Me.pnlBorder.TabIndex = 8
        '
        'pbPin
        '
        Me.pbPin.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbPin.Image = Global.WeldaVan.CrmCore.Resources.Resources.window_unpin
        Me.pbPin.Location = New System.Drawing.Point(143, 14)
        Me.pbPin.Name = "pbPin"
        Me.pbPin.Size = New System.Drawing.Size(28, 28)
        Me.pbPin.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbPin.TabIndex = 7
        Me.pbPin.TabStop = False
        '
        'pbClose
        '
        Me.pbClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbClose.Image = CType(resources.GetObject("pbClose.Image"), System.Drawing.Image)
        Me.pbClose.Location = New System.Drawing.Point(177, 14)
        Me.pbClose.Name = "pbClose"
        Me.pbClose.Size = New System.Drawing.Size(28, 28)
        Me.pbClose.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbClose.TabIndex = 5
        Me.pbClose.TabStop = False
        '
        'DockingPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.pnlContainer)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.pbClose)
        Me.Controls.Add(Me.rlBackground)
        Me.Name = "DockingPanel"
        Me.Size = New System.Drawing.Size(220, 400)
        CType(Me.rlBackground, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbPin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbClose, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pbPin As System.Windows.Forms.PictureBox
    Friend WithEvents pnlContainer As System.Windows.Forms.Panel
    Friend WithEvents pbClose As System.Windows.Forms.PictureBox
    Friend WithEvents lblTitle As TransparentLabel
    Friend WithEvents pnlBorder As TransparentPanel
    Private WithEvents rlBackground As TransparentRadLabel
End Class
End Namespace
