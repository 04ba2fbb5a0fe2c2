Namespace CrmCore.UI.General
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NewRecordForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NewRecordForm))
        Me.rvMain = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.rvAddress = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.cbCancel = New WeldaVan.UI.Forms.Button()
        Me.cbOK = New WeldaVan.UI.Forms.Button()
        Me.grpNextAction = New System.Windows.Forms.GroupBox()
        Me.rbCreateQuoteOrder = New System.Windows.Forms.RadioButton()
        Me.rbCreateProblem = New System.Windows.Forms.RadioButton()
        Me.rbCreateLead = New System.Windows.Forms.RadioButton()
        Me.rbNoFurtherAction = New System.Windows.Forms.RadioButton()
        Me.rbBusiness = New System.Windows.Forms.RadioButton()
        Me.rbIndividual = New System.Windows.Forms.RadioButton()
        Me.grpNextAction.SuspendLayout()
        Me.SuspendLayout()
        '
        'rvMain
        '
        Me.rvMain.AllowFullRowSelect = True
        Me.rvMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rvMain.CompatibilityName = "dw_main"
        Me.rvMain.DrillDownEnabled = True
        Me.rvMain.FullName = "w_popup_newrecord.dw_main"
        Me.rvMain.Location = New System.Drawing.Point(12, 35)
        Me.rvMain.Name = "rvMain"
        Me.rvMain.Size = New System.Drawing.Size(706, 514)
        Me.rvMain.StylesEnabled = True
        Me.rvMain.TabIndex = 0
        '
        'rvAddress
        '
        Me.rvAddress.AllowFullRowSelect = True
        Me.rvAddress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rvAddress.CompatibilityName = "dw_address"
        Me.rvAddress.DrillDownEnabled = True
        Me.rvAddress.FullName = "w_popup_newrecord.dw_address"
        Me.rvAddress.Location = New System.Drawing.Point(724, 35)
        Me.rvAddress.Name = "rvAddress"
        Me.rvAddress.Size = New System.Drawing.Size(228, 344)
        Me.rvAddress.StylesEnabled = True
        Me.rvAddress.TabIndex = 1
        '
        'cbCancel
        '
        Me.cbCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbCancel.CompatibilityName = Nothing
        Me.cbCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cbCancel.FullName = "cbCancel"
        Me.cbCancel.Location = New System.Drawing.Point(877, 526)
        Me.cbCancel.Name = "cbCancel"
        Me.cbCancel.Size = New System.Drawing.Size(75, 23)
        Me.cbCancel.TabIndex = 2
        Me.cbCancel.Text = "Cancel"
        Me.cbCancel.UseVisualStyleBackColor = True
        '
        'cbOK
        '
        Me.cbOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbOK.CompatibilityName = Nothing
        Me.cbOK.FullName = "cbOK"
        Me.cbOK.Location = New System.Drawing.Point(796, 526)
        Me.cbOK.Name = "cbOK"
        Me.cbOK.Size = New System.Drawing.Size(75, 23)
        Me.cbOK.TabIndex = 3
        Me.cbOK.Text = "OK"
        Me.cbOK.UseVisualStyleBackColor = True
        '
        'grpNextAction
        '
        Me.grpNextAction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpNextAction.Controls.Add(Me.rbCreateQuoteOrder)
        Me.grpNextAction.Controls.Add(Me.rbCreateProblem)
        Me.grpNextAction.Controls.Add(Me.rbCreateLead)
        Me.grpNextAction.Controls.Add(Me.rbNoFurtherAction)
        Me.grpNextAction.Location = New System.Drawing.Point(724, 385)
        Me.grpNextAction.Name = "grpNextAction"
        Me.grpNextAction.Size = New System.Drawing.Size(228, 135)
        Me.grpNextAction.TabIndex = 4
        Me.grpNextAction.TabStop = False
        Me.grpNextAction.Text = "Next Action"
        '
        'rbCreateQuoteOrder
        '
        Me.rbCreateQuoteOrder.AutoSize = True
        Me.rbCreateQuoteOrder.Location = New System.Drawing.Point(16, 98)
        Me.rbCreateQuoteOrder.Name = "rbCreateQuoteOrder"
        Me.rbCreateQuoteOrder.Size = New System.Drawing.Size(198, 17)
        Me.rbCreateQuoteOrder.TabIndex = 3
        Me.rbCreateQuoteOrder.TabStop = True
        Me.rbCreateQuoteOrder.Text = "Create a Quote/Order (no project)"
        Me.rbCreateQuoteOrder.UseVisualStyleBackColor = True
        '
        'rbCreateProblem
        '
        Me.rbCreateProblem.AutoSize = True
        Me.rbCreateProblem.Location = New System.Drawing.Point(16, 75)
        Me.rbCreateProblem.Name = "rbCreateProblem"
        Me.rbCreateProblem.Size = New System.Drawing.Size(112, 17)
        Me.rbCreateProblem.TabIndex = 2
        Me.rbCreateProblem.TabStop = True
        Me.rbCreateProblem.Text = "Create a Problem"
        Me.rbCreateProblem.UseVisualStyleBackColor = True
        '
        'rbCreateLead
        '
        Me.rbCreateLead.AutoSize = True
        Me.rbCreateLead.Location = New System.Drawing.Point(16, 52)
        Me.rbCreateLead.Name = "rbCreateLead"
        Me.rbCreateLead.Size = New System.Drawing.Size(94, 17)
        Me.rbCreateLead.TabIndex = 1
        Me.rbCreateLead.TabStop = True
        Me.rbCreateLead.Text = "Create a Lead"
        Me.rbCreateLead.UseVisualStyleBackColor = True
        '
        'rbNoFurtherAction
        '
        Me.rbNoFurtherAction.AutoSize = True
        Me.rbNoFurtherAction.Checked = True
        Me.rbNoFurtherAction.Location = New System.Drawing.Point(16, 29)
        Me.rbNoFurtherAction.Name = "rbNoFurtherAction"
        Me.rbNoFurtherAction.Size = New System.Drawing.Size(114, 17)
        Me.rbNoFurtherAction.TabIndex = 0
        Me.rbNoFurtherAction.TabStop = True
        Me.rbNoFurtherAction.Text = "No further action"
        Me.rbNoFurtherAction.UseVisualStyleBackColor = True
        '
        'rbBusiness
        '
        Me.rbBusiness.AutoSize = True
        Me.rbBusiness.Location = New System.Drawing.Point(12, 12)
        Me.rbBusiness.Name = "rbBusiness"
        Me.rbBusiness.Size = New System.Drawing.Size(162, 17)
        Me.rbBusiness.TabIndex = 5
        Me.rbBusiness.TabStop = True
        Me.rbBusiness.Text = "Company/Division/Contact"
        Me.rbBusiness.UseVisualStyleBackColor = True
        '
        'rbIndividual
        '
        Me.rbIndividual.AutoSize = True
        Me.rbIndividual.Location = New System.Drawing.Point(208, 12)
        Me.rbIndividual.Name = "rbIndividual"
        Me.rbIndividual.Size = New System.Drawing.Size(76, 17)
        Me.rbIndividual.TabIndex = 6
        Me.rbIndividual.TabStop = True
        Me.rbIndividual.Text = "Individual"
        Me.rbIndividual.UseVisualStyleBackColor = True
        '
        'NewRecordForm
        '
        Me.AcceptButton = Me.cbOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cbCancel
        Me.ClientSize = New System.Drawing.Size(964, 561)
        Me.CompatibilityName = "w_popup_newrecord"
        Me.Controls.Add(Me.rbIndividual)
        Me.Controls.Add(Me.rbBusiness)
        Me.Controls.Add(Me.grpNextAction)
        Me.Controls.Add(Me.cbOK)
        Me.Controls.Add(Me.cbCancel)
        Me.Controls.Add(Me.rvAddress)
        Me.Controls.Add(Me.rvMain)
        Me.FullName = "w_popup_newrecord"
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "NewRecordForm"
        Me.Text = "New Record"
        Me.grpNextAction.ResumeLayout(False)
        Me.grpNextAction.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rvMain As WeldaVan.UI.DataWindow.ReportViewer
    Friend WithEvents rvAddress As WeldaVan.UI.DataWindow.ReportViewer
    Friend WithEvents cbCancel As WeldaVan.UI.Forms.Button
    Friend WithEvents cbOK As WeldaVan.UI.Forms.Button
    Friend WithEvents grpNextAction As System.Windows.Forms.GroupBox
    Friend WithEvents rbCreateQuoteOrder As System.Windows.Forms.RadioButton
    Friend WithEvents rbCreateProblem As System.Windows.Forms.RadioButton
    Friend WithEvents rbCreateLead As System.Windows.Forms.RadioButton
    Friend WithEvents rbNoFurtherAction As System.Windows.Forms.RadioButton
    Friend WithEvents rbBusiness As System.Windows.Forms.RadioButton
    Friend WithEvents rbIndividual As System.Windows.Forms.RadioButton
End Class
End Namespace
