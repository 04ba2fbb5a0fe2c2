Namespace CrmCore.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutDialog))
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.llblLicense = New System.Windows.Forms.LinkLabel()
        Me.btnSysteminfo = New System.Windows.Forms.Button()
        Me.btnTechSupp = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.lblPartOf = New System.Windows.Forms.Label()
        Me.txtCopyright = New WeldaVan.UI.Forms.TextBox()
        Me.SuspendLayout()
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Location = New System.Drawing.Point(12, 9)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(143, 13)
        Me.lblVersion.TabIndex = 0
        Me.lblVersion.Text = "Prospect CRM © ({version})"
        '
        'llblLicense
        '
        Me.llblLicense.AutoSize = True
        Me.llblLicense.Location = New System.Drawing.Point(12, 62)
        Me.llblLicense.Name = "llblLicense"
        Me.llblLicense.Size = New System.Drawing.Size(410, 13)
        Me.llblLicense.TabIndex = 2
        Me.llblLicense.TabStop = True
        Me.llblLicense.Text = "View the WeldaVan Terms and Conditions and Prospect 365 Terms of Service"
        '
        'btnSysteminfo
        '
        Me.btnSysteminfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSysteminfo.Location = New System.Drawing.Point(331, 267)
        Me.btnSysteminfo.Name = "btnSysteminfo"
        Me.btnSysteminfo.Size = New System.Drawing.Size(109, 23)
        Me.btnSysteminfo.TabIndex = 3
        Me.btnSysteminfo.Text = "&System Info..."
        Me.btnSysteminfo.UseVisualStyleBackColor = True
        '
        'btnTechSupp
        '
        Me.btnTechSupp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnTechSupp.Location = New System.Drawing.Point(331, 296)
        Me.btnTechSupp.Name = "btnTechSupp"
        Me.btnTechSupp.Size = New System.Drawing.Size(109, 23)
        Me.btnTechSupp.TabIndex = 4
        Me.btnTechSupp.Text = "&Tech Support..."
        Me.btnTechSupp.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOK.Location = New System.Drawing.Point(331, 238)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(109, 23)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'lblPartOf
        '
        Me.lblPartOf.AutoSize = True
        Me.lblPartOf.Location = New System.Drawing.Point(12, 28)
        Me.lblPartOf.Name = "lblPartOf"
        Me.lblPartOf.Size = New System.Drawing.Size(109, 13)
        Me.lblPartOf.TabIndex = 6
        Me.lblPartOf.Text = "Part of Prospect 365"
        '
        'txtCopyright
        '
        Me.txtCopyright.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCopyright.CompatibilityName = Nothing
        Me.txtCopyright.FullName = "TextBox1"
        Me.txtCopyright.Location = New System.Drawing.Point(12, 82)
        Me.txtCopyright.Multiline = True
        Me.txtCopyright.Name = "txtCopyright"
        Me.txtCopyright.ReadOnly = True
        Me.txtCopyright.Size = New System.Drawing.Size(428, 150)
        Me.txtCopyright.TabIndex = 7
        Me.txtCopyright.Text = "Copyright © WeldaVan Ltd 2016. All rights reserved. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "WeldaVan and Prosp" & _
            "ect are Registered European Trademarks of WeldaVan Ltd." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'AboutDialog
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnOK
        Me.ClientSize = New System.Drawing.Size(452, 339)
        Me.Controls.Add(Me.txtCopyright)
        Me.Controls.Add(Me.lblPartOf)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnTechSupp)
        Me.Controls.Add(Me.btnSysteminfo)
        Me.Controls.Add(Me.llblLicense)
        Me.Controls.Add(Me.lblVersion)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutDialog"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "About Prospect CRM"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents llblLicense As System.Windows.Forms.LinkLabel
    Friend WithEvents btnSysteminfo As System.Windows.Forms.Button
    Friend WithEvents btnTechSupp As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblPartOf As System.Windows.Forms.Label
    Friend WithEvents txtCopyright As WeldaVan.UI.Forms.TextBox
End Class
End Namespace
