Namespace DataWindow
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataWindowSortForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DataWindowSortForm))
        Me.dwMain = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.cbClose = New System.Windows.Forms.Button()
        Me.cbAdd = New System.Windows.Forms.Button()
        Me.cbRemove = New System.Windows.Forms.Button()
        Me.cbApply = New System.Windows.Forms.Button()
        Me.cbDescription = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'dwMain
        '
        Me.dwMain.AllowFullRowSelect = True
        Me.dwMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dwMain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dwMain.CompatibilityName = Nothing
        Me.dwMain.DrillDownEnabled = True
        Me.dwMain.FullName = "ReportViewer"
        Me.dwMain.Location = New System.Drawing.Point(12, 25)
        Me.dwMain.Name = "dwMain"
        Me.dwMain.Size = New System.Drawing.Size(382, 307)
        Me.dwMain.StylesEnabled = True
        Me.dwMain.TabIndex = 0
        '
        'cbClose
        '
        Me.cbClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cbClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbClose.Location = New System.Drawing.Point(400, 303)
        Me.cbClose.Name = "cbClose"
        Me.cbClose.Size = New System.Drawing.Size(75, 29)
        Me.cbClose.TabIndex = 1
        Me.cbClose.Text = "Close"
        Me.cbClose.UseVisualStyleBackColor = True
        '
        'cbAdd
        '
        Me.cbAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbAdd.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbAdd.Location = New System.Drawing.Point(400, 25)
        Me.cbAdd.Name = "cbAdd"
        Me.cbAdd.Size = New System.Drawing.Size(75, 29)
        Me.cbAdd.TabIndex = 2
        Me.cbAdd.Text = "Add"
        Me.cbAdd.UseVisualStyleBackColor = True
        '
        'cbRemove
        '
        Me.cbRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbRemove.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbRemove.Location = New System.Drawing.Point(400, 60)
        Me.cbRemove.Name = "cbRemove"
        Me.cbRemove.Size = New System.Drawing.Size(75, 29)
        Me.cbRemove.TabIndex = 3
        Me.cbRemove.Text = "Remove"
        Me.cbRemove.UseVisualStyleBackColor = True
        '
        'cbApply
        '
        Me.cbApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbApply.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbApply.Location = New System.Drawing.Point(400, 268)
        Me.cbApply.Name = "cbApply"
        Me.cbApply.Size = New System.Drawing.Size(75, 29)
        Me.cbApply.TabIndex = 4
        Me.cbApply.Text = "Apply"
        Me.cbApply.UseVisualStyleBackColor = True
        '
        'cbDescription
        '
        Me.cbDescription.AutoSize = True
        Me.cbDescription.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbDescription.Location = New System.Drawing.Point(12, 9)
        Me.cbDescription.Name = "cbDescription"
        Me.cbDescription.Size = New System.Drawing.Size(116, 13)
        Me.cbDescription.TabIndex = 5
        Me.cbDescription.Text = "Please select your sort"
        '
        'DataWindowSortForm
        '
        Me.AcceptButton = Me.cbApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cbClose
        Me.ClientSize = New System.Drawing.Size(487, 344)
        Me.Controls.Add(Me.cbDescription)
        Me.Controls.Add(Me.cbApply)
        Me.Controls.Add(Me.cbRemove)
        Me.Controls.Add(Me.cbAdd)
        Me.Controls.Add(Me.cbClose)
        Me.Controls.Add(Me.dwMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DataWindowSortForm"
        Me.ShowInTaskbar = False
        Me.Text = "Apply Sort"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dwMain As WeldaVan.UI.DataWindow.ReportViewer
    Friend WithEvents cbClose As System.Windows.Forms.Button
    Friend WithEvents cbAdd As System.Windows.Forms.Button
    Friend WithEvents cbRemove As System.Windows.Forms.Button
    Friend WithEvents cbApply As System.Windows.Forms.Button
    Friend WithEvents cbDescription As System.Windows.Forms.Label
End Class
End Namespace
