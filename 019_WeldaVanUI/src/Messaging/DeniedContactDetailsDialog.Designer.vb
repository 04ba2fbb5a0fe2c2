Namespace Messaging
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeniedContactDetailsDialog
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
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnSendAnyway = New System.Windows.Forms.Button()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.rvContacts = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.pctContact = New System.Windows.Forms.PictureBox()
        Me.btnDontSend = New System.Windows.Forms.Button()
        Me.lblRemainingContacts = New System.Windows.Forms.Label()
        CType(Me.pctContact, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(415, 353)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 24)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnSendAnyway
        '
        Me.btnSendAnyway.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSendAnyway.Location = New System.Drawing.Point(152, 353)
        Me.btnSendAnyway.Name = "btnSendAnyway"
        Me.btnSendAnyway.Size = New System.Drawing.Size(129, 24)
        Me.btnSendAnyway.TabIndex = 2
        Me.btnSendAnyway.Text = "&Send to them Anyway"
        Me.btnSendAnyway.UseVisualStyleBackColor = True
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo.Location = New System.Drawing.Point(50, 9)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(440, 32)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "The following contacts are marked as having opted out of being communicated with." &
    " How would you like to proceed?"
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
        Me.rvContacts.Location = New System.Drawing.Point(12, 47)
        Me.rvContacts.Name = "rvContacts"
        Me.rvContacts.Size = New System.Drawing.Size(478, 300)
        Me.rvContacts.StylesEnabled = True
        Me.rvContacts.TabIndex = 1
        '
        'pctContact
        '
        Me.pctContact.Image = My.Resources.Resources.Sender_Block
        Me.pctContact.Location = New System.Drawing.Point(12, 9)
        Me.pctContact.Name = "pctContact"
        Me.pctContact.Size = New System.Drawing.Size(32, 32)
        Me.pctContact.TabIndex = 4
        Me.pctContact.TabStop = False
        '
        'btnDontSend
        '
        Me.btnDontSend.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDontSend.Location = New System.Drawing.Point(287, 353)
        Me.btnDontSend.Name = "btnDontSend"
        Me.btnDontSend.Size = New System.Drawing.Size(122, 24)
        Me.btnDontSend.TabIndex = 3
        Me.btnDontSend.Text = "&Skip these Contacts"
        Me.btnDontSend.UseVisualStyleBackColor = True
        '
        'lblRemainingContacts
        '
        Me.lblRemainingContacts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRemainingContacts.ForeColor = System.Drawing.Color.Red
        Me.lblRemainingContacts.Location = New System.Drawing.Point(12, 353)
        Me.lblRemainingContacts.Name = "lblRemainingContacts"
        Me.lblRemainingContacts.Size = New System.Drawing.Size(134, 24)
        Me.lblRemainingContacts.TabIndex = 6
        Me.lblRemainingContacts.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DeniedContactDetailsDialog
        '
        Me.AcceptButton = Me.btnSendAnyway
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(502, 389)
        Me.Controls.Add(Me.lblRemainingContacts)
        Me.Controls.Add(Me.pctContact)
        Me.Controls.Add(Me.rvContacts)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.btnDontSend)
        Me.Controls.Add(Me.btnSendAnyway)
        Me.Controls.Add(Me.btnCancel)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinimumSize = New System.Drawing.Size(410, 349)
        Me.Name = "DeniedContactDetailsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Denied Contact Details"
        CType(Me.pctContact, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnCancel As Button
    Friend WithEvents btnSendAnyway As Button
    Friend WithEvents lblInfo As Label
    Friend WithEvents rvContacts As DataWindow.ReportViewer
    Friend WithEvents pctContact As PictureBox
    Friend WithEvents btnDontSend As Button
    Friend WithEvents lblRemainingContacts As Label
End Class
End Namespace
