Imports System.ComponentModel
Imports WeldaVan.DataWindow
Imports WeldaVan.Messaging
Namespace Messaging
Public Class MissingContactDetailsDialog : Inherits Forms.BaseForm
    Private ReadOnly _app As App
    Private _messageType As MessageType
    Private _contactNumbers As List(Of Integer)
    Private _remainingInvalidContacts As New List(Of Integer)
    Private _validationMethod As Func(Of String, Boolean)
    ''' <summary>
    ''' creates a new instance of MissingContactDetailsDialog
    ''' </summary>
    Sub New()
        Me.New(App.SharedInstance)
    End Sub
    ''' <summary>
    ''' creates a new instance of MissingContactDetailsDialog
    ''' </summary>
    ''' <param name="appObject">Optionally specify the <see cref="App"/> object to use. If unspecified, the <see cref="App.SharedInstance"/> is used.</param>
    Sub New(appObject As App)
        _app = If(appObject, App.SharedInstance)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        AddHandler rvContacts.DataWindowControl.RowFocusChanging, AddressOf rvContacts_RowFocusChanging
        pctContact.Image = UI.Resources.PSCRM32.icons_objects_contact_32_contact_png
    End Sub
    ''' <summary>
    ''' returns all the contact numbers for the contacts that have invalid contact details
    ''' that are still remaining in the invalid contact details list
    ''' </summary>
    Public ReadOnly Property RemainingInvalidContacts As List(Of Integer)
        Get
            Return _remainingInvalidContacts
        End Get
    End Property
    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ReloadInvalidContacts()
        Dim recipient = rvContacts.GetControlObject(Of DWColumn)("recipient")
        ' SMS reads primephone; any other type reads email.
        recipient.DBName = If(_messageType = MessageType.SMS, "contact.primephone", "contact.email")
        ' Email shows "Email Address"; any other type shows "Mobile Number".
        Dim recipientName = If(_messageType = MessageType.Email, "Email Address", "Mobile Number")
        rvContacts.Modify("recipient_t.text = '" & recipientName & "'")
    End Sub
    Protected Overrides Sub OnClosing(e As CancelEventArgs)
        ' Runs on every close, including Cancel, and records the contno of each row still listed.
        ' With no rows the range is empty and the list ends up empty.
        _remainingInvalidContacts = (From r As Integer In Enumerable.Range(1, rvContacts.RowCount)
                                     Select CInt(rvContacts.GetItemDecimal(r, "contact_contno"))).ToList()
        MyBase.OnClosing(e)
    End Sub
    Private Sub rvContacts_RowFocusChanging(sender As Object, e As Sybase.DataWindow.RowFocusChangingEventArgs)
        ' Validates the row being left. The current row gets no such event, so the buttons
        ' validate it themselves.
        UpdateRowIsValid(e.CurrentRowNumber)
    End Sub
    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        rvContacts.AcceptText()
        If rvContacts.DataWindowControl.HasChanged Then
            Select Case MessageBox.Show(Me, "You have unsaved changes. Would you like to save them?", "Save Changes?", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
                Case DialogResult.Cancel
                    Return
                Case DialogResult.Yes
                    SaveChanges()
            End Select
        End If
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub btnUpdate_Click(sender As System.Object, e As System.EventArgs) Handles btnUpdate.Click
        rvContacts.AcceptText()
        UpdateRowIsValid(rvContacts.CurrentRow)
        ' Taken before saving because the list is reloaded only while a row is still invalid;
        ' otherwise the dialog closes with Yes.
        Dim validate = (From r In Enumerable.Range(1, rvContacts.RowCount) Select rvContacts.GetItem(r, "valid")).Any(Function(v) v <> "1")
        SaveChanges()
        If validate Then
            ' since we still have invalid contacts, reload the list with those invalid contacts and let the user continue
            ReloadInvalidContacts()
        Else
            ' otherwise, the update was completely successful and we do not need to display this dialog
            Me.DialogResult = DialogResult.Yes
            Me.Close()
        End If
    End Sub
    Private Sub btnSkip_Click(sender As System.Object, e As System.EventArgs) Handles btnSkip.Click
        UpdateRowIsValid(rvContacts.CurrentRow)
        rvContacts.AcceptText()
        If rvContacts.DataWindowControl.GetNumOfChanges > 0 Then
            Select Case MessageBox.Show(Me, "You have unsaved changes. Would you like to save your changes and refresh the list?", "Save and Refresh", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)
                Case DialogResult.Yes
                    SaveChanges()
                    ReloadInvalidContacts()
                    Return
                ' No drops the edits and skips the listed contacts.
                Case DialogResult.No
                ' Cancel, or closing the message box, leaves the dialog open.
                Case Else
                    Return
            End Select
        End If
        ' Yes means all contacts are valid and saved, No means skip, and Cancel means cancel the
        ' send.
        Me.DialogResult = DialogResult.No
        Me.Close()
    End Sub
    Overloads Function ShowDialog(owner As IWin32Window, messageType As MessageType, contactNumbers As List(Of Integer)) As DialogResult
        ' OnShown, ReloadInvalidContacts and UpdateRowIsValid use these fields, so they must be
        ' set before the dialog is shown.
        _validationMethod = ValidateUtils.GetValidateMethod(messageType)
        _messageType = messageType
        ' Copied so that narrowing the list never changes the caller's list.
        _contactNumbers = New List(Of Integer)(contactNumbers)
        Return MyBase.ShowDialog(owner)
    End Function
    Private Sub SaveChanges()
        rvContacts.Save(True)
    End Sub
    ''' <summary>
    ''' Updates the value of the valid column of the ReportViewer
    ''' from the value of the recipient column in that row
    ''' </summary>
    ''' <param name="row"></param>
    ''' <remarks></remarks>
    Private Sub UpdateRowIsValid(row As Integer)
        ' DataWindow rows are 1-based, so a value below 1 means there is no current row.
        If row < 1 Then Return
        Dim recipient = rvContacts.GetItem(row, "recipient")
        rvContacts.SetItem(row, "valid", If(_validationMethod.Invoke(recipient), "1", "0"))
        ' The valid flag is computed, not entered, so its status is reset to NotModified;
        ' otherwise HasChanged and GetNumOfChanges would report unsaved changes whenever a row is
        ' merely checked.
        rvContacts.DataWindowControl.SetItemStatus(row, "valid", Sybase.DataWindow.DataBuffer.Primary, Sybase.DataWindow.ItemStatus.NotModified)
        Dim validate = (From r In Enumerable.Range(1, rvContacts.RowCount) Select rvContacts.GetItem(r, "valid")).Any(Function(v) v <> "1")
        If validate Then
            btnUpdate.Text = "&Update and Refresh"
        Else
            btnUpdate.Text = "&Update and Send"
        End If
    End Sub
    ''' <summary>
    ''' reloads the list of all contacts with invalid contact details from the subset of 
    ''' the current invalid contact details list
    ''' </summary>
    Private Sub ReloadInvalidContacts()
        ' Narrows the list to the contacts that are still invalid, so it can only shrink from the
        ' numbers passed to ShowDialog.
        _contactNumbers = ValidateUtils.GetInvalidContacts(_app, _contactNumbers, _messageType)
        lblRemainingContacts.Text = String.Format("{0} contact(s) remaining", _contactNumbers.Count)
        Using ds As New DataStore(_app)
            ds.Create(My.Resources.Resources.DataWindow_ContactList)
            ds.SetRetrievalArgs(CInt(_messageType), _contactNumbers.ToArray)
            ds.Retrieve()
            rvContacts.DataWindowControl.SetFullState(ds.GetFullState)
        End Using
    End Sub
End Class
End Namespace
