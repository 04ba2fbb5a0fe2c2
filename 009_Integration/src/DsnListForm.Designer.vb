<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DsnListForm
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
        Me.components = New System.ComponentModel.Container
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("This is test number 1", 2)
        Dim ListViewItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("This is test number 2", 1)
        Dim ListViewItem3 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("This is test number 3", 0)
        Me.lvMain = New System.Windows.Forms.ListView
        Me.colDsnName = New System.Windows.Forms.ColumnHeader
        Me.colDataSourceType = New System.Windows.Forms.ColumnHeader
        Me.cbCancel = New System.Windows.Forms.Button
        Me.cbSelect = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lvMain
        '
        Me.lvMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvMain.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colDsnName, Me.colDataSourceType})
        Me.lvMain.FullRowSelect = True
        Me.lvMain.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1, ListViewItem2, ListViewItem3})
        Me.lvMain.Location = New System.Drawing.Point(12, 12)
        Me.lvMain.MultiSelect = False
        Me.lvMain.Name = "lvMain"
        Me.lvMain.Size = New System.Drawing.Size(485, 220)
        Me.lvMain.TabIndex = 3
        Me.lvMain.UseCompatibleStateImageBehavior = False
        Me.lvMain.View = System.Windows.Forms.View.Details
        '
        'colDsnName
        '
        Me.colDsnName.Text = "Data Source Name"
        Me.colDsnName.Width = 210
        '
        'colDataSourceType
        '
        Me.colDataSourceType.Text = "Driver"
        Me.colDataSourceType.Width = 252
        '
        'cbCancel
        '
        Me.cbCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cbCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbCancel.Location = New System.Drawing.Point(422, 238)
        Me.cbCancel.Name = "cbCancel"
        Me.cbCancel.Size = New System.Drawing.Size(75, 29)
        Me.cbCancel.TabIndex = 4
        Me.cbCancel.Text = "Cancel"
        Me.cbCancel.UseVisualStyleBackColor = True
        '
        'cbSelect
        '
        Me.cbSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbSelect.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSelect.Location = New System.Drawing.Point(341, 238)
        Me.cbSelect.Name = "cbSelect"
        Me.cbSelect.Size = New System.Drawing.Size(75, 29)
        Me.cbSelect.TabIndex = 5
        Me.cbSelect.Text = "Select"
        Me.cbSelect.UseVisualStyleBackColor = True
        '
        'DsnListForm
        '
        Me.AcceptButton = Me.cbSelect
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cbCancel
        Me.ClientSize = New System.Drawing.Size(509, 279)
        Me.Controls.Add(Me.cbSelect)
        Me.Controls.Add(Me.cbCancel)
        Me.Controls.Add(Me.lvMain)
        Me.Name = "DsnListForm"
        Me.Text = "ODBC Data Sources"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvMain As System.Windows.Forms.ListView
    Friend WithEvents colDsnName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDataSourceType As System.Windows.Forms.ColumnHeader
    Friend WithEvents cbCancel As System.Windows.Forms.Button
    Friend WithEvents cbSelect As System.Windows.Forms.Button
End Class
