<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SystemDefinedLogSectionsForm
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
        Dim ListViewItem4 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("This is test number 1", 2)
        Dim ListViewItem5 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("This is test number 2", 1)
        Dim ListViewItem6 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("This is test number 3", 0)
        Me.lvMain = New System.Windows.Forms.ListView()
        Me.colCode = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colDesc = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colRelatesTo = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cbClose = New System.Windows.Forms.Button()
        Me.cbAdd = New System.Windows.Forms.Button()
        Me.cbSave = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lvMain
        '
        Me.lvMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lvMain.CheckBoxes = True
        Me.lvMain.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colCode, Me.colDesc, Me.colRelatesTo})
        Me.lvMain.FullRowSelect = True
        ListViewItem4.StateImageIndex = 0
        ListViewItem5.StateImageIndex = 0
        ListViewItem6.StateImageIndex = 0
        Me.lvMain.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem4, ListViewItem5, ListViewItem6})
        Me.lvMain.Location = New System.Drawing.Point(12, 12)
        Me.lvMain.MultiSelect = False
        Me.lvMain.Name = "lvMain"
        Me.lvMain.Size = New System.Drawing.Size(894, 311)
        Me.lvMain.TabIndex = 4
        Me.lvMain.UseCompatibleStateImageBehavior = False
        Me.lvMain.View = System.Windows.Forms.View.Details
        '
        'colCode
        '
        Me.colCode.Text = "Code"
        Me.colCode.Width = 144
        '
        'colDesc
        '
        Me.colDesc.Text = "Description"
        Me.colDesc.Width = 568
        '
        'colRelatesTo
        '
        Me.colRelatesTo.Text = "Relates To (scope)"
        Me.colRelatesTo.Width = 168
        '
        'cbClose
        '
        Me.cbClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cbClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbClose.Location = New System.Drawing.Point(831, 329)
        Me.cbClose.Name = "cbClose"
        Me.cbClose.Size = New System.Drawing.Size(75, 29)
        Me.cbClose.TabIndex = 5
        Me.cbClose.Text = "&Cancel"
        Me.cbClose.UseVisualStyleBackColor = True
        '
        'cbAdd
        '
        Me.cbAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbAdd.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbAdd.Location = New System.Drawing.Point(12, 329)
        Me.cbAdd.Name = "cbAdd"
        Me.cbAdd.Size = New System.Drawing.Size(121, 29)
        Me.cbAdd.TabIndex = 6
        Me.cbAdd.Text = "&Add Custom Section"
        Me.cbAdd.UseVisualStyleBackColor = True
        '
        'cbSave
        '
        Me.cbSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbSave.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSave.Location = New System.Drawing.Point(750, 329)
        Me.cbSave.Name = "cbSave"
        Me.cbSave.Size = New System.Drawing.Size(75, 29)
        Me.cbSave.TabIndex = 7
        Me.cbSave.Text = "&OK"
        Me.cbSave.UseVisualStyleBackColor = True
        '
        'SystemDefinedLogSectionsForm
        '
        Me.AcceptButton = Me.cbSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cbClose
        Me.ClientSize = New System.Drawing.Size(918, 370)
        Me.Controls.Add(Me.cbSave)
        Me.Controls.Add(Me.cbAdd)
        Me.Controls.Add(Me.cbClose)
        Me.Controls.Add(Me.lvMain)
        Me.Name = "SystemDefinedLogSectionsForm"
        Me.Text = "System Defined Log Sections"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvMain As System.Windows.Forms.ListView
    Friend WithEvents colCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDesc As System.Windows.Forms.ColumnHeader
    Friend WithEvents colRelatesTo As System.Windows.Forms.ColumnHeader
    Friend WithEvents cbClose As System.Windows.Forms.Button
    Friend WithEvents cbAdd As System.Windows.Forms.Button
    Friend WithEvents cbSave As System.Windows.Forms.Button
End Class
