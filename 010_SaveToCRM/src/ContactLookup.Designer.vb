<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ContactLookup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ContactLookup))
        Me.txtTo = New System.Windows.Forms.TextBox()
        Me.txtCC = New System.Windows.Forms.TextBox()
        Me.txtBCC = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnTo = New System.Windows.Forms.Button()
        Me.btnCC = New System.Windows.Forms.Button()
        Me.btnBCC = New System.Windows.Forms.Button()
        Me.ContactSearchReportControl = New WeldaVan.UI.CRM.Search.Controls.SearchControl()
        Me.SuspendLayout()
        '
        'txtTo
        '
        Me.txtTo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTo.Location = New System.Drawing.Point(81, 263)
        Me.txtTo.Name = "txtTo"
        Me.txtTo.Size = New System.Drawing.Size(577, 22)
        Me.txtTo.TabIndex = 0
        '
        'txtCC
        '
        Me.txtCC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCC.Location = New System.Drawing.Point(81, 295)
        Me.txtCC.Name = "txtCC"
        Me.txtCC.Size = New System.Drawing.Size(577, 22)
        Me.txtCC.TabIndex = 1
        '
        'txtBCC
        '
        Me.txtBCC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBCC.Location = New System.Drawing.Point(81, 327)
        Me.txtBCC.Name = "txtBCC"
        Me.txtBCC.Size = New System.Drawing.Size(577, 22)
        Me.txtBCC.TabIndex = 2
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(470, 359)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(91, 27)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(567, 359)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(91, 27)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnTo
        '
        Me.btnTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnTo.Location = New System.Drawing.Point(12, 263)
        Me.btnTo.Name = "btnTo"
        Me.btnTo.Size = New System.Drawing.Size(63, 26)
        Me.btnTo.TabIndex = 6
        Me.btnTo.Text = "To - >"
        Me.btnTo.UseVisualStyleBackColor = True
        '
        'btnCC
        '
        Me.btnCC.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCC.Location = New System.Drawing.Point(12, 295)
        Me.btnCC.Name = "btnCC"
        Me.btnCC.Size = New System.Drawing.Size(63, 26)
        Me.btnCC.TabIndex = 7
        Me.btnCC.Text = "Cc - >"
        Me.btnCC.UseVisualStyleBackColor = True
        '
        'btnBCC
        '
        Me.btnBCC.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnBCC.Location = New System.Drawing.Point(12, 327)
        Me.btnBCC.Name = "btnBCC"
        Me.btnBCC.Size = New System.Drawing.Size(63, 26)
        Me.btnBCC.TabIndex = 8
        Me.btnBCC.Text = "Bcc - >"
        Me.btnBCC.UseVisualStyleBackColor = True
        '
        'ContactSearchReportControl
        '
        Me.ContactSearchReportControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.ContactSearchReportControl.BackColor = System.Drawing.Color.White
        Me.ContactSearchReportControl.CompatibilityName = Nothing
        Me.ContactSearchReportControl.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ContactSearchReportControl.FullName = "SearchControl"
        Me.ContactSearchReportControl.IsBaseControl = True
        Me.ContactSearchReportControl.Location = New System.Drawing.Point(-2, -1)
        Me.ContactSearchReportControl.MultiSelect = False
        Me.ContactSearchReportControl.Name = "ContactSearchReportControl"
        Me.ContactSearchReportControl.Size = New System.Drawing.Size(672, 258)
        Me.ContactSearchReportControl.TabIndex = 9
        '
        'ContactLookup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(670, 398)
        Me.Controls.Add(Me.ContactSearchReportControl)
        Me.Controls.Add(Me.btnBCC)
        Me.Controls.Add(Me.btnCC)
        Me.Controls.Add(Me.btnTo)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtBCC)
        Me.Controls.Add(Me.txtCC)
        Me.Controls.Add(Me.txtTo)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ContactLookup"
        Me.Text = "CRM Contact Lookup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtTo As System.Windows.Forms.TextBox
    Friend WithEvents txtCC As System.Windows.Forms.TextBox
    Friend WithEvents txtBCC As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnTo As System.Windows.Forms.Button
    Friend WithEvents btnCC As System.Windows.Forms.Button
    Friend WithEvents btnBCC As System.Windows.Forms.Button
    Friend WithEvents ContactSearchReportControl As WeldaVan.UI.CRM.Search.Controls.SearchControl
End Class
