Namespace CRM.Search.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SearchDropDown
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SearchDropDown))
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.pctSearchStop = New WeldaVan.UI.Forms.SelectablePictureBox()
        Me.pctDropDown = New WeldaVan.UI.Forms.SelectablePictureBox()
        CType(Me.pctSearchStop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pctDropDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtSearch
        '
        Me.txtSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSearch.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtSearch.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtSearch.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtSearch.Location = New System.Drawing.Point(4, 7)
        Me.txtSearch.Margin = New System.Windows.Forms.Padding(1)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(192, 13)
        Me.txtSearch.TabIndex = 0
        '
        'pctSearchStop
        '
        Me.pctSearchStop.CompatibilityName = Nothing
        Me.pctSearchStop.Dock = System.Windows.Forms.DockStyle.Right
        Me.pctSearchStop.FullName = "pctSearchStop"
        Me.pctSearchStop.Location = New System.Drawing.Point(200, 1)
        Me.pctSearchStop.Margin = New System.Windows.Forms.Padding(1)
        Me.pctSearchStop.Name = "pctSearchStop"
        Me.pctSearchStop.Size = New System.Drawing.Size(20, 26)
        Me.pctSearchStop.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pctSearchStop.TabIndex = 1
        '
        'pctDropDown
        '
        Me.pctDropDown.CompatibilityName = Nothing
        Me.pctDropDown.Dock = System.Windows.Forms.DockStyle.Right
        Me.pctDropDown.FullName = "pctDropDown"
        Me.pctDropDown.Image = CType(resources.GetObject("pctDropDown.Image"), System.Drawing.Image)
        Me.pctDropDown.Location = New System.Drawing.Point(220, 1)
        Me.pctDropDown.Name = "pctDropDown"
        Me.pctDropDown.Size = New System.Drawing.Size(18, 26)
        Me.pctDropDown.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pctDropDown.TabIndex = 2
        '
        'SearchDropDown
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.txtSearch)
        Me.Controls.Add(Me.pctSearchStop)
        Me.Controls.Add(Me.pctDropDown)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Name = "SearchDropDown"
        Me.Padding = New System.Windows.Forms.Padding(1)
        Me.Size = New System.Drawing.Size(239, 28)
        CType(Me.pctSearchStop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pctDropDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pctDropDown As WeldaVan.UI.Forms.SelectablePictureBox
    Friend WithEvents pctSearchStop As WeldaVan.UI.Forms.SelectablePictureBox
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox

End Class
End Namespace
