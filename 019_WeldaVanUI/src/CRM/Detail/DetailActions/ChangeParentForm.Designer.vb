Namespace CRM.Detail.DetailActions
	<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
	Partial Class ChangeParentForm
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
            Me.cbCancel = New WeldaVan.UI.Forms.Button()
            Me.lblInstructions = New WeldaVan.UI.Forms.Label()
            Me.SuspendLayout()
            '
            'cbCancel
            '
            Me.cbCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.cbCancel.CompatibilityName = Nothing
            Me.cbCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.cbCancel.FullName = "Button1"
            Me.cbCancel.Location = New System.Drawing.Point(208, 44)
            Me.cbCancel.Name = "cbCancel"
            Me.cbCancel.Size = New System.Drawing.Size(75, 23)
            Me.cbCancel.TabIndex = 0
            Me.cbCancel.Text = "Cancel"
            Me.cbCancel.UseVisualStyleBackColor = True
            '
            'lblInstructions
            '
            Me.lblInstructions.AutoSize = True
            Me.lblInstructions.Location = New System.Drawing.Point(12, 9)
            Me.lblInstructions.Name = "lblInstructions"
            Me.lblInstructions.Size = New System.Drawing.Size(270, 13)
            Me.lblInstructions.TabIndex = 2
            Me.lblInstructions.Text = "Select the record to move this [OBJECT_TYPE] under."
            '
            'ChangeParentForm
            '
            Me.AcceptButton = Me.cbCancel
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.CancelButton = Me.cbCancel
            Me.ClientSize = New System.Drawing.Size(295, 79)
            Me.Controls.Add(Me.lblInstructions)
            Me.Controls.Add(Me.cbCancel)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "ChangeParentForm"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Change Parent"
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents cbCancel As UI.Forms.Button
        Friend WithEvents lblInstructions As UI.Forms.Label
    End Class
End Namespace
