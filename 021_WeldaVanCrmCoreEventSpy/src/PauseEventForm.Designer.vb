<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PauseEventForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PauseEventForm))
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.dgvMain = New System.Windows.Forms.DataGridView()
        Me.colParameterName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colParameterValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cbOK = New System.Windows.Forms.Button()
        Me.cbCancel = New System.Windows.Forms.Button()
        Me.lblEventId_t = New System.Windows.Forms.Label()
        Me.lblEventId = New System.Windows.Forms.Label()
        CType(Me.dgvMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Location = New System.Drawing.Point(12, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(279, 13)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "This form allows for event properties to be adjusted before"
        '
        'dgvMain
        '
        Me.dgvMain.AllowUserToAddRows = False
        Me.dgvMain.AllowUserToDeleteRows = False
        Me.dgvMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Left) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvMain.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMain.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colParameterName, Me.colParameterValue})
        Me.dgvMain.Location = New System.Drawing.Point(15, 60)
        Me.dgvMain.Name = "dgvMain"
        Me.dgvMain.Size = New System.Drawing.Size(657, 396)
        Me.dgvMain.TabIndex = 1
        '
        'colParameterName
        '
        Me.colParameterName.Frozen = True
        Me.colParameterName.HeaderText = "Parameter Name"
        Me.colParameterName.Name = "colParameterName"
        Me.colParameterName.ReadOnly = True
        Me.colParameterName.Width = 450
        '
        'colParameterValue
        '
        Me.colParameterValue.HeaderText = "Parameter Value"
        Me.colParameterValue.Name = "colParameterValue"
        Me.colParameterValue.Width = 150
        '
        'cbOK
        '
        Me.cbOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbOK.Location = New System.Drawing.Point(516, 462)
        Me.cbOK.Name = "cbOK"
        Me.cbOK.Size = New System.Drawing.Size(75, 23)
        Me.cbOK.TabIndex = 2
        Me.cbOK.Text = "OK"
        Me.cbOK.UseVisualStyleBackColor = True
        '
        'cbCancel
        '
        Me.cbCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbCancel.Location = New System.Drawing.Point(597, 462)
        Me.cbCancel.Name = "cbCancel"
        Me.cbCancel.Size = New System.Drawing.Size(75, 23)
        Me.cbCancel.TabIndex = 3
        Me.cbCancel.Text = "Cancel"
        Me.cbCancel.UseVisualStyleBackColor = True
        '
        'lblEventId_t
        '
        Me.lblEventId_t.AutoSize = True
        Me.lblEventId_t.Location = New System.Drawing.Point(12, 31)
        Me.lblEventId_t.Name = "lblEventId_t"
        Me.lblEventId_t.Size = New System.Drawing.Size(52, 13)
        Me.lblEventId_t.TabIndex = 4
        Me.lblEventId_t.Text = "Event ID:"
        '
        'lblEventId
        '
        Me.lblEventId.AutoSize = True
        Me.lblEventId.Location = New System.Drawing.Point(85, 31)
        Me.lblEventId.Name = "lblEventId"
        Me.lblEventId.Size = New System.Drawing.Size(49, 13)
        Me.lblEventId.TabIndex = 5
        Me.lblEventId.Text = "Event ID"
        '
        'PauseEventForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(684, 497)
        Me.Controls.Add(Me.lblEventId)
        Me.Controls.Add(Me.lblEventId_t)
        Me.Controls.Add(Me.cbCancel)
        Me.Controls.Add(Me.cbOK)
        Me.Controls.Add(Me.dgvMain)
        Me.Controls.Add(Me.lblTitle)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "PauseEventForm"
        Me.Text = "Pause Event"
        CType(Me.dgvMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents dgvMain As System.Windows.Forms.DataGridView
    Friend WithEvents cbOK As System.Windows.Forms.Button
    Friend WithEvents cbCancel As System.Windows.Forms.Button
    Friend WithEvents colParameterName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colParameterValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblEventId_t As System.Windows.Forms.Label
    Friend WithEvents lblEventId As System.Windows.Forms.Label

End Class
