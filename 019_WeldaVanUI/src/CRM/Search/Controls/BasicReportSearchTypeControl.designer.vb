Namespace CRM.Search.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BasicReportSearchTypeControl
    Inherits WeldaVan.UI.CRM.Search.Controls.SearchTypeControl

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
        Me.rvResults = New UI.DataWindow.ReportViewer()
        Me.SuspendLayout()
        '
        'rvMain
        '
        Me.rvResults.AllowFullRowSelect = True
        Me.rvResults.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.rvResults.DrillDownEnabled = True
        Me.rvResults.Location = New System.Drawing.Point(3, 3)
        Me.rvResults.Name = "rvMain"
        Me.rvResults.Size = New System.Drawing.Size(821, 277)
        Me.rvResults.StylesEnabled = True
        Me.rvResults.TabIndex = 0
        '
        'BasicReportSearchTypeControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.rvResults)
        Me.Name = "BasicReportSearchTypeControl"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents rvResults As UI.DataWindow.ReportViewer
End Class
End Namespace
