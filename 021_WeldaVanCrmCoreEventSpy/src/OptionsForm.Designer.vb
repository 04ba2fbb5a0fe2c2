<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptionsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OptionsForm))
        Me.lblPauseBefore = New UI.Forms.Label()
        Me.cbCancel = New UI.Forms.Button()
        Me.cbOK = New UI.Forms.Button()
        Me.dgvBefore = New System.Windows.Forms.DataGridView()
        Me.EventId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvAfter = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label1 = New UI.Forms.Label()
        CType(Me.dgvBefore, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvAfter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblPauseBefore
        '
        Me.lblPauseBefore.AutoSize = True
        Me.lblPauseBefore.Location = New System.Drawing.Point(12, 9)
        Me.lblPauseBefore.Name = "lblPauseBefore"
        Me.lblPauseBefore.Size = New System.Drawing.Size(508, 13)
        Me.lblPauseBefore.TabIndex = 0
        Me.lblPauseBefore.Text = "Please enter the events below that you'd like the CRM to pause on before the plug-" & _
"ins get called:"
        '
        'cbCancel
        '
        Me.cbCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbCancel.CompatibilityName = Nothing
        Me.cbCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cbCancel.FullName = "Button1"
        Me.cbCancel.Location = New System.Drawing.Point(554, 575)
        Me.cbCancel.Name = "cbCancel"
        Me.cbCancel.Size = New System.Drawing.Size(75, 23)
        Me.cbCancel.TabIndex = 1
        Me.cbCancel.Text = "Cancel"
        Me.cbCancel.UseVisualStyleBackColor = True
        '
        'cbOK
        '
        Me.cbOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbOK.CompatibilityName = Nothing
        Me.cbOK.FullName = "Button1"
        Me.cbOK.Location = New System.Drawing.Point(473, 575)
        Me.cbOK.Name = "cbOK"
        Me.cbOK.Size = New System.Drawing.Size(75, 23)
        Me.cbOK.TabIndex = 2
        Me.cbOK.Text = "OK"
        Me.cbOK.UseVisualStyleBackColor = True
        '
        'dgvBefore
        '
        Me.dgvBefore.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Left) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvBefore.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvBefore.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.EventId})
        Me.dgvBefore.Location = New System.Drawing.Point(12, 25)
        Me.dgvBefore.Name = "dgvBefore"
        Me.dgvBefore.Size = New System.Drawing.Size(617, 252)
        Me.dgvBefore.TabIndex = 3
        '
        'EventId
        '
        Me.EventId.HeaderText = "Event ID"
        Me.EventId.Name = "EventId"
        Me.EventId.Width = 500
        '
        'dgvAfter
        '
        Me.dgvAfter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvAfter.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvAfter.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1})
        Me.dgvAfter.Location = New System.Drawing.Point(12, 307)
        Me.dgvAfter.Name = "dgvAfter"
        Me.dgvAfter.Size = New System.Drawing.Size(617, 252)
        Me.dgvAfter.TabIndex = 5
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Event ID"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.Width = 500
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 291)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(498, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Please enter the events below that you'd like the CRM to pause on after the plug-i" & _
"ns get called:"
        '
        'OptionsForm
        '
        Me.AcceptButton = Me.cbOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cbCancel
        Me.ClientSize = New System.Drawing.Size(641, 610)
        Me.Controls.Add(Me.dgvAfter)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.dgvBefore)
        Me.Controls.Add(Me.cbOK)
        Me.Controls.Add(Me.cbCancel)
        Me.Controls.Add(Me.lblPauseBefore)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "OptionsForm"
        Me.Text = "Event Spy Options"
        CType(Me.dgvBefore, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvAfter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblPauseBefore As UI.Forms.Label
    Friend WithEvents cbCancel As UI.Forms.Button
    Friend WithEvents cbOK As UI.Forms.Button
    Friend WithEvents dgvBefore As System.Windows.Forms.DataGridView
    Friend WithEvents dgvAfter As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As UI.Forms.Label
    Friend WithEvents EventId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
