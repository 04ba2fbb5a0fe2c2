Namespace CrmCore.UI.Detail
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BreadcrumbHost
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
        Me.pbMore = New System.Windows.Forms.PictureBox()
        CType(Me.pbMore, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pbMore
        '
        Me.pbMore.Dock = System.Windows.Forms.DockStyle.Left
        Me.pbMore.Image = Global.WeldaVan.CrmCore.Resources.Resources.breadcrumb_more
        Me.pbMore.Location = New System.Drawing.Point(0, 0)
        Me.pbMore.Name = "pbMore"
        Me.pbMore.Size = New System.Drawing.Size(19, 18)
        Me.pbMore.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbMore.TabIndex = 0
        Me.pbMore.TabStop = False
        '
        'BreadcrumbHost
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pbMore)
        Me.Name = "BreadcrumbHost"
        Me.Size = New System.Drawing.Size(977, 18)
        CType(Me.pbMore, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pbMore As PictureBox
End Class
End Namespace
