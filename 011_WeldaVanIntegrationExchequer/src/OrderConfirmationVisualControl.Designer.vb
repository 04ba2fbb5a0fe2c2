<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OrderConfirmationVisualControl
  Inherits IntegrationItemControl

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
    Me.lblMessage = New WeldaVan.UI.Forms.Label()
    Me.SuspendLayout()
    '
    'lblMessage
    '
    Me.lblMessage.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.lblMessage.AutoSize = True
    Me.lblMessage.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblMessage.Location = New System.Drawing.Point(169, 65)
    Me.lblMessage.Name = "lblMessage"
    Me.lblMessage.Size = New System.Drawing.Size(222, 21)
    Me.lblMessage.TabIndex = 0
    Me.lblMessage.Text = "Exchequer Order Confirmation"
    '
    'OrderConfirmationVisualControl
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.lblMessage)
    Me.Name = "OrderConfirmationVisualControl"
    Me.Size = New System.Drawing.Size(561, 150)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

  Friend WithEvents lblMessage As WeldaVan.UI.Forms.Label
End Class
