Namespace CrmCore.Integration
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoadedPluginsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LoadedPluginsForm))
        Me.rvPlugins = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.rvEbfs = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.llViewPluginEvents = New WeldaVan.UI.Forms.LinkLabel()
        Me.cbClose = New WeldaVan.UI.Forms.Button()
        Me.SuspendLayout()
        '
        'rvPlugins
        '
        Me.rvPlugins.AllowFullRowSelect = True
        Me.rvPlugins.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rvPlugins.CompatibilityName = Nothing
        Me.rvPlugins.DrillDownEnabled = True
        Me.rvPlugins.FullName = "ReportViewer"
        Me.rvPlugins.Location = New System.Drawing.Point(12, 12)
        Me.rvPlugins.Name = "rvPlugins"
        Me.rvPlugins.Size = New System.Drawing.Size(609, 271)
        Me.rvPlugins.StylesEnabled = True
        Me.rvPlugins.TabIndex = 0
        '
        'rvEbfs
        '
        Me.rvEbfs.AllowFullRowSelect = True
        Me.rvEbfs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rvEbfs.CompatibilityName = Nothing
        Me.rvEbfs.DrillDownEnabled = True
        Me.rvEbfs.FullName = "ReportViewer"
        Me.rvEbfs.Location = New System.Drawing.Point(12, 314)
        Me.rvEbfs.Name = "rvEbfs"
        Me.rvEbfs.Size = New System.Drawing.Size(609, 309)
        Me.rvEbfs.StylesEnabled = True
        Me.rvEbfs.TabIndex = 1
        '
        'llViewPluginEvents
        '
        Me.llViewPluginEvents.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.llViewPluginEvents.AutoSize = True
        Me.llViewPluginEvents.Location = New System.Drawing.Point(517, 286)
        Me.llViewPluginEvents.Name = "llViewPluginEvents"
        Me.llViewPluginEvents.Size = New System.Drawing.Size(104, 13)
        Me.llViewPluginEvents.TabIndex = 2
        Me.llViewPluginEvents.TabStop = True
        Me.llViewPluginEvents.Text = "View Plugin Events"
        '
        'cbClose
        '
        Me.cbClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbClose.CompatibilityName = Nothing
        Me.cbClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cbClose.FullName = "Button1"
        Me.cbClose.Location = New System.Drawing.Point(546, 629)
        Me.cbClose.Name = "cbClose"
        Me.cbClose.Size = New System.Drawing.Size(75, 23)
        Me.cbClose.TabIndex = 3
        Me.cbClose.Text = "Close"
        Me.cbClose.UseVisualStyleBackColor = True
        '
        'LoadedPluginsForm
        '
        Me.AcceptButton = Me.cbClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cbClose
        Me.ClientSize = New System.Drawing.Size(633, 664)
        Me.Controls.Add(Me.cbClose)
        Me.Controls.Add(Me.llViewPluginEvents)
        Me.Controls.Add(Me.rvEbfs)
        Me.Controls.Add(Me.rvPlugins)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "LoadedPluginsForm"
        Me.Text = "Loaded Plugins and EBFs"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rvPlugins As WeldaVan.UI.DataWindow.ReportViewer
    Friend WithEvents rvEbfs As WeldaVan.UI.DataWindow.ReportViewer
    Friend WithEvents llViewPluginEvents As WeldaVan.UI.Forms.LinkLabel
    Friend WithEvents cbClose As WeldaVan.UI.Forms.Button
End Class
End Namespace
