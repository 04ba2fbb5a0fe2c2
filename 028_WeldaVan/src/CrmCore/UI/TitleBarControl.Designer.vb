Namespace CrmCore.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TitleBarControl
    Inherits WeldaVan.UI.CRM.Controls.TitleBarControl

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
        Me.Breadcrumbs = New WeldaVan.CrmCore.UI.Detail.BreadcrumbHost()
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pbIcon.SuspendLayout()
        CType(Me.pbElement,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'Breadcrumbs
        '
        Me.Breadcrumbs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Breadcrumbs.BackColor = System.Drawing.Color.White
        Me.Breadcrumbs.ForeColor = System.Drawing.Color.Black
        Me.Breadcrumbs.Location = New System.Drawing.Point(64, 33)
        Me.Breadcrumbs.Name = "Breadcrumbs"
        Me.Breadcrumbs.Size = New System.Drawing.Size(598, 18)
        Me.Breadcrumbs.TabIndex = 5
        '
        'TitleBarControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Breadcrumbs)
        Me.Name = "TitleBarControl"
        Me.Controls.SetChildIndex(Me.pbIcon, 0)
        Me.Controls.SetChildIndex(Me.lblRecordTitle, 0)
        Me.Controls.SetChildIndex(Me.Breadcrumbs, 0)
        Me.Controls.SetChildIndex(Me.lblSubText, 0)
        CType(Me.pbIcon,System.ComponentModel.ISupportInitialize).EndInit
        Me.pbIcon.ResumeLayout(false)
        CType(Me.pbElement,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub

    Friend WithEvents Breadcrumbs As WeldaVan.CrmCore.UI.Detail.BreadcrumbHost

End Class
End Namespace
