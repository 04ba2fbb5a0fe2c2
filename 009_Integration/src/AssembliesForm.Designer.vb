<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AssembliesForm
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
        Me.dgvMain = New System.Windows.Forms.DataGridView()
        Me.AssemblyName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Version = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Culture = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PublicKeyToken = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cbOK = New System.Windows.Forms.Button()
        Me.cbCancel = New System.Windows.Forms.Button()
        Me.txtAssembly = New System.Windows.Forms.TextBox()
        Me.cbBrowse = New System.Windows.Forms.Button()
        Me.lblBrowse = New System.Windows.Forms.Label()
        CType(Me.dgvMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvMain
        '
        Me.dgvMain.AllowUserToAddRows = False
        Me.dgvMain.AllowUserToDeleteRows = False
        Me.dgvMain.AllowUserToOrderColumns = True
        Me.dgvMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvMain.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMain.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.AssemblyName, Me.Version, Me.Culture, Me.PublicKeyToken})
        Me.dgvMain.Location = New System.Drawing.Point(12, 12)
        Me.dgvMain.Name = "dgvMain"
        Me.dgvMain.ReadOnly = True
        Me.dgvMain.Size = New System.Drawing.Size(877, 353)
        Me.dgvMain.TabIndex = 0
        '
        'AssemblyName
        '
        Me.AssemblyName.HeaderText = "Assembly Name"
        Me.AssemblyName.Name = "AssemblyName"
        Me.AssemblyName.ReadOnly = True
        Me.AssemblyName.Width = 500
        '
        'Version
        '
        Me.Version.HeaderText = "Version"
        Me.Version.Name = "Version"
        Me.Version.ReadOnly = True
        Me.Version.Width = 80
        '
        'Culture
        '
        Me.Culture.HeaderText = "Culture"
        Me.Culture.Name = "Culture"
        Me.Culture.ReadOnly = True
        Me.Culture.Width = 50
        '
        'PublicKeyToken
        '
        Me.PublicKeyToken.HeaderText = "Public Key Token"
        Me.PublicKeyToken.Name = "PublicKeyToken"
        Me.PublicKeyToken.ReadOnly = True
        Me.PublicKeyToken.Width = 200
        '
        'cbOK
        '
        Me.cbOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbOK.Location = New System.Drawing.Point(733, 424)
        Me.cbOK.Name = "cbOK"
        Me.cbOK.Size = New System.Drawing.Size(75, 23)
        Me.cbOK.TabIndex = 4
        Me.cbOK.Text = "OK"
        Me.cbOK.UseVisualStyleBackColor = True
        '
        'cbCancel
        '
        Me.cbCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cbCancel.Location = New System.Drawing.Point(814, 424)
        Me.cbCancel.Name = "cbCancel"
        Me.cbCancel.Size = New System.Drawing.Size(75, 23)
        Me.cbCancel.TabIndex = 5
        Me.cbCancel.Text = "Cancel"
        Me.cbCancel.UseVisualStyleBackColor = True
        '
        'txtAssembly
        '
        Me.txtAssembly.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAssembly.Location = New System.Drawing.Point(12, 391)
        Me.txtAssembly.Name = "txtAssembly"
        Me.txtAssembly.ReadOnly = True
        Me.txtAssembly.Size = New System.Drawing.Size(796, 20)
        Me.txtAssembly.TabIndex = 1
        '
        'cbBrowse
        '
        Me.cbBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbBrowse.Location = New System.Drawing.Point(814, 389)
        Me.cbBrowse.Name = "cbBrowse"
        Me.cbBrowse.Size = New System.Drawing.Size(75, 23)
        Me.cbBrowse.TabIndex = 2
        Me.cbBrowse.Text = "Browse"
        Me.cbBrowse.UseVisualStyleBackColor = True
        '
        'lblBrowse
        '
        Me.lblBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblBrowse.AutoSize = True
        Me.lblBrowse.Location = New System.Drawing.Point(9, 375)
        Me.lblBrowse.Name = "lblBrowse"
        Me.lblBrowse.Size = New System.Drawing.Size(118, 13)
        Me.lblBrowse.TabIndex = 3
        Me.lblBrowse.Text = "Browse for an assembly"
        '
        'AssembliesForm
        '
        Me.AcceptButton = Me.cbOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cbCancel
        Me.ClientSize = New System.Drawing.Size(901, 459)
        Me.Controls.Add(Me.cbCancel)
        Me.Controls.Add(Me.cbOK)
        Me.Controls.Add(Me.lblBrowse)
        Me.Controls.Add(Me.cbBrowse)
        Me.Controls.Add(Me.txtAssembly)
        Me.Controls.Add(Me.dgvMain)
        Me.Name = "AssembliesForm"
        Me.Text = "Please select an assembly"
        CType(Me.dgvMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvMain As System.Windows.Forms.DataGridView
    Friend WithEvents AssemblyName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Version As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Culture As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PublicKeyToken As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cbOK As System.Windows.Forms.Button
    Friend WithEvents cbCancel As System.Windows.Forms.Button
    Friend WithEvents txtAssembly As System.Windows.Forms.TextBox
    Friend WithEvents cbBrowse As System.Windows.Forms.Button
    Friend WithEvents lblBrowse As System.Windows.Forms.Label
End Class
