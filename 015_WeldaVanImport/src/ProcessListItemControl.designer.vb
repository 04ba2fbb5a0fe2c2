<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProcessListItemControl
    Inherits WeldaVan.Integration.IntegrationItemControl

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
        Me.components = New System.ComponentModel.Container()
        Me.lblSourceTitle = New System.Windows.Forms.Label()
        Me.lblSourceRows = New System.Windows.Forms.Label()
        Me.rvSource = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.SuspendLayout()
        '
        'lblSourceTitle
        '
        Me.lblSourceTitle.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSourceTitle.Location = New System.Drawing.Point(3, 2)
        Me.lblSourceTitle.Name = "lblSourceTitle"
        Me.lblSourceTitle.Size = New System.Drawing.Size(100, 13)
        Me.lblSourceTitle.TabIndex = 19
        Me.lblSourceTitle.Text = "Source:"
        '
        'lblSourceRows
        '
        Me.lblSourceRows.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSourceRows.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSourceRows.Location = New System.Drawing.Point(484, 2)
        Me.lblSourceRows.Name = "lblSourceRows"
        Me.lblSourceRows.Size = New System.Drawing.Size(100, 13)
        Me.lblSourceRows.TabIndex = 18
        Me.lblSourceRows.Text = "0/0"
        Me.lblSourceRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'rvSource
        '
        Me.rvSource.AllowFullRowSelect = False
        Me.rvSource.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rvSource.DrillDownEnabled = True
        Me.rvSource.Location = New System.Drawing.Point(3, 18)
        Me.rvSource.Name = "rvSource"
        Me.rvSource.Size = New System.Drawing.Size(581, 180)
        Me.rvSource.StylesEnabled = False
        Me.rvSource.TabIndex = 17
        '
        'ProcessListItemControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblSourceTitle)
        Me.Controls.Add(Me.lblSourceRows)
        Me.Controls.Add(Me.rvSource)
        Me.Name = "ProcessListItemControl"
        Me.Size = New System.Drawing.Size(587, 201)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblSourceTitle As System.Windows.Forms.Label
    Friend WithEvents lblSourceRows As System.Windows.Forms.Label
    Friend WithEvents rvSource As WeldaVan.UI.DataWindow.ReportViewer

End Class
