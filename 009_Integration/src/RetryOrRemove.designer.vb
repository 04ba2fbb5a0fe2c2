<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RetryOrRemove
    Inherits WeldaVan.UI.Forms.BaseForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.cbRemove = New System.Windows.Forms.Button()
        Me.cbRetry = New System.Windows.Forms.Button()
        Me.ErrorText = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cbRemove
        '
        Me.cbRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbRemove.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cbRemove.Location = New System.Drawing.Point(265, 63)
        Me.cbRemove.Name = "cbRemove"
        Me.cbRemove.Size = New System.Drawing.Size(75, 23)
        Me.cbRemove.TabIndex = 4
        Me.cbRemove.Text = "Remove"
        Me.cbRemove.UseVisualStyleBackColor = True
        '
        'cbRetry
        '
        Me.cbRetry.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbRetry.Location = New System.Drawing.Point(184, 63)
        Me.cbRetry.Name = "cbRetry"
        Me.cbRetry.Size = New System.Drawing.Size(75, 23)
        Me.cbRetry.TabIndex = 5
        Me.cbRetry.Text = "Retry"
        Me.cbRetry.UseVisualStyleBackColor = True
        '
        'ErrorText
        '
        Me.ErrorText.AutoSize = True
        Me.ErrorText.Location = New System.Drawing.Point(12, 9)
        Me.ErrorText.Name = "ErrorText"
        Me.ErrorText.Size = New System.Drawing.Size(271, 39)
        Me.ErrorText.TabIndex = 6
        Me.ErrorText.Text = "There was an error validating your PAT." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Please r" &
    "etry, or remove the profile and enter a new PAT." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'RetryOrRemove
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(364, 98)
        Me.Controls.Add(Me.ErrorText)
        Me.Controls.Add(Me.cbRetry)
        Me.Controls.Add(Me.cbRemove)
        Me.Name = "RetryOrRemove"
        Me.Text = "Error validating token"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cbRemove As Button
    Friend WithEvents cbRetry As Button
    Friend WithEvents ErrorText As Label
End Class
