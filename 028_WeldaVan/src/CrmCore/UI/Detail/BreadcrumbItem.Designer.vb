Namespace CrmCore.UI.Detail
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BreadcrumbItem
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
        Me.lblText = New WeldaVan.CrmCore.UI.TransparentLabel
        Me.pbArrow = New System.Windows.Forms.PictureBox
        Me.pbIcon = New WeldaVan.CrmCore.InterpolatedPictureBox
        CType(Me.pbArrow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblText
        '
        Me.lblText.AutoSize = True
        Me.lblText.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblText.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblText.ForeColor = System.Drawing.Color.DimGray
        Me.lblText.Location = New System.Drawing.Point(18, 0)
        Me.lblText.MaximumSize = New System.Drawing.Size(0, 18)
        Me.lblText.MinimumSize = New System.Drawing.Size(0, 18)
        Me.lblText.Name = "lblText"
        Me.lblText.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.lblText.Size = New System.Drawing.Size(100, 18)
        Me.lblText.TabIndex = 1
        Me.lblText.Text = "Record Title Here"
        Me.lblText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblText.UseMnemonic = False
        '
        'pbArrow
        '
        Me.pbArrow.Dock = System.Windows.Forms.DockStyle.Right
        Me.pbArrow.Image = Global.WeldaVan.CrmCore.Resources.Resources.beadcrumb_arrow_down
        Me.pbArrow.Location = New System.Drawing.Point(118, 0)
        Me.pbArrow.Name = "pbArrow"
        Me.pbArrow.Size = New System.Drawing.Size(10, 18)
        Me.pbArrow.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbArrow.TabIndex = 2
        Me.pbArrow.TabStop = False
        '
        'pbIcon
        '
        Me.pbIcon.Dock = System.Windows.Forms.DockStyle.Left
        Me.pbIcon.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor
        Me.pbIcon.Location = New System.Drawing.Point(3, 0)
        Me.pbIcon.Name = "pbIcon"
        Me.pbIcon.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality
        Me.pbIcon.Size = New System.Drawing.Size(15, 18)
        Me.pbIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbIcon.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.None
        Me.pbIcon.TabIndex = 0
        Me.pbIcon.TabStop = False
        '
        'BreadcrumbItem
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.pbArrow)
        Me.Controls.Add(Me.lblText)
        Me.Controls.Add(Me.pbIcon)
        Me.MinimumSize = New System.Drawing.Size(0, 18)
        Me.Name = "BreadcrumbItem"
        Me.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.Size = New System.Drawing.Size(128, 18)
        CType(Me.pbArrow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pbIcon As WeldaVan.CrmCore.InterpolatedPictureBox
    Friend WithEvents lblText As WeldaVan.CrmCore.UI.TransparentLabel
    Friend WithEvents pbArrow As System.Windows.Forms.PictureBox

End Class
End Namespace
