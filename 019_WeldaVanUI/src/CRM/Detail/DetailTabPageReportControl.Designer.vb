Namespace CRM.Detail
Partial Class DetailTabPageReportControl
    Inherits DetailTabPageControl

	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New(container As System.ComponentModel.IContainer)
		MyClass.New()

		'Required for Windows.Forms Class Composition Designer support
		If (container IsNot Nothing) Then
			container.Add(Me)
		End If

	End Sub

	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	'Component overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
			If disposing AndAlso _report IsNot Nothing Then
				_report.Dispose()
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DetailTabPageReportControl))
        Me.rvMain = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.SuspendLayout()
        '
        'rvMain
        '
        Me.rvMain.AllowFullRowSelect = False
        Me.rvMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rvMain.DrillDownEnabled = True
        Me.rvMain.Location = New System.Drawing.Point(0, 0)
        Me.rvMain.Name = "rvMain"
        Me.rvMain.Size = New System.Drawing.Size(442, 169)
        Me.rvMain.TabIndex = 0
        '
        'DetailTabReportControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.rvMain)
        Me.Name = "DetailTabReportControl"
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents rvMain As WeldaVan.UI.DataWindow.ReportViewer

End Class
End Namespace
