Namespace CRM.Search.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportWithArgsSearchTypeControl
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
        Me.scMain = New System.Windows.Forms.SplitContainer()
        Me.rvArguments = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.rvResults = New WeldaVan.UI.DataWindow.ReportViewer()
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scMain.Panel1.SuspendLayout()
        Me.scMain.Panel2.SuspendLayout()
        Me.scMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'scMain
        '
        Me.scMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.scMain.Location = New System.Drawing.Point(0, 0)
        Me.scMain.Name = "scMain"
        Me.scMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'scMain.Panel1
        '
        Me.scMain.Panel1.Controls.Add(Me.rvArguments)
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.Controls.Add(Me.rvResults)
        Me.scMain.Size = New System.Drawing.Size(824, 283)
        Me.scMain.SplitterDistance = 103
        Me.scMain.TabIndex = 0
        '
        'rvArguments
        '
        Me.rvArguments.AllowFullRowSelect = True
        Me.rvArguments.CompatibilityName = Nothing
        Me.rvArguments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rvArguments.DrillDownEnabled = False
        Me.rvArguments.FullName = "ReportViewer"
        Me.rvArguments.Location = New System.Drawing.Point(0, 0)
        Me.rvArguments.Name = "rvArguments"
        Me.rvArguments.Size = New System.Drawing.Size(824, 103)
        Me.rvArguments.StylesEnabled = True
        Me.rvArguments.TabIndex = 0
        '
        'rvResults
        '
        Me.rvResults.AllowFullRowSelect = True
        Me.rvResults.CompatibilityName = Nothing
        Me.rvResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rvResults.DrillDownEnabled = True
        Me.rvResults.FullName = "ReportViewer"
        Me.rvResults.Location = New System.Drawing.Point(0, 0)
        Me.rvResults.Name = "rvResults"
        Me.rvResults.Size = New System.Drawing.Size(824, 176)
        Me.rvResults.StylesEnabled = True
        Me.rvResults.TabIndex = 0
        '
        'ReportWithArgsSearchTypeControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.scMain)
        Me.Name = "ReportWithArgsSearchTypeControl"
        Me.scMain.Panel1.ResumeLayout(false)
        Me.scMain.Panel2.ResumeLayout(false)
        CType(Me.scMain,System.ComponentModel.ISupportInitialize).EndInit
        Me.scMain.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents scMain As System.Windows.Forms.SplitContainer
    Friend WithEvents rvArguments As WeldaVan.UI.DataWindow.ReportViewer
    Friend WithEvents rvResults As WeldaVan.UI.DataWindow.ReportViewer

End Class
End Namespace
