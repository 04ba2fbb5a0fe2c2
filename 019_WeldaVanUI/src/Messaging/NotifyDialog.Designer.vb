Namespace Messaging
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NotifyDialog
Inherits Forms.BaseForm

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
        Me.spcMain = New System.Windows.Forms.SplitContainer()
        Me.pnlRecipients = New System.Windows.Forms.Panel()
        Me.rvContacts = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.pnlRecipientsHeader = New System.Windows.Forms.Panel()
        Me.pctContact = New System.Windows.Forms.PictureBox()
        Me.lblRecipients = New System.Windows.Forms.Label()
        Me.pnlRecipientsButtons = New System.Windows.Forms.Panel()
        Me.lblContacts = New System.Windows.Forms.Label()
        Me.btnSelectNone = New System.Windows.Forms.Button()
        Me.btnSelectAll = New System.Windows.Forms.Button()
        Me.pnlSms = New System.Windows.Forms.Panel()
        Me.txtSms = New System.Windows.Forms.TextBox()
        Me.pnlEmail = New System.Windows.Forms.Panel()
        Me.txtEmail = New WeldaVan.UI.Forms.EmbeddedHtmlEditor()
        Me.pnlSubject = New System.Windows.Forms.Panel()
        Me.txtSubjectLine = New WeldaVan.UI.Forms.PlaceholderTextBox()
        Me.lblSubject = New System.Windows.Forms.Label()
        Me.pnlMessageHeader = New System.Windows.Forms.Panel()
        Me.pctAttachment = New System.Windows.Forms.PictureBox()
        Me.pctMessage = New System.Windows.Forms.PictureBox()
        Me.lblCount = New System.Windows.Forms.Label()
        Me.btnMergeFields = New System.Windows.Forms.Button()
        Me.btnLoadTemplate = New System.Windows.Forms.Button()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.rdoSms = New System.Windows.Forms.RadioButton()
        Me.rdoEmail = New System.Windows.Forms.RadioButton()
        Me.pnlMessageButtons = New System.Windows.Forms.Panel()
        Me.chkSaveDocument = New System.Windows.Forms.CheckBox()
        Me.btnPreview = New System.Windows.Forms.Button()
        Me.btnSend = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.mnuMain = New System.Windows.Forms.MenuStrip()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSelectAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlFromName = New System.Windows.Forms.Panel()
        Me.txtFromName = New WeldaVan.UI.Forms.PlaceholderTextBox()
        Me.lblFromName = New System.Windows.Forms.Label()
        Me.pnlFromAddress = New System.Windows.Forms.Panel()
        Me.txtFromAddress = New WeldaVan.UI.Forms.PlaceholderTextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        CType(Me.spcMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcMain.Panel1.SuspendLayout()
        Me.spcMain.Panel2.SuspendLayout()
        Me.spcMain.SuspendLayout()
        Me.pnlRecipients.SuspendLayout()
        Me.pnlRecipientsHeader.SuspendLayout()
        CType(Me.pctContact, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRecipientsButtons.SuspendLayout()
        Me.pnlSms.SuspendLayout()
        Me.pnlEmail.SuspendLayout()
        Me.pnlSubject.SuspendLayout()
        Me.pnlMessageHeader.SuspendLayout()
        CType(Me.pctAttachment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pctMessage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMessageButtons.SuspendLayout()
        Me.mnuMain.SuspendLayout()
        Me.pnlFromName.SuspendLayout()
        Me.pnlFromAddress.SuspendLayout()
        Me.SuspendLayout()
        '
        'spcMain
        '
        Me.spcMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcMain.Location = New System.Drawing.Point(0, 0)
        Me.spcMain.Name = "spcMain"
        '
        'spcMain.Panel1
        '
        Me.spcMain.Panel1.Controls.Add(Me.pnlRecipients)
        Me.spcMain.Panel1.Controls.Add(Me.pnlRecipientsHeader)
        Me.spcMain.Panel1.Controls.Add(Me.pnlRecipientsButtons)
        Me.spcMain.Panel1MinSize = 331
        '
        'spcMain.Panel2
        '
        Me.spcMain.Panel2.Controls.Add(Me.pnlSms)
        Me.spcMain.Panel2.Controls.Add(Me.pnlEmail)
        Me.spcMain.Panel2.Controls.Add(Me.pnlMessageHeader)
        Me.spcMain.Panel2.Controls.Add(Me.pnlMessageButtons)
        Me.spcMain.Panel2MinSize = 422
        Me.spcMain.Size = New System.Drawing.Size(911, 464)
        Me.spcMain.SplitterDistance = 352
        Me.spcMain.TabIndex = 5
        '
        'pnlRecipients
        '
        Me.pnlRecipients.Controls.Add(Me.rvContacts)
        Me.pnlRecipients.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRecipients.Location = New System.Drawing.Point(0, 42)
        Me.pnlRecipients.Name = "pnlRecipients"
        Me.pnlRecipients.Padding = New System.Windows.Forms.Padding(0, 0, 1, 0)
        Me.pnlRecipients.Size = New System.Drawing.Size(352, 387)
        Me.pnlRecipients.TabIndex = 4
        '
        'rvContacts
        '
        Me.rvContacts.AllowFullRowSelect = True
        Me.rvContacts.CompatibilityName = Nothing
        Me.rvContacts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rvContacts.DrillDownEnabled = False
        Me.rvContacts.FullName = "ReportViewer"
        Me.rvContacts.Location = New System.Drawing.Point(0, 0)
        Me.rvContacts.Name = "rvContacts"
        Me.rvContacts.Size = New System.Drawing.Size(351, 387)
        Me.rvContacts.StylesEnabled = True
        Me.rvContacts.TabIndex = 0
        '
        'pnlRecipientsHeader
        '
        Me.pnlRecipientsHeader.Controls.Add(Me.pctContact)
        Me.pnlRecipientsHeader.Controls.Add(Me.lblRecipients)
        Me.pnlRecipientsHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlRecipientsHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlRecipientsHeader.Name = "pnlRecipientsHeader"
        Me.pnlRecipientsHeader.Size = New System.Drawing.Size(352, 42)
        Me.pnlRecipientsHeader.TabIndex = 0
        '
        'pctContact
        '
        Me.pctContact.Location = New System.Drawing.Point(6, 5)
        Me.pctContact.Name = "pctContact"
        Me.pctContact.Size = New System.Drawing.Size(32, 32)
        Me.pctContact.TabIndex = 2
        Me.pctContact.TabStop = False
        '
        'lblRecipients
        '
        Me.lblRecipients.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRecipients.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRecipients.Location = New System.Drawing.Point(44, 5)
        Me.lblRecipients.Name = "lblRecipients"
        Me.lblRecipients.Size = New System.Drawing.Size(300, 32)
        Me.lblRecipients.TabIndex = 0
        Me.lblRecipients.Text = "Recipients"
        Me.lblRecipients.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlRecipientsButtons
        '
        Me.pnlRecipientsButtons.Controls.Add(Me.lblContacts)
        Me.pnlRecipientsButtons.Controls.Add(Me.btnSelectNone)
        Me.pnlRecipientsButtons.Controls.Add(Me.btnSelectAll)
        Me.pnlRecipientsButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlRecipientsButtons.Location = New System.Drawing.Point(0, 429)
        Me.pnlRecipientsButtons.Name = "pnlRecipientsButtons"
        Me.pnlRecipientsButtons.Size = New System.Drawing.Size(352, 35)
        Me.pnlRecipientsButtons.TabIndex = 1
        '
        'lblContacts
        '
        Me.lblContacts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblContacts.AutoEllipsis = True
        Me.lblContacts.Location = New System.Drawing.Point(6, 6)
        Me.lblContacts.Name = "lblContacts"
        Me.lblContacts.Size = New System.Drawing.Size(167, 24)
        Me.lblContacts.TabIndex = 0
        Me.lblContacts.Text = "{0} contact(s) / {1} selected"
        Me.lblContacts.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnSelectNone
        '
        Me.btnSelectNone.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelectNone.Location = New System.Drawing.Point(265, 6)
        Me.btnSelectNone.Name = "btnSelectNone"
        Me.btnSelectNone.Size = New System.Drawing.Size(82, 24)
        Me.btnSelectNone.TabIndex = 2
        Me.btnSelectNone.Text = "Select &None"
        Me.btnSelectNone.UseVisualStyleBackColor = True
        '
        'btnSelectAll
        '
        Me.btnSelectAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelectAll.Location = New System.Drawing.Point(178, 6)
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.Size = New System.Drawing.Size(82, 24)
        Me.btnSelectAll.TabIndex = 1
        Me.btnSelectAll.Text = "Select &All"
        Me.btnSelectAll.UseVisualStyleBackColor = True
        '
        'pnlSms
        '
        Me.pnlSms.Controls.Add(Me.txtSms)
        Me.pnlSms.Location = New System.Drawing.Point(7, 101)
        Me.pnlSms.Name = "pnlSms"
        Me.pnlSms.Padding = New System.Windows.Forms.Padding(1, 0, 0, 0)
        Me.pnlSms.Size = New System.Drawing.Size(93, 322)
        Me.pnlSms.TabIndex = 3
        '
        'txtSms
        '
        Me.txtSms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSms.Location = New System.Drawing.Point(1, 0)
        Me.txtSms.Multiline = True
        Me.txtSms.Name = "txtSms"
        Me.txtSms.Size = New System.Drawing.Size(92, 322)
        Me.txtSms.TabIndex = 1
        '
        'pnlEmail
        '
        Me.pnlEmail.Controls.Add(Me.txtEmail)
        Me.pnlEmail.Controls.Add(Me.pnlSubject)
        Me.pnlEmail.Controls.Add(Me.pnlFromAddress)
        Me.pnlEmail.Controls.Add(Me.pnlFromName)
        Me.pnlEmail.Location = New System.Drawing.Point(105, 101)
        Me.pnlEmail.Name = "pnlEmail"
        Me.pnlEmail.Padding = New System.Windows.Forms.Padding(1, 0, 0, 0)
        Me.pnlEmail.Size = New System.Drawing.Size(444, 322)
        Me.pnlEmail.TabIndex = 4
        '
        'txtEmail
        '
        Me.txtEmail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEmail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtEmail.Location = New System.Drawing.Point(1, 35)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Placeholder = "Enter your message..."
        Me.txtEmail.Size = New System.Drawing.Size(443, 287)
        Me.txtEmail.TabIndex = 1
        '
        'pnlSubject
        '
        Me.pnlSubject.Controls.Add(Me.txtSubjectLine)
        Me.pnlSubject.Controls.Add(Me.lblSubject)
        Me.pnlSubject.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlSubject.Location = New System.Drawing.Point(1, 0)
        Me.pnlSubject.Name = "pnlSubject"
        Me.pnlSubject.Padding = New System.Windows.Forms.Padding(2)
        Me.pnlSubject.Size = New System.Drawing.Size(443, 35)
        Me.pnlSubject.TabIndex = 0
        '
        'txtSubjectLine
        '
        Me.txtSubjectLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSubjectLine.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtSubjectLine.CompatibilityName = Nothing
        Me.txtSubjectLine.Font = New System.Drawing.Font("Segoe UI", 9.75!)
        Me.txtSubjectLine.FullName = "txtSubjectLine"
        Me.txtSubjectLine.Location = New System.Drawing.Point(105, 8)
        Me.txtSubjectLine.Name = "txtSubjectLine"
        Me.txtSubjectLine.Placeholder = "Enter the subject line..."
        Me.txtSubjectLine.Size = New System.Drawing.Size(333, 18)
        Me.txtSubjectLine.TabIndex = 1
        '
        'lblSubject
        '
        Me.lblSubject.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblSubject.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.lblSubject.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.lblSubject.Location = New System.Drawing.Point(2, 3)
        Me.lblSubject.Name = "lblSubject"
        Me.lblSubject.Size = New System.Drawing.Size(97, 26)
        Me.lblSubject.TabIndex = 0
        Me.lblSubject.Text = "Subject"
        Me.lblSubject.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlMessageHeader
        '
        Me.pnlMessageHeader.Controls.Add(Me.pctAttachment)
        Me.pnlMessageHeader.Controls.Add(Me.pctMessage)
        Me.pnlMessageHeader.Controls.Add(Me.lblCount)
        Me.pnlMessageHeader.Controls.Add(Me.btnMergeFields)
        Me.pnlMessageHeader.Controls.Add(Me.btnLoadTemplate)
        Me.pnlMessageHeader.Controls.Add(Me.lblMessage)
        Me.pnlMessageHeader.Controls.Add(Me.rdoSms)
        Me.pnlMessageHeader.Controls.Add(Me.rdoEmail)
        Me.pnlMessageHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMessageHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlMessageHeader.Name = "pnlMessageHeader"
        Me.pnlMessageHeader.Size = New System.Drawing.Size(555, 95)
        Me.pnlMessageHeader.TabIndex = 0
        '
        'pctAttachment
        '
        Me.pctAttachment.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pctAttachment.Image = My.Resources.Resources.Attachment
        Me.pctAttachment.Location = New System.Drawing.Point(517, 6)
        Me.pctAttachment.Name = "pctAttachment"
        Me.pctAttachment.Size = New System.Drawing.Size(32, 32)
        Me.pctAttachment.TabIndex = 2
        Me.pctAttachment.TabStop = False
        Me.ToolTip.SetToolTip(Me.pctAttachment, "This document template has a PDF attachment.")
        Me.pctAttachment.Visible = False
        '
        'pctMessage
        '
        Me.pctMessage.Location = New System.Drawing.Point(6, 6)
        Me.pctMessage.Name = "pctMessage"
        Me.pctMessage.Size = New System.Drawing.Size(32, 32)
        Me.pctMessage.TabIndex = 2
        Me.pctMessage.TabStop = False
        '
        'lblCount
        '
        Me.lblCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCount.AutoEllipsis = True
        Me.lblCount.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCount.Location = New System.Drawing.Point(446, 42)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(106, 48)
        Me.lblCount.TabIndex = 5
        Me.lblCount.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'btnMergeFields
        '
        Me.btnMergeFields.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMergeFields.Image = My.Resources.Resources.Field
        Me.btnMergeFields.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnMergeFields.Location = New System.Drawing.Point(126, 65)
        Me.btnMergeFields.Name = "btnMergeFields"
        Me.btnMergeFields.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.btnMergeFields.Size = New System.Drawing.Size(109, 24)
        Me.btnMergeFields.TabIndex = 4
        Me.btnMergeFields.Text = "Merge &Fields..."
        Me.btnMergeFields.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnMergeFields.UseVisualStyleBackColor = True
        '
        'btnLoadTemplate
        '
        Me.btnLoadTemplate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnLoadTemplate.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnLoadTemplate.Location = New System.Drawing.Point(6, 65)
        Me.btnLoadTemplate.Name = "btnLoadTemplate"
        Me.btnLoadTemplate.Size = New System.Drawing.Size(115, 24)
        Me.btnLoadTemplate.TabIndex = 3
        Me.btnLoadTemplate.Text = "Load &Template..."
        Me.btnLoadTemplate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnLoadTemplate.UseVisualStyleBackColor = True
        '
        'lblMessage
        '
        Me.lblMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMessage.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(44, 6)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(467, 32)
        Me.lblMessage.TabIndex = 0
        Me.lblMessage.Text = "Message (No Template)"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rdoSms
        '
        Me.rdoSms.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rdoSms.AutoSize = True
        Me.rdoSms.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoSms.Location = New System.Drawing.Point(62, 41)
        Me.rdoSms.Name = "rdoSms"
        Me.rdoSms.Size = New System.Drawing.Size(52, 21)
        Me.rdoSms.TabIndex = 2
        Me.rdoSms.Text = "SMS"
        Me.rdoSms.UseVisualStyleBackColor = True
        '
        'rdoEmail
        '
        Me.rdoEmail.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rdoEmail.AutoSize = True
        Me.rdoEmail.Checked = True
        Me.rdoEmail.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoEmail.Location = New System.Drawing.Point(6, 41)
        Me.rdoEmail.Name = "rdoEmail"
        Me.rdoEmail.Size = New System.Drawing.Size(57, 21)
        Me.rdoEmail.TabIndex = 1
        Me.rdoEmail.TabStop = True
        Me.rdoEmail.Text = "Email"
        Me.rdoEmail.UseVisualStyleBackColor = True
        '
        'pnlMessageButtons
        '
        Me.pnlMessageButtons.Controls.Add(Me.chkSaveDocument)
        Me.pnlMessageButtons.Controls.Add(Me.btnPreview)
        Me.pnlMessageButtons.Controls.Add(Me.btnSend)
        Me.pnlMessageButtons.Controls.Add(Me.btnCancel)
        Me.pnlMessageButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlMessageButtons.Location = New System.Drawing.Point(0, 429)
        Me.pnlMessageButtons.Name = "pnlMessageButtons"
        Me.pnlMessageButtons.Size = New System.Drawing.Size(555, 35)
        Me.pnlMessageButtons.TabIndex = 1
        '
        'chkSaveDocument
        '
        Me.chkSaveDocument.AutoSize = True
        Me.chkSaveDocument.Checked = True
        Me.chkSaveDocument.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSaveDocument.Location = New System.Drawing.Point(6, 9)
        Me.chkSaveDocument.Name = "chkSaveDocument"
        Me.chkSaveDocument.Size = New System.Drawing.Size(156, 17)
        Me.chkSaveDocument.TabIndex = 0
        Me.chkSaveDocument.Text = "Save Document into CRM"
        Me.chkSaveDocument.UseVisualStyleBackColor = True
        '
        'btnPreview
        '
        Me.btnPreview.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPreview.Image = My.Resources.Resources.PreviewMessage16
        Me.btnPreview.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPreview.Location = New System.Drawing.Point(316, 7)
        Me.btnPreview.Name = "btnPreview"
        Me.btnPreview.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.btnPreview.Size = New System.Drawing.Size(75, 24)
        Me.btnPreview.TabIndex = 1
        Me.btnPreview.Text = "&Preview"
        Me.btnPreview.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnPreview.UseVisualStyleBackColor = True
        '
        'btnSend
        '
        Me.btnSend.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSend.Location = New System.Drawing.Point(395, 7)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(75, 24)
        Me.btnSend.TabIndex = 2
        Me.btnSend.Text = "&Send"
        Me.btnSend.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(474, 7)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 24)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditToolStripMenuItem})
        Me.mnuMain.Location = New System.Drawing.Point(0, 0)
        Me.mnuMain.Name = "mnuMain"
        Me.mnuMain.Size = New System.Drawing.Size(911, 24)
        Me.mnuMain.TabIndex = 6
        Me.mnuMain.Text = "MenuStrip1"
        Me.mnuMain.Visible = False
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSelectAll})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(39, 20)
        Me.EditToolStripMenuItem.Text = "&Edit"
        '
        'mnuSelectAll
        '
        Me.mnuSelectAll.Name = "mnuSelectAll"
        Me.mnuSelectAll.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.mnuSelectAll.Size = New System.Drawing.Size(164, 22)
        Me.mnuSelectAll.Text = "Select &All"
        '
        'pnlFromName
        '
        Me.pnlFromName.Controls.Add(Me.txtFromName)
        Me.pnlFromName.Controls.Add(Me.lblFromName)
        Me.pnlFromName.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFromName.Location = New System.Drawing.Point(1, 35)
        Me.pnlFromName.Name = "pnlFromName"
        Me.pnlFromName.Padding = New System.Windows.Forms.Padding(2)
        Me.pnlFromName.Size = New System.Drawing.Size(443, 35)
        Me.pnlFromName.TabIndex = 2
        '
        'txtFromName
        '
        Me.txtFromName.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFromName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtFromName.CompatibilityName = Nothing
        Me.txtFromName.Font = New System.Drawing.Font("Segoe UI", 9.75!)
        Me.txtFromName.FullName = "txtSubjectLine"
        Me.txtFromName.Location = New System.Drawing.Point(105, 8)
        Me.txtFromName.Name = "txtFromName"
        Me.txtFromName.Placeholder = "Enter the from name..."
        Me.txtFromName.Size = New System.Drawing.Size(333, 18)
        Me.txtFromName.TabIndex = 1
        '
        'lblFromName
        '
        Me.lblFromName.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblFromName.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.lblFromName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.lblFromName.Location = New System.Drawing.Point(2, 3)
        Me.lblFromName.Name = "lblFromName"
        Me.lblFromName.Size = New System.Drawing.Size(97, 26)
        Me.lblFromName.TabIndex = 0
        Me.lblFromName.Text = "From Name"
        Me.lblFromName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlFromAddress
        '
        Me.pnlFromAddress.Controls.Add(Me.txtFromAddress)
        Me.pnlFromAddress.Controls.Add(Me.Label2)
        Me.pnlFromAddress.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFromAddress.Location = New System.Drawing.Point(1, 70)
        Me.pnlFromAddress.Name = "pnlFromAddress"
        Me.pnlFromAddress.Padding = New System.Windows.Forms.Padding(2)
        Me.pnlFromAddress.Size = New System.Drawing.Size(443, 35)
        Me.pnlFromAddress.TabIndex = 3
        '
        'txtFromAddress
        '
        Me.txtFromAddress.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFromAddress.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtFromAddress.CompatibilityName = Nothing
        Me.txtFromAddress.Font = New System.Drawing.Font("Segoe UI", 9.75!)
        Me.txtFromAddress.FullName = "txtSubjectLine"
        Me.txtFromAddress.Location = New System.Drawing.Point(105, 8)
        Me.txtFromAddress.Name = "txtFromAddress"
        Me.txtFromAddress.Placeholder = "Enter the from address..."
        Me.txtFromAddress.Size = New System.Drawing.Size(333, 18)
        Me.txtFromAddress.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(2, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(97, 26)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "From Address"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'NotifyDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(911, 464)
        Me.Controls.Add(Me.spcMain)
        Me.Controls.Add(Me.mnuMain)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainMenuStrip = Me.mnuMain
        Me.Name = "NotifyDialog"
        Me.ShowInTaskbar = False
        Me.Text = "Send Notification"
        Me.spcMain.Panel1.ResumeLayout(False)
        Me.spcMain.Panel2.ResumeLayout(False)
        CType(Me.spcMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcMain.ResumeLayout(False)
        Me.pnlRecipients.ResumeLayout(False)
        Me.pnlRecipientsHeader.ResumeLayout(False)
        CType(Me.pctContact, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRecipientsButtons.ResumeLayout(False)
        Me.pnlSms.ResumeLayout(False)
        Me.pnlSms.PerformLayout()
        Me.pnlEmail.ResumeLayout(False)
        Me.pnlSubject.ResumeLayout(False)
        Me.pnlSubject.PerformLayout()
        Me.pnlMessageHeader.ResumeLayout(False)
        Me.pnlMessageHeader.PerformLayout()
        CType(Me.pctAttachment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pctMessage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMessageButtons.ResumeLayout(False)
        Me.pnlMessageButtons.PerformLayout()
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.pnlFromName.ResumeLayout(False)
        Me.pnlFromName.PerformLayout()
        Me.pnlFromAddress.ResumeLayout(False)
        Me.pnlFromAddress.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents spcMain As System.Windows.Forms.SplitContainer
    Friend WithEvents rvContacts As WeldaVan.UI.DataWindow.ReportViewer
    Friend WithEvents pnlRecipientsButtons As System.Windows.Forms.Panel
    Friend WithEvents btnSelectNone As System.Windows.Forms.Button
    Friend WithEvents btnSelectAll As System.Windows.Forms.Button
    Friend WithEvents pnlMessageButtons As System.Windows.Forms.Panel
    Friend WithEvents btnLoadTemplate As System.Windows.Forms.Button
    Friend WithEvents btnSend As System.Windows.Forms.Button
    Friend WithEvents rdoEmail As System.Windows.Forms.RadioButton
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents rdoSms As System.Windows.Forms.RadioButton
    Friend WithEvents pnlMessageHeader As System.Windows.Forms.Panel
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents pnlRecipientsHeader As System.Windows.Forms.Panel
    Friend WithEvents lblRecipients As System.Windows.Forms.Label
    Friend WithEvents lblCount As System.Windows.Forms.Label
    Friend WithEvents pnlRecipients As System.Windows.Forms.Panel
    Friend WithEvents pctContact As System.Windows.Forms.PictureBox
    Friend WithEvents pctMessage As System.Windows.Forms.PictureBox
    Friend WithEvents btnMergeFields As System.Windows.Forms.Button
    Friend WithEvents chkSaveDocument As System.Windows.Forms.CheckBox
    Friend WithEvents pctAttachment As System.Windows.Forms.PictureBox
    Friend WithEvents lblContacts As System.Windows.Forms.Label
    Friend WithEvents btnPreview As System.Windows.Forms.Button
    Friend WithEvents pnlEmail As System.Windows.Forms.Panel
    Friend WithEvents txtSubjectLine As Forms.PlaceholderTextBox
    Friend WithEvents pnlSubject As System.Windows.Forms.Panel
    Friend WithEvents lblSubject As System.Windows.Forms.Label
    Friend WithEvents txtEmail As Forms.EmbeddedHtmlEditor
    Friend WithEvents pnlSms As System.Windows.Forms.Panel
    Friend WithEvents txtSms As System.Windows.Forms.TextBox
    Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlFromAddress As Panel
    Friend WithEvents txtFromAddress As Forms.PlaceholderTextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents pnlFromName As Panel
    Friend WithEvents txtFromName As Forms.PlaceholderTextBox
    Friend WithEvents lblFromName As Label
End Class
End Namespace
