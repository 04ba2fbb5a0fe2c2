Namespace CRM.General
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InfobaseSearchDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(InfobaseSearchDialog))
        Me.InfobaseSearchControl = New WeldaVan.UI.CRM.General.InfobaseSearchControl()
        Me.SuspendLayout()
        '
        'InfobaseSearchControl
        '
        Me.InfobaseSearchControl.BackColor = System.Drawing.Color.White
        Me.InfobaseSearchControl.CompatibilityName = Nothing
        Me.InfobaseSearchControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InfobaseSearchControl.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InfobaseSearchControl.FullName = "InfobaseSearchControl"
        Me.InfobaseSearchControl.IsBaseControl = False
        Me.InfobaseSearchControl.Location = New System.Drawing.Point(0, 0)
        Me.InfobaseSearchControl.Name = "InfobaseSearchControl"
        Me.InfobaseSearchControl.ProbNo = -1
        Me.InfobaseSearchControl.SearchText = Nothing
        Me.InfobaseSearchControl.SearchType = Nothing
        Me.InfobaseSearchControl.Size = New System.Drawing.Size(793, 543)
        Me.InfobaseSearchControl.TabIndex = 0
        '
        'InfobaseSearchDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(793, 543)
        Me.Controls.Add(Me.InfobaseSearchControl)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "InfobaseSearchDialog"
        Me.Text = "Infobase Search"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents InfobaseSearchControl As WeldaVan.UI.CRM.General.InfobaseSearchControl
End Class
End Namespace
