Namespace CRM.Detail
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DetailTabPageTextControl
    Inherits WeldaVan.UI.CRM.Detail.DetailTabPageControl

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
        Me.txtMain = New WeldaVan.UI.Forms.TextBox()
        Me.SuspendLayout()
        '
        'txtMain
        '
        Me.txtMain.CompatibilityName = Nothing
        Me.txtMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMain.FullName = "TextBox1"
        Me.txtMain.Location = New System.Drawing.Point(0, 0)
        Me.txtMain.Multiline = True
        Me.txtMain.Name = "txtMain"
        Me.txtMain.Size = New System.Drawing.Size(694, 190)
        Me.txtMain.TabIndex = 0
        '
        'DetailTabPageTextControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtMain)
        Me.Name = "DetailTabPageTextControl"
        Me.Size = New System.Drawing.Size(694, 190)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtMain As WeldaVan.UI.Forms.TextBox

End Class
End Namespace
