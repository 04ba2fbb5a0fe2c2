<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucCategoryTreeView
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
        Me.cmbViewLevel = New System.Windows.Forms.ComboBox()
        Me.lblViewLevel = New System.Windows.Forms.Label()
        Me.tvCategories = New JaldaVex.TriStateTreeView()
        Me.SuspendLayout()
        '
        'cmbViewLevel
        '
        Me.cmbViewLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbViewLevel.FormattingEnabled = True
        Me.cmbViewLevel.Location = New System.Drawing.Point(51, 7)
        Me.cmbViewLevel.Name = "cmbViewLevel"
        Me.cmbViewLevel.Size = New System.Drawing.Size(198, 21)
        Me.cmbViewLevel.TabIndex = 1
        '
        'lblViewLevel
        '
        Me.lblViewLevel.AutoSize = True
        Me.lblViewLevel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblViewLevel.Location = New System.Drawing.Point(3, 10)
        Me.lblViewLevel.Name = "lblViewLevel"
        Me.lblViewLevel.Size = New System.Drawing.Size(42, 13)
        Me.lblViewLevel.TabIndex = 2
        Me.lblViewLevel.Text = "Level:"
        '
        'tvCategories
        '
        Me.tvCategories.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvCategories.HideSelection = False
        Me.tvCategories.Location = New System.Drawing.Point(0, 34)
        Me.tvCategories.Name = "tvCategories"
        Me.tvCategories.Size = New System.Drawing.Size(280, 366)
        Me.tvCategories.TabIndex = 0
        '
        'ucCategoryTreeView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblViewLevel)
        Me.Controls.Add(Me.cmbViewLevel)
        Me.Controls.Add(Me.tvCategories)
        Me.Name = "ucCategoryTreeView"
        Me.Size = New System.Drawing.Size(280, 400)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tvCategories As TriStateTreeView
    Friend WithEvents cmbViewLevel As System.Windows.Forms.ComboBox
    Friend WithEvents lblViewLevel As System.Windows.Forms.Label

End Class
