Imports WeldaVan.DataWindow
Imports WeldaVan.Messaging
Imports WeldaVan.XmlApi.Common
Imports System.Text.RegularExpressions
Imports WeldaVan.UI.Messaging.MissingContactDetailsDialog
Imports WeldaVan.XmlApi
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.UI.CRM.General
Imports Message = WeldaVan.Messaging.Message

Namespace Messaging
Public Class NotifyDialog

    Private Class MessageTemplate
        Private ReadOnly _documentTypeCode As String
        Private ReadOnly _bodyPreamble As String
        Private ReadOnly _bodyPostamble As String

        Public Sub New(messageType As MessageType)
            Me.MessageType = messageType
            SubjectLine = String.Empty
            SubjectLine = "{document_description}"
            _bodyPreamble = "<html><body>"
            MainBody = String.Empty
            _bodyPostamble = "</body></html>"
        End Sub

        Public Sub New(appObject As App, typeCode As String, messageType As MessageType)
            Me.MessageType = messageType
            Dim blob As Byte() = Nothing

            Using doctype As New DocTypeBlob(appObject)
                doctype.Load(typeCode)
                doctype.GetDocumentBlob(blob)

                Dim body As String = System.Text.Encoding.UTF8.GetString(blob)
                _documentTypeCode = typeCode
                MainBody = body
                SubjectLine = doctype.Subject
                FromName = doctype.FromName
                FromAddress = doctype.FromAddress
            End Using
        End Sub

        Public ReadOnly Property DocumentTypeCode As String
            Get
                Return _documentTypeCode
            End Get
        End Property

        Public ReadOnly Property BodyPreamble As String
            Get
                Return _bodyPreamble
            End Get
        End Property

        Public ReadOnly Property BodyPostamble As String
            Get
                Return _bodyPostamble
            End Get
        End Property

        Public Property SubjectLine As String
        Public Property MainBody As String
        Public Property MessageType As MessageType
        Public Property FromName As String
        Public Property FromAddress As String

        Public Function GetCompleteMessage() As String
            Return MainBody
        End Function

        Public Function GetCompleteBody() As String
            Return MainBody
        End Function
    End Class

    Private ReadOnly _app As App
    Private _message As New MessageTemplate(MessageType.Email)
    Private _state As Sybase.DataWindow.DataWindowFullState
    ''' <summary>
    ''' Characters per SMS segment, used only for the counter.
    ''' </summary>
    Private Const SMS_LIMIT As Integer = 160

    ''' <summary>
    ''' Prefills the sender from the current user's row. A missing row or a null column leaves the
    ''' box as it is.
    ''' </summary>
    Private Sub SetDefaultFromData()
        Const sql = "select emailaddr, username from dba.""user"" where usercode = ?"

        Using reader = _app.GetConnectionFactory().GetConnectionManager().ExecuteReader(sql, _app.GetUserID())
            If reader.Read() Then
                'Get the email address
                Dim res = reader("emailaddr")
                If Not TypeOf res Is DBNull AndAlso res IsNot Nothing Then
                    txtFromAddress.Text = res.ToString()
                End If

                'Get the full name
                res = reader("username")
                If Not TypeOf res Is DBNull AndAlso res IsNot Nothing Then
                    txtFromName.Text = res.ToString()
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="NotifyDialog"/> class.
    ''' </summary>
    ''' <param name="appObject">The app object.</param>
    Public Sub New(appObject As App)
        ' Nothing falls back to the shared App instance.
        _app = If(appObject, App.SharedInstance)
        InitializeComponent()

        rvContacts.DataWindowControl.BorderStyle = Sybase.DataWindow.DataWindowBorderStyle.None
        rvContacts.Margin = New Padding(10)
        rvContacts.DataWindowControl.Margin = New Padding(10)

        'Images
        pctContact.Image = Resources.PSCRM32.icons_objects_contact_32_contact_png
        pctMessage.Image = Resources.PSCRM32.icons_general_mail_32_mail_png

        btnLoadTemplate.Image = Resources.PSCRM16.icons_objects_document_16_document_png

        'Custom methods
        Dim setResizeRedraw = Sub(ctrl As Control) GetType(Control).InvokeMember("ResizeRedraw", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.SetProperty, Nothing, ctrl, {True})
        setResizeRedraw(pnlSms)
        setResizeRedraw(pnlEmail)
        setResizeRedraw(pnlMessageButtons)
        setResizeRedraw(pnlMessageHeader)
        setResizeRedraw(pnlSubject)
        setResizeRedraw(pnlRecipients)
        setResizeRedraw(pnlRecipientsButtons)
        setResizeRedraw(pnlRecipientsHeader)
    End Sub

    ''' <summary>
    ''' The setter only checks a radio button. _message.MessageType follows through
    ''' rdoSms_CheckedChanged, and setting the current value changes nothing.
    ''' </summary>
    Public Property MessageType() As MessageType
        Get
            Return _message.MessageType
        End Get
        Set(value As MessageType)
            Select Case value
                Case MessageType.Email
                    rdoEmail.Checked = True
                Case MessageType.Sms
                    rdoSms.Checked = True
                Case Else
                    ' Only Email and Sms are supported.
                    Throw New NotSupportedException
            End Select
        End Set
    End Property

    ''' <summary>
    ''' These three properties follow _message.MessageType, so change the type before reading them.
    ''' </summary>
    Private ReadOnly Property MessageControl As Control
        Get
            Return If(_message.MessageType = MessageType.Email, CType(txtEmail, Control), txtSms)
        End Get
    End Property

    Private ReadOnly Property MessagePanel As Panel
        Get
            Return If(_message.MessageType = MessageType.Email, pnlEmail, pnlSms)
        End Get
    End Property


    Private ReadOnly Property NotMessagePanel As Panel
        Get
            Return If(_message.MessageType = MessageType.Email, pnlSms, pnlEmail)
        End Get
    End Property

    Public Property DefaultDocumentType As String

    Protected Overloads Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        UpdateMessageEntryControl()
        SetSMSNotificationsAllowed()
        LoadDefaultDocumentType()
    End Sub

    Private Sub LoadDefaultDocumentType()
        Try
            ' A blank default type is skipped, and an unknown code shows a message instead of
            ' loading.
            If String.IsNullOrWhiteSpace(DefaultDocumentType) = False Then
                Dim typeDesc = _app.GetConnectionFactory().GetConnectionManager().ExecuteScalar("select typedesc from dba.doctype where doctypecd = ?", DefaultDocumentType)

                If Convert.IsDBNull(typeDesc) OrElse typeDesc Is Nothing Then
                    MessageBox.Show("The default document type '" & DefaultDocumentType & "' has not been configured")
                Else
                    LoadDocumentType(DefaultDocumentType, CStr(typeDesc))
                    pnlMessageHeader.Refresh()
                End If
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Protected Overloads Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)

        rvContacts.DataWindowControl.AllowSelectMultipleRows = True
        ' _state is set by the ShowDialog overloads before the form is shown.
        rvContacts.DataWindowControl.SetFullState(_state)
        rvContacts.SetReadOnly(True)
        SetDefaultFromData()

        'Check that it is possible to perform a notification
        Dim containsContact = (From dwControl In rvContacts.DataWindowControl.GetControlObjects(ControlType.EditMask).Union(rvContacts.DataWindowControl.GetControlObjects(ControlType.DropDownListBox)) _
                               Where dwControl.Value.Name.EndsWith("contno", StringComparison.OrdinalIgnoreCase))

        ' A report counts as having contacts only if an EditMask or DropDownListBox control's name
        ' ends in "contno", ignoring case. GetContactNumbers uses the same rule.
        If Not containsContact.Any() Then
            MessageBox.Show(Me, "No contacts found in the current report.", "Unable to Perform Notification", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Closing from OnShown ends the dialog before the user can send anything.
            Me.Close()
        Else
            UpdateSelectedContactCount()
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Dim result = MessageBox.Show(Me, "Are you sure you want to cancel this notification?", "Cancel Notification", _
            MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If result = Windows.Forms.DialogResult.Yes Then
            ' btnCancel is also the form's CancelButton, so pressing Escape comes through here and
            ' gets the same confirmation.
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Else
            ' btnCancel has DialogResult Cancel, so a click would close the modal form on its own;
            ' resetting to None keeps the dialog open when the user answers No.
            Me.DialogResult = DialogResult.None
        End If
    End Sub

    Private Sub btnSend_Click(sender As Object, e As EventArgs) Handles btnSend.Click
        Try
            'Validation
            If String.IsNullOrWhiteSpace(MessageControl.Text) Then
                MessageBox.Show(Me, "You haven't entered a message to send.", "No Message", MessageBoxButtons.OK, MessageBoxIcon.Error)
                MessageControl.Focus()
                Return
            ElseIf rvContacts.DataWindowControl.GetSelectedRows.Any() = False Then
                MessageBox.Show(Me, "You haven't selected any contacts.", "No Contacts", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            ElseIf _message.MessageType = MessageType.Email AndAlso String.IsNullOrEmpty(txtSubjectLine.Text) Then
                MessageBox.Show(Me, "You haven't chosen a subject line.", "No Subject", MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtSubjectLine.Focus()
                Return
            End If

            'Contact validation
            Dim contactNumbers = GetContactNumbers()
            ' Order matters: invalid contacts are trimmed first, so the opt-out check only sees
            ' what is left. False means the user cancelled and nothing is sent.
            If ResolveInvalidContacts(contactNumbers) = False Then Return
            If ResolveDeniedContacts(contactNumbers) = False Then Return

            'Final confirmation
            If contactNumbers.Any() Then
                Dim message As String = String.Format("Your message will be sent to {0} contact(s). Are you sure you wish to continue?", contactNumbers.Count)
                ' Button3 (Cancel) is the default, so pressing Enter does not send.
                Dim result As DialogResult = MessageBox.Show(Me, message, "Continue?", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)

                If result <> Windows.Forms.DialogResult.Yes Then Return
            Else : MessageBox.Show(Me, "After excluding contacts with missing contact details and those who have opted out, there are no contacts left to whom the notification will be sent.", "No Remaining Contacts", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                Return
            End If

            'Build message body
            _message.MainBody = MessageControl.Text
            _message.SubjectLine = txtSubjectLine.Text

            'Sending code
            QueueMessages(contactNumbers, _message, chkSaveDocument.Checked)
            ' The count is taken after exclusions, so it matches what was queued.
            MessageBox.Show(Me, String.Format("{0} message(s) were queued successfully, and will be sent soon.", contactNumbers.Count), "Messages Queued", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)

            'Return a success code
            DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub btnLoadTemplate_Click(sender As Object, e As EventArgs) Handles btnLoadTemplate.Click
        Dim docSelect As DocumentTypeSelection = Nothing
        Try
            docSelect = New DocumentTypeSelection(App.SharedInstance)
            'Load the document type with the appropriate type defined
            docSelect.DocumentType = If(rdoEmail.Checked, MessageType.Email, MessageType.Sms)
            docSelect.IsNewFormat = True

            'Prompt to choose document type
            docSelect.ShowDialog(Me)

            If docSelect.DialogResult <> Windows.Forms.DialogResult.OK Then Return
            LoadDocumentType(docSelect.TypeCode, docSelect.TypeDesc)

            'Repaint the header panel so it doesn't look weird with the image
            pnlMessageHeader.Refresh()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        Finally
            ' The Finally block disposes the selector on an early Return or an error as well.
            If docSelect IsNot Nothing Then docSelect.Dispose()
        End Try
    End Sub

    Private Sub btnMergeFields_Click(sender As Object, e As EventArgs) Handles btnMergeFields.Click
        Try
            Using mergeDialog As New MergeFieldsDialog(_app)
                mergeDialog.ShowDialog(Me, _message.DocumentTypeCode)

                If mergeDialog.DialogResult <> Windows.Forms.DialogResult.OK Then Return
                'Insert the field at the current cursor position
                Dim fieldCode As String = "{" & mergeDialog.SelectedMergeField & "}"
                InsertMergeField(fieldCode)
                'Set the focus back to the message control
                MessageControl.Focus()
            End Using
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only rdoSms is handled, since both radios share a container and rdoSms changes on every
    ''' switch. The type is read from rdoEmail.
    ''' </summary>
    Private Sub rdoSms_CheckedChanged(sender As Object, e As EventArgs) Handles rdoSms.CheckedChanged
        _message.MessageType = If(rdoEmail.Checked, MessageType.Email, MessageType.Sms)
        lblCount.Visible = _message.MessageType = MessageType.Sms

        'Refresh to avoid display problems
        pnlMessageHeader.Refresh()
        pnlMessageButtons.Refresh()

        UpdateSmsCharacterCount()

        If _message.MessageType = MessageType.Sms Then
            txtSms.Text = txtEmail.Plaintext
        Else
            Dim body As String = txtSms.Text
            ' Each non-empty line is wrapped in <p>…</p>. Empty lines are left unwrapped, because
            ' .+ needs at least one character.
            body = Regex.Replace(body, "^(?<line>.+)$", "<p>${line}</p>", RegexOptions.Multiline)
            txtEmail.Text = body
        End If

        UpdateMessageEntryControl()
    End Sub

    Private Sub btnPreview_Click(sender As Object, e As EventArgs) Handles btnPreview.Click
        _message.MainBody = MessageControl.Text

        Using previewDialog As New PreviewMessageDialog
            previewDialog.SetMessageDetails(_message.MessageType, _message.GetCompleteBody, GetContactNumbers)
            previewDialog.ShowDialog(Me)
        End Using
    End Sub

    Private Sub mnuSelectAll_Click(sender As Object, e As EventArgs) Handles mnuSelectAll.Click
        MessageControl.Focus()

        If _message.MessageType = MessageType.Sms Then
            txtSms.SelectAll()
        Else : txtEmail.SelectAll()
        End If
    End Sub

    Private Sub chkSaveDocument_CheckedChanged(sender As Object, e As EventArgs) Handles chkSaveDocument.CheckedChanged
        'Show a message if the "Don't Save" option is selected
        If chkSaveDocument.Checked = False Then
            ' Shown every time the box is unchecked.
            MessageBox.Show(Me, "By choosing not to save the document, some merge fields will not function correctly.", "Merge Fields", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub btnSelectAll_Click(sender As Object, e As EventArgs) Handles btnSelectAll.Click
        ' In a DataWindow, row 0 selects or deselects every row.
        rvContacts.SelectRow(0, True)

        UpdateSelectedContactCount()
    End Sub

    Private Sub btnSelectNone_Click(sender As Object, e As EventArgs) Handles btnSelectNone.Click
        rvContacts.SelectRow(0, False)

        UpdateSelectedContactCount()
    End Sub

    Private Sub lblSubject_Click(sender As Object, e As EventArgs) Handles lblSubject.Click
        txtSubjectLine.Focus()
    End Sub

    Private Sub pnlSubject_Click(sender As Object, e As EventArgs) Handles pnlSubject.Click
        txtSubjectLine.Focus()
    End Sub


    ''' <summary>
    ''' Selection can change by click, key or row focus, so the count is refreshed on each.
    ''' </summary>
    Private Sub rvContacts_Click(sender As Object, e As EventArgs) Handles rvContacts.Click
        UpdateSelectedContactCount()
    End Sub

    Private Sub rvContacts_KeyDown(sender As Object, e As KeyEventArgs) Handles rvContacts.KeyDown
        UpdateSelectedContactCount()
    End Sub

    Private Sub rvContacts_RowFocusChanged(sender As Object, e As Sybase.DataWindow.RowFocusChangedEventArgs) Handles rvContacts.RowFocusChanged
        UpdateSelectedContactCount()
    End Sub

    Private Sub txtSms_TextChanged(sender As Object, e As EventArgs) Handles txtSms.TextChanged
        UpdateSmsCharacterCount()
    End Sub

#Region "ShowDialog Overloads"
    ''' <summary>
    ''' Shadows hides Form.ShowDialog. Only the byte-array overload is visible to COM. Every
    ''' overload stores _state before showing, because OnShown loads it into the report.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Shadows Function ShowDialog(state() As Byte) As DialogResult
        _state = Sybase.DataWindow.DataWindowFullState.FromByteArray(state)
        Return MyBase.ShowDialog()
    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shadows Function ShowDialog(state As Sybase.DataWindow.DataWindowFullState) As DialogResult
        _state = state
        Return MyBase.ShowDialog()
    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shadows Function ShowDialog(dataStore As WeldaVan.DataWindow.DataStore) As DialogResult
        Return ShowDialog(dataStore.GetFullState())
    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shadows Function ShowDialog(owner As IWin32Window, state As Sybase.DataWindow.DataWindowFullState) As DialogResult
        _state = state
        Return MyBase.ShowDialog(owner)
    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shadows Function ShowDialog(owner As IWin32Window, dataStore As WeldaVan.DataWindow.DataStore) As DialogResult
        Return ShowDialog(owner, dataStore.GetFullState())
    End Function
#End Region

    Private Sub UpdateSmsCharacterCount()
        If _message.MessageType = MessageType.Email Then
            'No need for an SMS character counter
            lblCount.Text = String.Empty
        Else
            Dim length As Integer = txtSms.TextLength
            ' The 1D forces decimal division so the ceiling is not lost to integer division.
            ' Examples: 0 chars shows "0 / 160 (1)", 160 shows "160 / 160 (1)", and 161 shows "161
            ' / 320 (2)".
            Dim actualMessages As Integer = Math.Max(Convert.ToInt32(Math.Ceiling(length * 1D / SMS_LIMIT)), 1)

            lblCount.Text = String.Format("{0} / {1} ({2})", length, actualMessages * SMS_LIMIT, actualMessages)
        End If
    End Sub

    Private Sub UpdateMessageEntryControl()
        ' The panel Paint handlers draw the borders, so the controls have none of their own.
        txtSms.BorderStyle = BorderStyle.None
        txtEmail.BorderStyle = BorderStyle.None

        'Perform a switch-a-roo
        With MessagePanel
            ' The active panel fills Panel2 and is brought in front of the header and buttons. The
            ' other one is hidden.
            .Dock = DockStyle.Fill
            .Visible = True
            .BringToFront()
        End With

        NotMessagePanel.Visible = False
    End Sub

    Private Sub SetSMSNotificationsAllowed()
        Dim allowed As String = _app.GetPsSystem.GetSystemOption("Allow SMS Notifications")
        ' SMS is offered only when the option is exactly "1". Any other value hides the radio
        ' button.
        rdoSms.Visible = allowed = "1"
    End Sub

    Private Sub LoadDocumentType(typeCode As String, typeDesc As String)
        ' Replaces the whole template, and its type comes from the radio button now. It must be
        ' assigned before MessageControl is read, because that property follows
        ' _message.MessageType.
        _message = New MessageTemplate(_app, typeCode, If(rdoEmail.Checked, MessageType.Email, MessageType.Sms))
        MessageControl.Text = _message.MainBody
        If _message.MessageType = MessageType.Email Then
            ' Only email updates these fields, and a Nothing value leaves the current text as it
            ' is.
            If _message.SubjectLine IsNot Nothing Then txtSubjectLine.Text = _message.SubjectLine
            If _message.FromName IsNot Nothing Then txtFromName.Text = _message.FromName
            If _message.FromAddress IsNot Nothing Then txtFromAddress.Text = _message.FromAddress
        End If
        lblMessage.Text = String.Format("Message ({0})", typeDesc)
        pctAttachment.Visible = False
    End Sub

    ''' <summary>
    ''' RowCount is all rows in the report. The second number is only the selected ones.
    ''' </summary>
    Private Sub UpdateSelectedContactCount()
        lblContacts.Text = String.Format("{0} contact(s) / {1} selected", rvContacts.RowCount, rvContacts.DataWindowControl.GetSelectedRows.Count)
    End Sub


    Private Sub InsertMergeField(value As String)
        If _message.MessageType = MessageType.Email Then
            txtEmail.InsertText(value)
        Else
            ' Replaces the current selection with the field, then selects the inserted text.
            ' Setting Text resets the caret, so the start is restored. Example: "Hello world" with
            ' 6..11 selected and "{x}" gives "Hello {x}" with 6..9 selected.
            Dim start As Integer = txtSms.SelectionStart
            Dim sB As String = txtSms.Text.Substring(0, start)
            sB += value
            sB += txtSms.Text.Substring(start + txtSms.SelectionLength)
            txtSms.Text = sB
            txtSms.SelectionStart = start
            ' This selects the merged text
            txtSms.SelectionLength = value.Length
        End If
    End Sub

    ''' <summary>
    ''' Returns the contact number of each selected row, keeping duplicates. Convert.ToInt32 rounds
    ''' the decimal, and throws OverflowException outside the Int32 range.
    ''' </summary>
    Private Function GetContactNumbers() As List(Of Integer)
        Dim contnoColumn = (From dwControl In rvContacts.DataWindowControl.GetControlObjects(ControlType.EditMask).Union(rvContacts.DataWindowControl.GetControlObjects(ControlType.DropDownListBox)) _
                            Select dwControl.Value.Name).FirstOrDefault(Function(cn As String) cn.ToUpperInvariant.EndsWith("CONTNO"))
        'Note the contact number check earlier
        If contnoColumn Is Nothing Then
            ' OnShown has already closed the dialog when no such column exists.
            Return Nothing
        End If

        Return (From n In rvContacts.DataWindowControl.GetSelectedRows _
                             Select Convert.ToInt32(rvContacts.GetItemDecimal(CInt(n), contnoColumn))).ToList
    End Function

    Private Function ResolveInvalidContacts(contactNumbers As List(Of Integer)) As Boolean
        'Invalid contacts
        Dim invalidContacts = ValidateUtils.GetInvalidContacts(_app, contactNumbers, _message.MessageType)
        If invalidContacts.Any Then
            Using missingDetailsDialog As New MissingContactDetailsDialog()
                Select Case missingDetailsDialog.ShowDialog(Me, _message.MessageType, invalidContacts)
                    Case Windows.Forms.DialogResult.Yes
                        Return True
                    Case Windows.Forms.DialogResult.No
                        ' Only the contacts still listed as invalid when the dialog closes are
                        ' removed, so contacts fixed in the dialog are kept. The list is changed
                        ' in place, and btnSend_Click counts and queues that same list.
                        contactNumbers.RemoveAll(Function(c) missingDetailsDialog.RemainingInvalidContacts.Contains(c))
                        Return True
                    Case Else
                        Return False
                End Select
            End Using
        End If

        Return True
    End Function

    Private Function ResolveDeniedContacts(contactNumbers As List(Of Integer)) As Boolean
        'Denied contacts
        Dim deniedContacts = ValidateUtils.GetDeniedContacts(_app, contactNumbers, _message.MessageType)
        If deniedContacts.Any Then
            Using deniedDetailsDialog As New DeniedContactDetailsDialog(_app)
                Select Case deniedDetailsDialog.ShowDialog(Me, _message.MessageType, deniedContacts)
                    Case Windows.Forms.DialogResult.Yes
                        Return True
                    Case Windows.Forms.DialogResult.No
                        ' Unlike the invalid case, every denied contact is dropped here.
                        contactNumbers.RemoveAll(Function(c) deniedContacts.Contains(c))
                        Return True
                    Case Else
                        Return False
                End Select
            End Using
        End If

        Return True
    End Function

    Private Sub QueueMessages(contactNumbers As List(Of Integer), message As MessageTemplate, saveToCrm As Boolean)
        'Don't need to fetch extra data, ie. contno is sufficient
        Using contactList = ValidateUtils.GetContactList(_app, contactNumbers, _message.MessageType)
            Using pMessage = MessageFactory.CreateMessage(_app, message.MessageType)
                With pMessage
                    .CreateDocument = saveToCrm

                    If message.MessageType = MessageType.Email Then
                        Dim emailMessage = CType(pMessage, EmailMessage)
                        emailMessage.Subject = txtSubjectLine.Text()
                        emailMessage.FromName = txtFromName.Text()
                        emailMessage.FromAddress = txtFromAddress.Text()
                    End If

                    ' Only a loaded template has a type code, so the default template sends no
                    ' standard document.
                    If String.IsNullOrWhiteSpace(message.DocumentTypeCode) = False Then
                        .StandardDocument = message.DocumentTypeCode
                    End If

                    .BodyContent = message.GetCompleteMessage

                    Dim rowCount As Integer = contactList.RowCount
                    ' DataWindow rows are 1-based. An empty list loops zero times and nothing is
                    ' added.
                    For i As Integer = 1 To rowCount
                        Dim recipientSet As RecipientSet = MessageFactory.CreateRecipientSet(message.MessageType, contactList.GetItem(i, "recipient"))
                        'Store the contact number so that document linking works
                        If saveToCrm Then
                            ' The contact is linked only when the document is saved to CRM.
                            recipientSet.DirectRecipient.ObjectType = "contact"
                            recipientSet.DirectRecipient.ObjectId = contactList.GetItem(i, "contact_contno")
                        End If
                        .Recipients.Add(recipientSet)
                    Next

                    .Send()
                End With
            End Using
        End Using
    End Sub

#Region "Painting"
    Private Sub DrawBorder(ByVal g As Graphics, ByVal r As Rectangle, ByVal top As Boolean, ByVal right As Boolean, ByVal bottom As Boolean, ByVal left As Boolean)
        ' SystemPens are shared and must not be disposed, unlike the pen created in
        ' pnlSubject_Paint.
        DrawBorder(g, SystemPens.ControlDarkDark, r, top, right, bottom, left)
    End Sub

    ''' <summary>
    ''' Rectangle.Right and Bottom are exclusive, hence the -1. Example: a 100-pixel-wide rect at x
    ''' 0 gets its right line at x 99.
    ''' </summary>
    Private Sub DrawBorder(ByVal g As Graphics, ByVal p As Pen, ByVal r As Rectangle, ByVal top As Boolean, ByVal right As Boolean, ByVal bottom As Boolean, ByVal left As Boolean)
        ' Draw a line on each side of the client area
        If top Then g.DrawLine(p, r.Left, r.Top, r.Right - 1, r.Top)
        If right Then g.DrawLine(p, r.Right - 1, r.Top, r.Right - 1, r.Bottom - 1)
        If bottom Then g.DrawLine(p, r.Left, r.Bottom - 1, r.Right - 1, r.Bottom - 1)
        If left Then g.DrawLine(p, r.Left, r.Top, r.Left, r.Bottom - 1)
    End Sub

    Private Sub pnlMessageHeader_Paint(sender As Object, e As PaintEventArgs) Handles pnlMessageHeader.Paint
        DrawBorder(e.Graphics, pnlMessageHeader.ClientRectangle, False, False, True, True)
    End Sub

    Private Sub pnlMessageButtons_Paint(sender As Object, e As PaintEventArgs) Handles pnlMessageButtons.Paint
        DrawBorder(e.Graphics, pnlMessageButtons.ClientRectangle, True, False, False, True)
    End Sub

    Private Sub pnlRecipientsButtons_Paint(sender As Object, e As PaintEventArgs) Handles pnlRecipientsButtons.Paint
        DrawBorder(e.Graphics, pnlRecipientsButtons.ClientRectangle, True, True, False, False)
    End Sub

    Private Sub pnlRecipientsHeader_Paint(sender As Object, e As PaintEventArgs) Handles pnlRecipientsHeader.Paint
        DrawBorder(e.Graphics, pnlRecipientsHeader.ClientRectangle, False, True, True, False)
    End Sub

    Private Sub pnlSms_Paint(sender As Object, e As PaintEventArgs) Handles pnlSms.Paint
        DrawBorder(e.Graphics, pnlSms.ClientRectangle, False, False, False, True)
    End Sub

    Private Sub pnlEmail_Paint(sender As Object, e As PaintEventArgs) Handles pnlEmail.Paint
        DrawBorder(e.Graphics, pnlEmail.ClientRectangle, False, False, False, True)
    End Sub

    Private Sub pnlSubject_Paint(sender As Object, e As PaintEventArgs) Handles pnlSubject.Paint
        ' A new pen is made on each paint and disposed by the Using block.
        Using pen As New Pen(Color.FromArgb(&HCC, &HCC, &HCC))
            DrawBorder(e.Graphics, pen, pnlSubject.ClientRectangle, False, False, True, False)
        End Using
    End Sub

    Private Sub pnlRecipients_Paint(sender As Object, e As PaintEventArgs) Handles pnlRecipients.Paint
        DrawBorder(e.Graphics, pnlRecipients.ClientRectangle, False, True, False, False)
    End Sub
#End Region

End Class
End Namespace
