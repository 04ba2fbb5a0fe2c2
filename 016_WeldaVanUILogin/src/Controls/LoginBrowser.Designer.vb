Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoginBrowser
    Inherits System.Windows.Forms.UserControl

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
        Me.pnlBorder = New System.Windows.Forms.Panel()
        Me.pnlPadding2 = New System.Windows.Forms.Panel()
        Me.wbLogin = New System.Windows.Forms.WebBrowser()
        Me.SuspendLayout()
        '
        'pnlBorder
        '
        Me.pnlBorder.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlBorder.Location = New System.Drawing.Point(0, 0)
        Me.pnlBorder.Name = "pnlBorder"
        Me.pnlBorder.Size = New System.Drawing.Size(3, 150)
        Me.pnlBorder.TabIndex = 2
        '
        'pnlPadding2
        '
        Me.pnlPadding2.BackColor = System.Drawing.Color.Transparent
        Me.pnlPadding2.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlPadding2.Location = New System.Drawing.Point(3, 0)
        Me.pnlPadding2.Name = "pnlPadding2"
        Me.pnlPadding2.Size = New System.Drawing.Size(10, 150)
        Me.pnlPadding2.TabIndex = 3
        '
        'wbLogin
        '
        Me.wbLogin.AllowWebBrowserDrop = False
        Me.wbLogin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbLogin.IsWebBrowserContextMenuEnabled = False
        Me.wbLogin.Location = New System.Drawing.Point(13, 0)
        Me.wbLogin.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbLogin.Name = "wbLogin"
        Me.wbLogin.Size = New System.Drawing.Size(137, 150)
        Me.wbLogin.TabIndex = 0
        Me.wbLogin.WebBrowserShortcutsEnabled = False
        '
        'LoginBrowser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.wbLogin)
        Me.Controls.Add(Me.pnlPadding2)
        Me.Controls.Add(Me.pnlBorder)
        Me.Name = "LoginBrowser"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents wbLogin As System.Windows.Forms.WebBrowser
    Friend WithEvents pnlBorder As System.Windows.Forms.Panel
    Friend WithEvents pnlPadding2 As System.Windows.Forms.Panel

End Class
End Namespace
