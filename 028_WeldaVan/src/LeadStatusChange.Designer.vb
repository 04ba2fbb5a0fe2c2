<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LeadStatusChange
    Inherits WeldaVan.UI.Forms.BaseForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If disposing Then
                If _statusDS IsNot Nothing Then
                    _statusDS.Dispose()
                    _statusDS = Nothing
                End If
                If _detailDS IsNot Nothing Then
                    _detailDS.Dispose()
                    _detailDS = Nothing
                End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LeadStatusChange))
        Me.rvLeadStts = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.rvLeadSttsDtl = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.btnOK = New WeldaVan.UI.Forms.Button()
        Me.btnCancel = New WeldaVan.UI.Forms.Button()
        Me.lblProbStts = New WeldaVan.UI.Forms.Label()
        Me.SuspendLayout()
        '
        'rvLeadStts
        '
        Me.rvLeadStts.AllowFullRowSelect = True
        Me.rvLeadStts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rvLeadStts.CompatibilityName = "dw_list"
        Me.rvLeadStts.DrillDownEnabled = True
        Me.rvLeadStts.FullName = "w_response_select_leadstts.dw_list"
        Me.rvLeadStts.Location = New System.Drawing.Point(12, 33)
        Me.rvLeadStts.Name = "rvLeadStts"
        Me.rvLeadStts.Size = New System.Drawing.Size(240, 399)
        Me.rvLeadStts.StylesEnabled = True
        Me.rvLeadStts.TabIndex = 0
        '
        'rvLeadSttsDtl
        '
        Me.rvLeadSttsDtl.AllowFullRowSelect = True
        Me.rvLeadSttsDtl.CompatibilityName = "dw_list"
        Me.rvLeadSttsDtl.DrillDownEnabled = True
        Me.rvLeadSttsDtl.FullName = "w_response_select_leadstts.dw_list"
        Me.rvLeadSttsDtl.Location = New System.Drawing.Point(258, 33)
        Me.rvLeadSttsDtl.Name = "rvLeadSttsDtl"
        Me.rvLeadSttsDtl.Size = New System.Drawing.Size(240, 399)
        Me.rvLeadSttsDtl.StylesEnabled = True
        Me.rvLeadSttsDtl.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.CompatibilityName = Nothing
        Me.btnOK.FullName = "w_response_select_leadstts.cb_ok"
        Me.btnOK.Location = New System.Drawing.Point(511, 33)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(80, 28)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.CompatibilityName = Nothing
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FullName = "w_response_select_leadstts.cb_cancel"
        Me.btnCancel.Location = New System.Drawing.Point(511, 62)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 28)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblProbStts
        '
        Me.lblProbStts.AutoSize = True
        Me.lblProbStts.Location = New System.Drawing.Point(9, 9)
        Me.lblProbStts.Name = "lblProbStts"
        Me.lblProbStts.Size = New System.Drawing.Size(274, 13)
        Me.lblProbStts.TabIndex = 6
        Me.lblProbStts.Text = "Select a status code and a detail code if appropriate"
        '
        'LeadStatusChange
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(601, 444)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblProbStts)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.rvLeadSttsDtl)
        Me.Controls.Add(Me.rvLeadStts)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LeadStatusChange"
        Me.Text = "Lead Status Selection List"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rvLeadStts As WeldaVan.UI.DataWindow.ReportViewer
    Friend WithEvents rvLeadSttsDtl As WeldaVan.UI.DataWindow.ReportViewer
    Friend WithEvents btnOK As WeldaVan.UI.Forms.Button
    Friend WithEvents btnCancel As WeldaVan.UI.Forms.Button
    Friend WithEvents lblProbStts As WeldaVan.UI.Forms.Label
End Class
