<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProblemStatusChange
    Inherits UI.Forms.BaseForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProblemStatusChange))
        Me.rvProbStts = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.rvProbSttsDtl = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.btnOK = New WeldaVan.UI.Forms.Button()
        Me.btnCancel = New WeldaVan.UI.Forms.Button()
        Me.lblProbStts = New WeldaVan.UI.Forms.Label()
        Me.SuspendLayout()
        '
        'rvProbStts
        '
        Me.rvProbStts.AllowFullRowSelect = True
        Me.rvProbStts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rvProbStts.CompatibilityName = "dw_list"
        Me.rvProbStts.DrillDownEnabled = True
        Me.rvProbStts.FullName = "w_response_select_probstts.dw_list"
        Me.rvProbStts.Location = New System.Drawing.Point(12, 33)
        Me.rvProbStts.Name = "rvProbStts"
        Me.rvProbStts.Size = New System.Drawing.Size(240, 399)
        Me.rvProbStts.StylesEnabled = True
        Me.rvProbStts.TabIndex = 0
        '
        'rvProbSttsDtl
        '
        Me.rvProbSttsDtl.AllowFullRowSelect = True
        Me.rvProbSttsDtl.CompatibilityName = "dw_list"
        Me.rvProbSttsDtl.DrillDownEnabled = True
        Me.rvProbSttsDtl.FullName = "w_response_select_probstts.dw_linked"
        Me.rvProbSttsDtl.Location = New System.Drawing.Point(258, 33)
        Me.rvProbSttsDtl.Name = "rvProbSttsDtl"
        Me.rvProbSttsDtl.Size = New System.Drawing.Size(240, 399)
        Me.rvProbSttsDtl.StylesEnabled = True
        Me.rvProbSttsDtl.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.CompatibilityName = Nothing
        Me.btnOK.FullName = "w_response_select_probstts.cb_ok"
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
        Me.btnCancel.FullName = "w_response_select_probstts.cb_cancel"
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
        'ProblemStatusChange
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
        Me.Controls.Add(Me.rvProbSttsDtl)
        Me.Controls.Add(Me.rvProbStts)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ProblemStatusChange"
        Me.Text = "Problem Status Selection List"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rvProbStts As UI.DataWindow.ReportViewer
    Friend WithEvents rvProbSttsDtl As UI.DataWindow.ReportViewer
    Friend WithEvents btnOK As UI.Forms.Button
    Friend WithEvents btnCancel As UI.Forms.Button
    Friend WithEvents lblProbStts As UI.Forms.Label
End Class
