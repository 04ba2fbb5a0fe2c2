Namespace Messaging
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MissingContactDetailsDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MissingContactDetailsDialog))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.rvContacts = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.pctContact = New System.Windows.Forms.PictureBox()
        Me.btnSkip = New System.Windows.Forms.Button()
        Me.lblRemainingContacts = New System.Windows.Forms.Label()
        CType(Me.pctContact, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(427, 299)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 24)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnUpdate
        '
        Me.btnUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUpdate.Location = New System.Drawing.Point(171, 299)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(123, 24)
        Me.btnUpdate.TabIndex = 2
        Me.btnUpdate.Text = "&Update and Refresh"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo.Location = New System.Drawing.Point(50, 9)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(452, 45)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = resources.GetString("lblInfo.Text")
        '
        'rvContacts
        '
        Me.rvContacts.AllowFullRowSelect = True
        Me.rvContacts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rvContacts.CompatibilityName = Nothing
        Me.rvContacts.DrillDownEnabled = False
        Me.rvContacts.FullName = "ReportViewer"
        Me.rvContacts.Location = New System.Drawing.Point(12, 57)
        Me.rvContacts.Name = "rvContacts"
        Me.rvContacts.Size = New System.Drawing.Size(490, 236)
        Me.rvContacts.StylesEnabled = True
        Me.rvContacts.TabIndex = 1
        '
        'pctContact
        '
        Me.pctContact.Location = New System.Drawing.Point(12, 9)
        Me.pctContact.Name = "pctContact"
        Me.pctContact.Size = New System.Drawing.Size(32, 32)
        Me.pctContact.TabIndex = 4
        Me.pctContact.TabStop = False
        '
        'btnSkip
        '
        Me.btnSkip.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSkip.Location = New System.Drawing.Point(300, 299)
        Me.btnSkip.Name = "btnSkip"
        Me.btnSkip.Size = New System.Drawing.Size(121, 24)
        Me.btnSkip.TabIndex = 2
        Me.btnSkip.Text = "&Skip these Contacts"
        Me.btnSkip.UseVisualStyleBackColor = True
        '
        'lblRemainingContacts
        '
        Me.lblRemainingContacts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRemainingContacts.ForeColor = System.Drawing.Color.Red
        Me.lblRemainingContacts.Location = New System.Drawing.Point(12, 299)
        Me.lblRemainingContacts.Name = "lblRemainingContacts"
        Me.lblRemainingContacts.Size = New System.Drawing.Size(153, 24)
        Me.lblRemainingContacts.TabIndex = 5
        Me.lblRemainingContacts.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MissingContactDetailsDialog
        '
        Me.AcceptButton = Me.btnUpdate
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(514, 335)
        Me.Controls.Add(Me.lblRemainingContacts)
        Me.Controls.Add(Me.pctContact)
        Me.Controls.Add(Me.rvContacts)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.btnSkip)
        Me.Controls.Add(Me.btnUpdate)
        Me.Controls.Add(Me.btnCancel)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinimumSize = New System.Drawing.Size(530, 349)
        Me.Name = "MissingContactDetailsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Missing Contact Details"
        CType(Me.pctContact, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents rvContacts As WeldaVan.UI.DataWindow.ReportViewer
    Friend WithEvents pctContact As System.Windows.Forms.PictureBox
    Friend WithEvents btnSkip As System.Windows.Forms.Button
    Friend WithEvents lblRemainingContacts As System.Windows.Forms.Label

End Class
End Namespace
