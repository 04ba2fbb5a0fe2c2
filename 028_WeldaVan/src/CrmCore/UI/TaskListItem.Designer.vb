Namespace CrmCore.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskListItem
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
        Me.lblDescription = New WeldaVan.CrmCore.UI.TransparentLabel()
        Me.lblContact = New WeldaVan.CrmCore.UI.TransparentLabel()
        Me.pbIcon = New WeldaVan.CrmCore.UI.TransparentPictureBox()
        Me.pnlHighlight = New WeldaVan.CrmCore.UI.TransparentPanel()
        Me.lblDate = New WeldaVan.CrmCore.UI.TransparentLabel()
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescription.AutoEllipsis = True
        Me.lblDescription.Font = New System.Drawing.Font("Segoe UI", 9.25!)
        Me.lblDescription.Location = New System.Drawing.Point(50, 3)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(207, 17)
        Me.lblDescription.TabIndex = 4
        Me.lblDescription.Text = "Description"
        Me.lblDescription.UseMnemonic = False
        '
        'lblContact
        '
        Me.lblContact.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblContact.AutoEllipsis = True
        Me.lblContact.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblContact.ForeColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.lblContact.Location = New System.Drawing.Point(110, 19)
        Me.lblContact.Name = "lblContact"
        Me.lblContact.Size = New System.Drawing.Size(147, 13)
        Me.lblContact.TabIndex = 3
        Me.lblContact.UseMnemonic = False
        '
        'pbIcon
        '
        Me.pbIcon.Location = New System.Drawing.Point(12, 1)
        Me.pbIcon.Name = "pbIcon"
        Me.pbIcon.Size = New System.Drawing.Size(32, 32)
        Me.pbIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbIcon.TabIndex = 1
        Me.pbIcon.TabStop = False
        '
        'pnlHighlight
        '
        Me.pnlHighlight.BackColor = System.Drawing.Color.PaleGreen
        Me.pnlHighlight.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlHighlight.Location = New System.Drawing.Point(0, 2)
        Me.pnlHighlight.Name = "pnlHighlight"
        Me.pnlHighlight.Size = New System.Drawing.Size(4, 31)
        Me.pnlHighlight.TabIndex = 0
        '
        'lblDate
        '
        Me.lblDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDate.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDate.ForeColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.lblDate.Location = New System.Drawing.Point(50, 19)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(59, 12)
        Me.lblDate.TabIndex = 5
        Me.lblDate.Text = "1/2/2014"
        Me.lblDate.UseMnemonic = False
        '
        'TaskListItem
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.lblContact)
        Me.Controls.Add(Me.pbIcon)
        Me.Controls.Add(Me.pnlHighlight)
        Me.Controls.Add(Me.lblDate)
        Me.Name = "TaskListItem"
        Me.Padding = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.Size = New System.Drawing.Size(260, 35)
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlHighlight As TransparentPanel
    Friend WithEvents pbIcon As TransparentPictureBox
    Friend WithEvents lblContact As TransparentLabel
    Friend WithEvents lblDescription As TransparentLabel
    Friend WithEvents lblDate As TransparentLabel

End Class
End Namespace
