<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WOWIntegration
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WOWIntegration))
        Me.wb_wowbrowser = New System.Windows.Forms.WebBrowser()
        Me.tmrUpdateTimer = New System.Windows.Forms.Timer(Me.components)
        Me.btnClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'wb_wowbrowser
        '
        Me.wb_wowbrowser.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.wb_wowbrowser.Location = New System.Drawing.Point(0, 0)
        Me.wb_wowbrowser.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wb_wowbrowser.Name = "wb_wowbrowser"
        Me.wb_wowbrowser.Size = New System.Drawing.Size(1294, 790)
        Me.wb_wowbrowser.TabIndex = 0
        '
        'tmrUpdateTimer
        '
        Me.tmrUpdateTimer.Enabled = True
        Me.tmrUpdateTimer.Interval = 500
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(1210, 797)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 26)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'WOWIntegration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(1296, 828)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.wb_wowbrowser)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "WOWIntegration"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "WOW Analytics Integration"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents wb_wowbrowser As System.Windows.Forms.WebBrowser
    Friend WithEvents tmrUpdateTimer As System.Windows.Forms.Timer
    Friend WithEvents btnClose As System.Windows.Forms.Button

End Class
