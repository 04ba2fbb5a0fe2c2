<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeliveryAddressForm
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
        Me.components = New System.ComponentModel.Container()
        Me.rvMain = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.lblTitle = New WeldaVan.UI.Forms.Label()
        Me.cbCancel = New WeldaVan.UI.Forms.Button()
        Me.cbOK = New WeldaVan.UI.Forms.Button()
        Me.cm_DeliveryOptions = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mi_ThisDivision = New System.Windows.Forms.ToolStripMenuItem()
        Me.mi_AnotherDivision = New System.Windows.Forms.ToolStripMenuItem()
        Me.mi_ThisContact = New System.Windows.Forms.ToolStripMenuItem()
        Me.mi_AnotherContact = New System.Windows.Forms.ToolStripMenuItem()
        Me.mi_AlternateLocationForThisDivision = New System.Windows.Forms.ToolStripMenuItem()
        Me.mi_AlternateLocationForAnotherDivision = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbDeliverTo = New WeldaVan.UI.Forms.Button()
        Me.SuspendLayout()
        '
        'rvMain
        '
        Me.rvMain.AllowFullRowSelect = true
        Me.rvMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right,System.Windows.Forms.AnchorStyles)
        Me.rvMain.DrillDownEnabled = true
        Me.rvMain.Location = New System.Drawing.Point(12, 36)
        Me.rvMain.Name = "rvMain"
        Me.rvMain.Size = New System.Drawing.Size(554, 240)
        Me.rvMain.StylesEnabled = true
        Me.rvMain.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = true
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblTitle.Location = New System.Drawing.Point(9, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(172, 13)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Text = "Please enter the delivery address:"
        '
        'cbCancel
        '
        Me.cbCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cbCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cbCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.cbCancel.Location = New System.Drawing.Point(491, 282)
        Me.cbCancel.Name = "cbCancel"
        Me.cbCancel.Size = New System.Drawing.Size(75, 29)
        Me.cbCancel.TabIndex = 2
        Me.cbCancel.Text = "&Cancel"
        Me.cbCancel.UseVisualStyleBackColor = true
        '
        'cbOK
        '
        Me.cbOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cbOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.cbOK.Location = New System.Drawing.Point(410, 282)
        Me.cbOK.Name = "cbOK"
        Me.cbOK.Size = New System.Drawing.Size(75, 29)
        Me.cbOK.TabIndex = 3
        Me.cbOK.Text = "&OK"
        Me.cbOK.UseVisualStyleBackColor = true
        '
        'mi_ThisDivision
        '
        Me.mi_ThisDivision.Name = "mi_ThisDivision"
        Me.mi_ThisDivision.Size = New System.Drawing.Size(275, 22)
        Me.mi_ThisDivision.Text = "This Division"
        '
        'mi_AnotherDivision
        '
        Me.mi_AnotherDivision.Name = "mi_AnotherDivision"
        Me.mi_AnotherDivision.Size = New System.Drawing.Size(275, 22)
        Me.mi_AnotherDivision.Text = "Another Division"
        '
        'mi_ThisContact
        '
        Me.mi_ThisContact.Name = "mi_ThisContact"
        Me.mi_ThisContact.Size = New System.Drawing.Size(275, 22)
        Me.mi_ThisContact.Text = "This Contact"
        '
        'mi_AnotherContact
        '
        Me.mi_AnotherContact.Name = "mi_AnotherContact"
        Me.mi_AnotherContact.Size = New System.Drawing.Size(275, 22)
        Me.mi_AnotherContact.Text = "Another Contact"
        '
        'mi_AlternateLocationForThisDivision
        '
        Me.mi_AlternateLocationForThisDivision.Name = "mi_AlternateLocationForThisDivision"
        Me.mi_AlternateLocationForThisDivision.Size = New System.Drawing.Size(275, 22)
        Me.mi_AlternateLocationForThisDivision.Text = "Alternate location for this division"
        Me.mi_AlternateLocationForThisDivision.Visible = false
        '
        'mi_AlternateLocationForAnotherDivision
        '
        Me.mi_AlternateLocationForAnotherDivision.Name = "mi_AlternateLocationForAnotherDivision"
        Me.mi_AlternateLocationForAnotherDivision.Size = New System.Drawing.Size(275, 22)
        Me.mi_AlternateLocationForAnotherDivision.Text = "Alternate location for another Division"
        Me.mi_AlternateLocationForAnotherDivision.Visible = false
        '
        'cbDeliverTo
        '
        Me.cbDeliverTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.cbDeliverTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.cbDeliverTo.Location = New System.Drawing.Point(12, 282)
        Me.cbDeliverTo.Name = "cbDeliverTo"
        Me.cbDeliverTo.Size = New System.Drawing.Size(84, 29)
        Me.cbDeliverTo.TabIndex = 6
        Me.cbDeliverTo.Text = "&Deliver To..."
        Me.cbDeliverTo.UseVisualStyleBackColor = true
        '
        'DeliveryAddressForm
        '
        Me.AcceptButton = Me.cbOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cbCancel
        Me.ClientSize = New System.Drawing.Size(578, 322)
        Me.Controls.Add(Me.cbDeliverTo)
        Me.Controls.Add(Me.cbOK)
        Me.Controls.Add(Me.cbCancel)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.rvMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "DeliveryAddressForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Delivery Address"
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents rvMain As WeldaVan.UI.DataWindow.ReportViewer
    Friend WithEvents lblTitle As WeldaVan.UI.Forms.Label
    Friend WithEvents cbCancel As WeldaVan.UI.Forms.Button
    Friend WithEvents cbOK As WeldaVan.UI.Forms.Button
    Friend WithEvents cm_DeliveryOptions As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mi_ThisDivision As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mi_AnotherDivision As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mi_ThisContact As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mi_AnotherContact As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mi_AlternateLocationForThisDivision As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mi_AlternateLocationForAnotherDivision As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbDeliverTo As WeldaVan.UI.Forms.Button
End Class
