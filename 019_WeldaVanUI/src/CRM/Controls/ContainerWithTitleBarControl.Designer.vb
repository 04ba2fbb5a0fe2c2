Namespace CRM.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ContainerWithTitleBarControl
    Inherits CrmDotNetFrame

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
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.tbMain = New WeldaVan.UI.CRM.Controls.TitleBarControl()
        Me.SuspendLayout()
        '
        'pnlMain
        '
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 58)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(993, 419)
        Me.pnlMain.TabIndex = 1
        '
        'tbMain
        '
        Me.tbMain.BackColor = System.Drawing.Color.White
        Me.tbMain.CompatibilityName = Nothing
        Me.tbMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.tbMain.FullName = "TitleBarControl"
        Me.tbMain.IsBaseControl = False
        Me.tbMain.Location = New System.Drawing.Point(0, 0)
        Me.tbMain.Name = "tbMain"
        Me.tbMain.Size = New System.Drawing.Size(993, 58)
        Me.tbMain.TabIndex = 2
        '
        'ContainerWithTitleBarControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.tbMain)
        Me.Name = "ContainerWithTitleBarControl"
        Me.Size = New System.Drawing.Size(993, 477)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tbMain As TitleBarControl
    Public WithEvents pnlMain As Panel
End Class
End Namespace
