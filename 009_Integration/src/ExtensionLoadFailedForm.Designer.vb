<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExtensionLoadFailedForm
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.pbStatus = New System.Windows.Forms.PictureBox()
        Me.panHolder = New System.Windows.Forms.Panel()
        Me.dgvIntegrationExtensions = New System.Windows.Forms.DataGridView()
        Me.colIExtension = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIException = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCopyToClipboard = New System.Windows.Forms.Button()
        CType(Me.pbStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panHolder.SuspendLayout()
        CType(Me.dgvIntegrationExtensions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(50, 21)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(265, 13)
        Me.lblStatus.TabIndex = 0
        Me.lblStatus.Text = "We were unable to load the following extensions:"
        '
        'pbStatus
        '
        Me.pbStatus.Image = Global.Integration.My.Resources.Resources.Warning
        Me.pbStatus.Location = New System.Drawing.Point(12, 12)
        Me.pbStatus.Name = "pbStatus"
        Me.pbStatus.Size = New System.Drawing.Size(32, 32)
        Me.pbStatus.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbStatus.TabIndex = 1
        Me.pbStatus.TabStop = False
        '
        'panHolder
        '
        Me.panHolder.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panHolder.Controls.Add(Me.dgvIntegrationExtensions)
        Me.panHolder.Location = New System.Drawing.Point(12, 50)
        Me.panHolder.Name = "panHolder"
        Me.panHolder.Size = New System.Drawing.Size(560, 184)
        Me.panHolder.TabIndex = 0
        '
        'dgvIntegrationExtensions
        '
        Me.dgvIntegrationExtensions.AllowUserToAddRows = False
        Me.dgvIntegrationExtensions.AllowUserToDeleteRows = False
        Me.dgvIntegrationExtensions.AllowUserToResizeColumns = False
        Me.dgvIntegrationExtensions.AllowUserToResizeRows = False
        Me.dgvIntegrationExtensions.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvIntegrationExtensions.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgvIntegrationExtensions.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvIntegrationExtensions.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colIExtension, Me.colIException})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvIntegrationExtensions.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgvIntegrationExtensions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvIntegrationExtensions.Location = New System.Drawing.Point(0, 0)
        Me.dgvIntegrationExtensions.Name = "dgvIntegrationExtensions"
        Me.dgvIntegrationExtensions.RowHeadersVisible = False
        Me.dgvIntegrationExtensions.Size = New System.Drawing.Size(560, 184)
        Me.dgvIntegrationExtensions.TabIndex = 2
        '
        'colIExtension
        '
        Me.colIExtension.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colIExtension.HeaderText = "Extension"
        Me.colIExtension.MinimumWidth = 150
        Me.colIExtension.Name = "colIExtension"
        Me.colIExtension.ReadOnly = True
        Me.colIExtension.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colIExtension.Width = 300
        '
        'colIException
        '
        Me.colIException.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colIException.HeaderText = "Exception"
        Me.colIException.MinimumWidth = 434
        Me.colIException.Name = "colIException"
        Me.colIException.ReadOnly = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOK.Location = New System.Drawing.Point(497, 246)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCopyToClipboard
        '
        Me.btnCopyToClipboard.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCopyToClipboard.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnCopyToClipboard.FlatAppearance.BorderSize = 0
        Me.btnCopyToClipboard.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCopyToClipboard.Image = Global.Integration.My.Resources.Resources.Clipboard_Large_With_Paper
        Me.btnCopyToClipboard.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me.btnCopyToClipboard.Location = New System.Drawing.Point(9, 237)
        Me.btnCopyToClipboard.Margin = New System.Windows.Forms.Padding(0)
        Me.btnCopyToClipboard.Name = "btnCopyToClipboard"
        Me.btnCopyToClipboard.Size = New System.Drawing.Size(40, 40)
        Me.btnCopyToClipboard.TabIndex = 4
        Me.ToolTip.SetToolTip(Me.btnCopyToClipboard, "Copy to Clipboard")
        Me.btnCopyToClipboard.UseVisualStyleBackColor = True
        '
        'ExtensionLoadFailedForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnOK
        Me.ClientSize = New System.Drawing.Size(584, 281)
        Me.Controls.Add(Me.panHolder)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.pbStatus)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnCopyToClipboard)
        Me.MinimumSize = New System.Drawing.Size(600, 90)
        Me.Name = "ExtensionLoadFailedForm"
        Me.Text = "Extension Load Exceptions"
        CType(Me.pbStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panHolder.ResumeLayout(False)
        CType(Me.dgvIntegrationExtensions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents pbStatus As System.Windows.Forms.PictureBox
    Friend WithEvents panHolder As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents dgvIntegrationExtensions As System.Windows.Forms.DataGridView
    Friend WithEvents colIExtension As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIException As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnCopyToClipboard As System.Windows.Forms.Button
End Class
