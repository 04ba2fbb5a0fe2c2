Namespace CRM.Search.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvancedSearchReturnToQueryBarControl
    Inherits WeldaVan.UI.Forms.UserControl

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
        Me.lblToggle = New WeldaVan.UI.Forms.Label
        Me.SuspendLayout()
        '
        'lblToggle
        '
        Me.lblToggle.AutoSize = True
        Me.lblToggle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblToggle.Location = New System.Drawing.Point(11, 8)
        Me.lblToggle.Name = "lblToggle"
        Me.lblToggle.Size = New System.Drawing.Size(500, 15)
        Me.lblToggle.TabIndex = 0
        Me.lblToggle.Text = "You are currently viewing the results of your advanced search, click here to refi" & _
            "ne your search."
        '
        'AdvancedSearchReturnToQueryBarControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Controls.Add(Me.lblToggle)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "AdvancedSearchReturnToQueryBarControl"
        Me.Size = New System.Drawing.Size(972, 31)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblToggle As WeldaVan.UI.Forms.Label

End Class
End Namespace
