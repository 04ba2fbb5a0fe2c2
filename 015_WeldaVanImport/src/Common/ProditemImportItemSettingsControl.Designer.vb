Namespace Common
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProditemImportItemSettingsControl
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
        Me.txtDedupeReport = New System.Windows.Forms.TextBox()
        Me.lblDedupeReport = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'txtDedupeReport
        '
        Me.txtDedupeReport.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDedupeReport.Location = New System.Drawing.Point(443, 1)
        Me.txtDedupeReport.Name = "txtDedupeReport"
        Me.txtDedupeReport.Size = New System.Drawing.Size(241, 20)
        Me.txtDedupeReport.TabIndex = 1
        '
        'lblDedupeReport
        '
        Me.lblDedupeReport.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDedupeReport.AutoSize = True
        Me.lblDedupeReport.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDedupeReport.Location = New System.Drawing.Point(357, 4)
        Me.lblDedupeReport.Name = "lblDedupeReport"
        Me.lblDedupeReport.Size = New System.Drawing.Size(80, 13)
        Me.lblDedupeReport.TabIndex = 2
        Me.lblDedupeReport.Text = "Dedupe Report"
        '
        'ProditemImportItemSettingsControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtDedupeReport)
        Me.Controls.Add(Me.lblDedupeReport)
        Me.Name = "ProditemImportItemSettingsControl"
        Me.Controls.SetChildIndex(Me.lblDedupeReport, 0)
        Me.Controls.SetChildIndex(Me.txtDedupeReport, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtDedupeReport As System.Windows.Forms.TextBox
    Friend WithEvents lblDedupeReport As System.Windows.Forms.Label
End Class
End Namespace
