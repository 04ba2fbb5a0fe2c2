Namespace CrmCore.Integration
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PluginEventsForm
    Inherits WeldaVan.UI.Forms.BaseForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PluginEventsForm))
        Me.rvMain = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.cbClose = New WeldaVan.UI.Forms.Button()
        Me.SuspendLayout()
        '
        'rvMain
        '
        Me.rvMain.AllowFullRowSelect = True
        Me.rvMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rvMain.CompatibilityName = Nothing
        Me.rvMain.DrillDownEnabled = True
        Me.rvMain.FullName = "ReportViewer"
        Me.rvMain.Location = New System.Drawing.Point(12, 12)
        Me.rvMain.Name = "rvMain"
        Me.rvMain.Size = New System.Drawing.Size(680, 430)
        Me.rvMain.StylesEnabled = True
        Me.rvMain.TabIndex = 0
        '
        'cbClose
        '
        Me.cbClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbClose.CompatibilityName = Nothing
        Me.cbClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cbClose.FullName = "Button1"
        Me.cbClose.Location = New System.Drawing.Point(617, 448)
        Me.cbClose.Name = "cbClose"
        Me.cbClose.Size = New System.Drawing.Size(75, 23)
        Me.cbClose.TabIndex = 1
        Me.cbClose.Text = "Close"
        Me.cbClose.UseVisualStyleBackColor = True
        '
        'PluginEventsForm
        '
        Me.AcceptButton = Me.cbClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cbClose
        Me.ClientSize = New System.Drawing.Size(704, 483)
        Me.Controls.Add(Me.cbClose)
        Me.Controls.Add(Me.rvMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "PluginEventsForm"
        Me.Text = "Plugin Events"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rvMain As WeldaVan.UI.DataWindow.ReportViewer
    Friend WithEvents cbClose As WeldaVan.UI.Forms.Button
End Class
End Namespace
