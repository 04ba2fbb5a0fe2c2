<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImportItemSettingsControl
    Inherits WeldaVan.Integration.IntegrationItemSettingsControl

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
        Me.components = New System.ComponentModel.Container()
        Me.cbAdvancedSettings = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'cbAdvancedSettings
        '
        Me.cbAdvancedSettings.AutoSize = True
        Me.cbAdvancedSettings.Location = New System.Drawing.Point(65, 4)
        Me.cbAdvancedSettings.Name = "cbAdvancedSettings"
        Me.cbAdvancedSettings.Size = New System.Drawing.Size(97, 13)
        Me.cbAdvancedSettings.TabIndex = 1
        Me.cbAdvancedSettings.TabStop = True
        Me.cbAdvancedSettings.Text = "Advanced Settings"
        '
        'ImportItemSettingsControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cbAdvancedSettings)
        Me.Name = "ImportItemSettingsControl"
        Me.Controls.SetChildIndex(Me.cbAdvancedSettings, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents cbAdvancedSettings As System.Windows.Forms.LinkLabel
End Class
