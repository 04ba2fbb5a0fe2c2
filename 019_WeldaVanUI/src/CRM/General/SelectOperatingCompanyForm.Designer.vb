Namespace CRM.General
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectOperatingCompanyForm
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
		Me.rvMain = New WeldaVan.UI.DataWindow.ReportViewer()
		Me.cbCancel = New System.Windows.Forms.Button()
		Me.cbOK = New System.Windows.Forms.Button()
		Me.SuspendLayout()
		'
		'rvMain
		'
		Me.rvMain.AllowFullRowSelect = True
		Me.rvMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.rvMain.AutoSize = True
		Me.rvMain.CompatibilityName = Nothing
		Me.rvMain.DrillDownEnabled = True
		Me.rvMain.FullName = "ReportViewer"
		Me.rvMain.Location = New System.Drawing.Point(12, 12)
		Me.rvMain.Name = "rvMain"
		Me.rvMain.Size = New System.Drawing.Size(260, 208)
		Me.rvMain.StylesEnabled = True
		Me.rvMain.TabIndex = 0
		'
		'cbCancel
		'
		Me.cbCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cbCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cbCancel.Location = New System.Drawing.Point(197, 226)
		Me.cbCancel.Name = "cbCancel"
		Me.cbCancel.Size = New System.Drawing.Size(75, 23)
		Me.cbCancel.TabIndex = 1
		Me.cbCancel.Text = "Cancel"
		Me.cbCancel.UseVisualStyleBackColor = True
		'
		'cbOK
		'
		Me.cbOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cbOK.Location = New System.Drawing.Point(116, 226)
		Me.cbOK.Name = "cbOK"
		Me.cbOK.Size = New System.Drawing.Size(75, 23)
		Me.cbOK.TabIndex = 2
		Me.cbOK.Text = "OK"
		Me.cbOK.UseVisualStyleBackColor = True
		'
		'SelectOperatingCompanyForm
		'
		Me.AcceptButton = Me.cbOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.cbCancel
		Me.ClientSize = New System.Drawing.Size(284, 261)
		Me.Controls.Add(Me.cbOK)
		Me.Controls.Add(Me.cbCancel)
		Me.Controls.Add(Me.rvMain)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "SelectOperatingCompanyForm"
		Me.Text = "Select Operating Company"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
    Friend WithEvents rvMain As WeldaVan.UI.DataWindow.ReportViewer
    Friend WithEvents cbCancel As Button
    Friend WithEvents cbOK As Button
End Class
End Namespace
