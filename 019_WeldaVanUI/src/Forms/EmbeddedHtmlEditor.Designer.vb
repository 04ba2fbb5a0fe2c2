Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EmbeddedHtmlEditor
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
		Me.brwEditor = New System.Windows.Forms.WebBrowser()
		Me.SuspendLayout()
		'
		'brwEditor
		'
		Me.brwEditor.AllowNavigation = False
		Me.brwEditor.Dock = System.Windows.Forms.DockStyle.Fill
		Me.brwEditor.Location = New System.Drawing.Point(0, 0)
		Me.brwEditor.MinimumSize = New System.Drawing.Size(20, 20)
		Me.brwEditor.Name = "brwEditor"
		Me.brwEditor.ScriptErrorsSuppressed = True
		Me.brwEditor.ScrollBarsEnabled = False
		Me.brwEditor.Size = New System.Drawing.Size(472, 395)
		Me.brwEditor.TabIndex = 0
		'
		'HtmlEditor
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.brwEditor)
		Me.Name = "HtmlEditor"
		Me.Size = New System.Drawing.Size(472, 395)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents brwEditor As System.Windows.Forms.WebBrowser

End Class
End Namespace
