Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DatabaseListItem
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
        Me.components = New System.ComponentModel.Container()
        Me.lblDatabase = New WeldaVan.UI.Login.Controls.HoverLabel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.StatusBlob1 = New WeldaVan.UI.Login.Controls.StatusBlob()
        Me.ProgressIndicator1 = New WeldaVan.UI.Login.Controls.ProgressIndicator()
        Me.llblSetActive = New WeldaVan.UI.Login.Controls.HoverLabel()
        Me.SuspendLayout()
        '
        'lblDatabase
        '
        Me.lblDatabase.AutoSize = True
        Me.lblDatabase.Cursor = System.Windows.Forms.Cursors.AppStarting
        Me.lblDatabase.DownColor = System.Drawing.Color.Empty
        Me.lblDatabase.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatabase.ForeColor = System.Drawing.Color.White
        Me.lblDatabase.HoverColor = System.Drawing.Color.Empty
        Me.lblDatabase.Location = New System.Drawing.Point(16, 7)
        Me.lblDatabase.Name = "lblDatabase"
        Me.lblDatabase.Size = New System.Drawing.Size(40, 13)
        Me.lblDatabase.TabIndex = 3
        Me.lblDatabase.Text = "Label1"
        '
        'StatusBlob1
        '
        Me.StatusBlob1.ForeColor = System.Drawing.Color.LightCyan
        Me.StatusBlob1.Location = New System.Drawing.Point(3, 9)
        Me.StatusBlob1.Name = "StatusBlob1"
        Me.StatusBlob1.Size = New System.Drawing.Size(8, 8)
        Me.StatusBlob1.TabIndex = 2
        Me.StatusBlob1.Visible = False
        '
        'ProgressIndicator1
        '
        Me.ProgressIndicator1.CircleColor = System.Drawing.Color.White
        Me.ProgressIndicator1.Location = New System.Drawing.Point(-1, 5)
        Me.ProgressIndicator1.Name = "ProgressIndicator1"
        Me.ProgressIndicator1.Size = New System.Drawing.Size(15, 15)
        Me.ProgressIndicator1.TabIndex = 0
        Me.ProgressIndicator1.Text = "ProgressIndicator1"
        Me.ProgressIndicator1.Visible = False
        '
        'llblSetActive
        '
        Me.llblSetActive.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.llblSetActive.AutoSize = True
        Me.llblSetActive.Cursor = System.Windows.Forms.Cursors.Hand
        Me.llblSetActive.DownColor = System.Drawing.Color.LightSeaGreen
        Me.llblSetActive.ForeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.llblSetActive.HoverColor = System.Drawing.Color.Turquoise
        Me.llblSetActive.Location = New System.Drawing.Point(263, 7)
        Me.llblSetActive.Name = "llblSetActive"
        Me.llblSetActive.Size = New System.Drawing.Size(46, 13)
        Me.llblSetActive.TabIndex = 4
        Me.llblSetActive.TabStop = True
        Me.llblSetActive.Text = "Activate"
        Me.llblSetActive.Visible = False
        '
        'DatabaseListItem
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.llblSetActive)
        Me.Controls.Add(Me.lblDatabase)
        Me.Controls.Add(Me.StatusBlob1)
        Me.Controls.Add(Me.ProgressIndicator1)
        Me.Name = "DatabaseListItem"
        Me.Size = New System.Drawing.Size(312, 25)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ProgressIndicator1 As ProgressIndicator
    Friend WithEvents StatusBlob1 As StatusBlob
    Friend WithEvents lblDatabase As HoverLabel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents llblSetActive As HoverLabel

End Class
End Namespace
