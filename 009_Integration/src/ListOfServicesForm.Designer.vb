<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ListOfServicesForm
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
        Me.components = New System.ComponentModel.Container
        Me.rvMain = New WeldaVan.UI.DataWindow.ReportViewer
        Me.llStartService = New System.Windows.Forms.LinkLabel
        Me.llStopService = New System.Windows.Forms.LinkLabel
        Me.llRemoveService = New System.Windows.Forms.LinkLabel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lLRestart = New System.Windows.Forms.LinkLabel
        Me.llRestartAll = New System.Windows.Forms.LinkLabel
        Me.llStopAllServices = New System.Windows.Forms.LinkLabel
        Me.llRemoveAllServices = New System.Windows.Forms.LinkLabel
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.llStartMonitor = New System.Windows.Forms.LinkLabel
        Me.llStopMonitor = New System.Windows.Forms.LinkLabel
        Me.llRemoveMonitor = New System.Windows.Forms.LinkLabel
        Me.grpBulk = New System.Windows.Forms.GroupBox
        Me.llStartAll = New System.Windows.Forms.LinkLabel
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.grpBulk.SuspendLayout()
        Me.SuspendLayout()
        '
        'rvMain
        '
        Me.rvMain.AllowFullRowSelect = True
        Me.rvMain.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.rvMain.DrillDownEnabled = True
        Me.rvMain.Location = New System.Drawing.Point(12, 12)
        Me.rvMain.Name = "rvMain"
        Me.rvMain.Size = New System.Drawing.Size(457, 406)
        Me.rvMain.StylesEnabled = True
        Me.rvMain.TabIndex = 0
        '
        'llStartService
        '
        Me.llStartService.AutoSize = True
        Me.llStartService.Location = New System.Drawing.Point(6, 25)
        Me.llStartService.Name = "llStartService"
        Me.llStartService.Size = New System.Drawing.Size(29, 13)
        Me.llStartService.TabIndex = 7
        Me.llStartService.TabStop = True
        Me.llStartService.Text = "Start"
        '
        'llStopService
        '
        Me.llStopService.AutoSize = True
        Me.llStopService.Location = New System.Drawing.Point(6, 48)
        Me.llStopService.Name = "llStopService"
        Me.llStopService.Size = New System.Drawing.Size(29, 13)
        Me.llStopService.TabIndex = 8
        Me.llStopService.TabStop = True
        Me.llStopService.Text = "Stop"
        '
        'llRemoveService
        '
        Me.llRemoveService.AutoSize = True
        Me.llRemoveService.Location = New System.Drawing.Point(6, 94)
        Me.llRemoveService.Name = "llRemoveService"
        Me.llRemoveService.Size = New System.Drawing.Size(47, 13)
        Me.llRemoveService.TabIndex = 9
        Me.llRemoveService.TabStop = True
        Me.llRemoveService.Text = "Remove"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lLRestart)
        Me.GroupBox1.Controls.Add(Me.llStartService)
        Me.GroupBox1.Controls.Add(Me.llStopService)
        Me.GroupBox1.Controls.Add(Me.llRemoveService)
        Me.GroupBox1.Location = New System.Drawing.Point(475, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(110, 124)
        Me.GroupBox1.TabIndex = 14
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Selected Service"
        '
        'lLRestart
        '
        Me.lLRestart.AutoSize = True
        Me.lLRestart.Location = New System.Drawing.Point(6, 71)
        Me.lLRestart.Name = "lLRestart"
        Me.lLRestart.Size = New System.Drawing.Size(41, 13)
        Me.lLRestart.TabIndex = 12
        Me.lLRestart.TabStop = True
        Me.lLRestart.Text = "Restart"
        '
        'llRestartAll
        '
        Me.llRestartAll.AutoSize = True
        Me.llRestartAll.Location = New System.Drawing.Point(6, 71)
        Me.llRestartAll.Name = "llRestartAll"
        Me.llRestartAll.Size = New System.Drawing.Size(55, 13)
        Me.llRestartAll.TabIndex = 13
        Me.llRestartAll.TabStop = True
        Me.llRestartAll.Text = "Restart All"
        '
        'llStopAllServices
        '
        Me.llStopAllServices.AutoSize = True
        Me.llStopAllServices.Location = New System.Drawing.Point(6, 48)
        Me.llStopAllServices.Name = "llStopAllServices"
        Me.llStopAllServices.Size = New System.Drawing.Size(43, 13)
        Me.llStopAllServices.TabIndex = 10
        Me.llStopAllServices.TabStop = True
        Me.llStopAllServices.Text = "Stop All"
        '
        'llRemoveAllServices
        '
        Me.llRemoveAllServices.AutoSize = True
        Me.llRemoveAllServices.Location = New System.Drawing.Point(6, 95)
        Me.llRemoveAllServices.Name = "llRemoveAllServices"
        Me.llRemoveAllServices.Size = New System.Drawing.Size(61, 13)
        Me.llRemoveAllServices.TabIndex = 11
        Me.llRemoveAllServices.TabStop = True
        Me.llRemoveAllServices.Text = "Remove All"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.llStartMonitor)
        Me.GroupBox2.Controls.Add(Me.llStopMonitor)
        Me.GroupBox2.Controls.Add(Me.llRemoveMonitor)
        Me.GroupBox2.Location = New System.Drawing.Point(475, 274)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(110, 101)
        Me.GroupBox2.TabIndex = 15
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Monitor"
        '
        'llStartMonitor
        '
        Me.llStartMonitor.AutoSize = True
        Me.llStartMonitor.Location = New System.Drawing.Point(6, 25)
        Me.llStartMonitor.Name = "llStartMonitor"
        Me.llStartMonitor.Size = New System.Drawing.Size(29, 13)
        Me.llStartMonitor.TabIndex = 7
        Me.llStartMonitor.TabStop = True
        Me.llStartMonitor.Text = "Start"
        '
        'llStopMonitor
        '
        Me.llStopMonitor.AutoSize = True
        Me.llStopMonitor.Location = New System.Drawing.Point(6, 47)
        Me.llStopMonitor.Name = "llStopMonitor"
        Me.llStopMonitor.Size = New System.Drawing.Size(29, 13)
        Me.llStopMonitor.TabIndex = 8
        Me.llStopMonitor.TabStop = True
        Me.llStopMonitor.Text = "Stop"
        '
        'llRemoveMonitor
        '
        Me.llRemoveMonitor.AutoSize = True
        Me.llRemoveMonitor.Location = New System.Drawing.Point(6, 69)
        Me.llRemoveMonitor.Name = "llRemoveMonitor"
        Me.llRemoveMonitor.Size = New System.Drawing.Size(47, 13)
        Me.llRemoveMonitor.TabIndex = 9
        Me.llRemoveMonitor.TabStop = True
        Me.llRemoveMonitor.Text = "Remove"
        '
        'grpBulk
        '
        Me.grpBulk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpBulk.Controls.Add(Me.llStartAll)
        Me.grpBulk.Controls.Add(Me.llRestartAll)
        Me.grpBulk.Controls.Add(Me.llStopAllServices)
        Me.grpBulk.Controls.Add(Me.llRemoveAllServices)
        Me.grpBulk.Location = New System.Drawing.Point(475, 142)
        Me.grpBulk.Name = "grpBulk"
        Me.grpBulk.Size = New System.Drawing.Size(110, 126)
        Me.grpBulk.TabIndex = 16
        Me.grpBulk.TabStop = False
        Me.grpBulk.Text = "All Services"
        '
        'llStartAll
        '
        Me.llStartAll.AutoSize = True
        Me.llStartAll.Location = New System.Drawing.Point(6, 26)
        Me.llStartAll.Name = "llStartAll"
        Me.llStartAll.Size = New System.Drawing.Size(43, 13)
        Me.llStartAll.TabIndex = 14
        Me.llStartAll.TabStop = True
        Me.llStartAll.Text = "Start All"
        '
        'ListOfServicesForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(597, 428)
        Me.Controls.Add(Me.grpBulk)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.rvMain)
        Me.Name = "ListOfServicesForm"
        Me.Text = "Service Management"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.grpBulk.ResumeLayout(False)
        Me.grpBulk.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rvMain As WeldaVan.UI.DataWindow.ReportViewer
    Friend WithEvents llStartService As System.Windows.Forms.LinkLabel
    Friend WithEvents llStopService As System.Windows.Forms.LinkLabel
    Friend WithEvents llRemoveService As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents llStopAllServices As System.Windows.Forms.LinkLabel
    Friend WithEvents llRemoveAllServices As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents llStartMonitor As System.Windows.Forms.LinkLabel
    Friend WithEvents llStopMonitor As System.Windows.Forms.LinkLabel
    Friend WithEvents llRemoveMonitor As System.Windows.Forms.LinkLabel
    Friend WithEvents llRestartAll As System.Windows.Forms.LinkLabel
    Friend WithEvents lLRestart As System.Windows.Forms.LinkLabel
    Friend WithEvents grpBulk As System.Windows.Forms.GroupBox
    Friend WithEvents llStartAll As System.Windows.Forms.LinkLabel
End Class
