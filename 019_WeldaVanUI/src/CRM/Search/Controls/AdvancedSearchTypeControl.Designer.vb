Namespace CRM.Search.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvancedSearchTypeControl
    Inherits SearchTypeControl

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
        Me.scMain = New System.Windows.Forms.SplitContainer
        Me.AdvancedSearchReturnToQueryBarControl1 = New WeldaVan.UI.CRM.Search.Controls.AdvancedSearchReturnToQueryBarControl
        Me.rvResults = New WeldaVan.UI.DataWindow.ReportViewer
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scMain.Panel1.SuspendLayout()
        Me.scMain.Panel2.SuspendLayout()
        Me.scMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'scMain
        '
        Me.scMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scMain.Location = New System.Drawing.Point(0, 0)
        Me.scMain.Name = "scMain"
        Me.scMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'scMain.Panel1
        '
        Me.scMain.Panel1.Controls.Add(Me.AdvancedSearchReturnToQueryBarControl1)
        Me.scMain.Panel1MinSize = 31
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.Controls.Add(Me.rvResults)
        Me.scMain.Size = New System.Drawing.Size(974, 545)
        Me.scMain.SplitterDistance = 31
        Me.scMain.TabIndex = 0
        '
        'AdvancedSearchReturnToQueryBarControl1
        '
        Me.AdvancedSearchReturnToQueryBarControl1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.AdvancedSearchReturnToQueryBarControl1.CompatibilityName = Nothing
        Me.AdvancedSearchReturnToQueryBarControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AdvancedSearchReturnToQueryBarControl1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AdvancedSearchReturnToQueryBarControl1.FullName = "AdvancedSearchReturnToQueryBarControl"
        Me.AdvancedSearchReturnToQueryBarControl1.IsBaseControl = False
        Me.AdvancedSearchReturnToQueryBarControl1.Location = New System.Drawing.Point(0, 0)
        Me.AdvancedSearchReturnToQueryBarControl1.Name = "AdvancedSearchReturnToQueryBarControl1"
        Me.AdvancedSearchReturnToQueryBarControl1.Size = New System.Drawing.Size(974, 31)
        Me.AdvancedSearchReturnToQueryBarControl1.TabIndex = 0
        '
        'rvResults
        '
        Me.rvResults.AllowFullRowSelect = True
        Me.rvResults.CompatibilityName = Nothing
        Me.rvResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rvResults.DrillDownEnabled = False
        Me.rvResults.FullName = "ReportViewer"
        Me.rvResults.Location = New System.Drawing.Point(0, 0)
        Me.rvResults.Name = "rvResults"
        Me.rvResults.Size = New System.Drawing.Size(974, 510)
        Me.rvResults.StylesEnabled = True
        Me.rvResults.TabIndex = 0
        '
        'AdvancedSearchTypeControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.scMain)
        Me.Name = "AdvancedSearchTypeControl"
        Me.Size = New System.Drawing.Size(974, 545)
        Me.scMain.Panel1.ResumeLayout(False)
        Me.scMain.Panel2.ResumeLayout(False)
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents scMain As System.Windows.Forms.SplitContainer
    Friend WithEvents AdvancedSearchReturnToQueryBarControl1 As AdvancedSearchReturnToQueryBarControl
    Friend WithEvents rvResults As UI.DataWindow.ReportViewer

End Class
End Namespace
