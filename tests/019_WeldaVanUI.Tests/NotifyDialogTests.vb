' Drives the notification e-mail dialog on a list of test contacts and checks what lands in the
' message queue; it also checks the merge-field picker. The constructor adds two contacts with
' addresses, all under a random surname prefix that Dispose and Queued use to find this instance's
' rows. It also registers the two dialog titles that SendEmailToAll answers. SendEmailToAll plays
' the user from a timer ticking inside the modal dialog: it fills and sends the e-mail once,
' answers the expected boxes, and hands any other form to the test's callback. Queued then reads
' the queued messages back in address order.
Imports WeldaVan.UI.Messaging

''' <summary>
''' A notification e-mail to the contacts of a list: the user writes the subject and a body with
''' merge fields, picks the rows and sends; one message per contact is queued through 006's
''' messaging, addressed to the contact's e-mail address.
''' </summary>
Public Class NotifyDialogTests
    Implements IDisposable

    Private ReadOnly _app As App
    Private ReadOnly _manager As WeldaVan.Database.ConnectionManager
    Private ReadOnly _ids As New Random(Guid.NewGuid().GetHashCode())
    ''' <summary>
    ''' Every surname starts with this prefix and every address contains it, which is how cleanup
    ''' and Queued pick out only this instance's rows.
    ''' </summary>
    Private ReadOnly _prefix As String = "nd" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        _app = TestApp.LoggedIn()
        TestApp.WatchDialogs()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        For Each name In {"Adams", "Baker"}
            _manager.ExecuteNonQuery("insert into dba.contact (contno, forename, surname, email, emailflag) values (?, 'Ann', ?, ?, '1')",
                                     _ids.Next(100000000, 900000000), _prefix & name, name.ToLower() & "." & _prefix & "@example.org")
        Next
        ' SendEmailToAll answers any visible form whose title is a key here, so both titles must
        ' be registered before a send; Dispose clears them.
        TestApp.ExpectedDialogs("Continue?") = True
        TestApp.ExpectedDialogs("Messages Queued") = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        TestApp.ExpectedDialogs.Clear()
        _manager.ExecuteNonQuery("delete from dba.system_messagequeue where toaddresses like ?", "%" & _prefix & "%")
        ' Documents are found through the contacts' surnames, so they must be deleted while the
        ' contacts still exist.
        _manager.ExecuteNonQuery("delete from dba.document where contno in (select contno from dba.contact where surname like ?)", _prefix & "%")
        _manager.ExecuteNonQuery("delete from dba.contact where surname like ?", _prefix & "%")
        TestApp.AssertNoErrorDialogs()
    End Sub

    ''' <summary>
    ''' Opens the notification on the list, writes the e-mail, selects all rows and sends; answers the
    ''' confirmations and lets otherDialog act on any other dialog the send opens.
    ''' </summary>
    Private Function SendEmailToAll(list As WeldaVan.DataWindow.DataStore, Optional otherDialog As Func(Of Form, Boolean) = Nothing) As DialogResult
        Using dialog As New NotifyDialog(_app)
            Dim stage = 0
            Dim deadline = Stopwatch.StartNew()
            Dim user As New Timer() With {.Interval = 200}
            AddHandler user.Tick, Sub()
                                      ' After 60 seconds every open form is closed, newest first,
                                      ' so ShowDialog returns and the test fails on its asserts
                                      ' rather than hanging.
                                      If deadline.Elapsed > TimeSpan.FromSeconds(60) Then
                                          user.Stop()
                                          For Each open In Application.OpenForms.Cast(Of Form).Reverse().ToList()
                                              open.Close()
                                          Next
                                          Return
                                      End If
                                      ' The confirmation and the report of the queued messages are answered.
                                      For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso TestApp.ExpectedDialogs.ContainsKey(f.Text)).ToList()
                                          ' The & mnemonic is stripped from button texts before
                                          ' comparing; Continue? is answered Yes and any other
                                          ' expected box OK.
                                          Dim answer = box.Controls.OfType(Of System.Windows.Forms.Button).First(Function(b) b.Text.Replace("&", "") = If(box.Text = "Continue?", "Yes", "OK"))
                                          ' The click is queued on the box's message loop so the
                                          ' tick handler returns first; only one box is handled
                                          ' per tick.
                                          box.BeginInvoke(New Action(AddressOf answer.PerformClick))
                                          Return
                                      Next
                                      For Each other In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso f IsNot dialog AndAlso TypeOf f Is Forms.BaseForm).ToList()
                                          ' A callback that returns True has dealt with this tick,
                                          ' so the stage step below is skipped.
                                          If otherDialog IsNot Nothing AndAlso otherDialog(other) Then Return
                                      Next
                                      ' Stage 0 runs once, after the dialog is shown; from then
                                      ' on, ticks only answer dialogs.
                                      If stage = 0 AndAlso dialog.Visible Then
                                          stage = 1
                                          TestApp.Find(Of Forms.PlaceholderTextBox)(dialog, "txtFromAddress").Text = "sales@example.org"
                                          TestApp.Find(Of Forms.PlaceholderTextBox)(dialog, "txtSubjectLine").Text = "Our new catalogue"
                                          TestApp.Find(Of Forms.EmbeddedHtmlEditor)(dialog, "txtEmail").Text = "<p>Dear {contact_forename},</p><p>our new catalogue is out.</p>"
                                          TestApp.Find(Of System.Windows.Forms.Button)(dialog, "btnSelectAll").PerformClick()
                                          ' Send is queued rather than clicked directly, so this
                                          ' tick finishes before Send runs and opens its
                                          ' confirmations, which later ticks answer.
                                          dialog.BeginInvoke(New Action(AddressOf TestApp.Find(Of System.Windows.Forms.Button)(dialog, "btnSend").PerformClick))
                                      End If
                                  End Sub
            user.Start()
            Try
                ' The list passed in holds the rows that Select All picks as recipients; the
                ' dialog's result is what the tests assert.
                Return dialog.ShowDialog(list)
            Finally
                user.Dispose()
            End Try
        End Using
    End Function

    Private Function Queued() As List(Of String)
        Dim result As New List(Of String)
        ' Ordering by address puts adams before baker, which the tests index on; each row is
        ' flattened to address|subject|body for StartsWith checks.
        Using reader = _manager.ExecuteReader("select toaddresses, subject, bodycontent from dba.system_messagequeue where toaddresses like ? order by toaddresses", "%" & _prefix & "%")
            While reader.Read()
                result.Add(reader("toaddresses").ToString() & "|" & reader("subject").ToString() & "|" & reader("bodycontent").ToString())
            End While
        End Using
        Return result
    End Function

    <Fact>
    Public Sub Email_ToTheSelectedContacts_IsQueuedForEachWithItsMergeFields()
        Dim list As New WeldaVan.DataWindow.DataStore("d_list_contacts_bysurname", _app)
        ' Retrieve returns the row count, here the two prefixed contacts.
        Assert.Equal(2, list.Retrieve(_prefix & "%"))

        Assert.Equal(DialogResult.OK, SendEmailToAll(list))

        Dim messages = Queued()
        Assert.Equal(2, messages.Count)
        Assert.StartsWith("adams." & _prefix & "@example.org|Our new catalogue|", messages(0))
        ' The queued body still holds the merge field exactly as written.
        Assert.Contains("{contact_forename}", messages(0))
        Assert.StartsWith("baker." & _prefix & "@example.org|", messages(1))
    End Sub

    <Fact>
    Public Sub Email_ToAContactWithoutAnAddress_AsksForIt_AndSendsToTheAddressEntered()
        ' Clark has no e-mail address, so sending should bring up the Missing Contact Details
        ' dialog for him.
        _manager.ExecuteNonQuery("insert into dba.contact (contno, forename, surname) values (?, 'Cy', ?)", _ids.Next(100000000, 900000000), _prefix & "Clark")
        Dim list As New WeldaVan.DataWindow.DataStore("d_list_contacts_bysurname", _app)
        Assert.Equal(3, list.Retrieve(_prefix & "%"))
        Dim listed As String() = Nothing

        Dim result = SendEmailToAll(list, Function(other)
                                              ' Acts once, and only on that dialog; returning
                                              ' False for any other form lets the tick go on.
                                              If other.Text <> "Missing Contact Details" OrElse listed IsNot Nothing Then Return False
                                              Dim missing = TestApp.Find(Of WeldaVan.UI.DataWindow.ReportViewer)(other, "rvContacts")
                                              ' Returning True while the list is still empty makes
                                              ' the next tick try again.
                                              If missing.RowCount = 0 Then Return True
                                              listed = Enumerable.Range(1, missing.RowCount).Select(Function(r) missing.GetItem(r, "contact_surname")).ToArray()
                                              ' The address typed as recipient should be saved on
                                              ' the contact and used for Clark's message, making
                                              ' three queued messages in all.
                                              missing.SetItem(1, "recipient", "clark." & _prefix & "@example.org")
                                              other.BeginInvoke(New Action(AddressOf TestApp.Find(Of System.Windows.Forms.Button)(other, "btnUpdate").PerformClick))
                                              Return True
                                          End Function)

        Assert.Equal(DialogResult.OK, result)
        Assert.Equal({_prefix & "Clark"}, listed)
        Assert.Equal("clark." & _prefix & "@example.org", _manager.ExecuteScalar("select email from dba.contact where surname = ?", _prefix & "Clark"))
        Assert.Equal(3, Queued().Count)
    End Sub
    <Fact>
    Public Sub MergeFields_ListTheRecordsFieldsAndTheFieldsOfTheDocumentTypesReport()
        ' Ties document type T27DOC to the contact list report, so that report's columns appear
        ' beside the record's own fields; an existing row is left as it is.
        _manager.ExecuteNonQuery("insert into dba.doctypereports (doctypecd, reportid, replacetype, obsolete) values ('T27DOC', 'd_list_contacts_bysurname', 1, 0) on conflict do nothing")
        Try
            Using dialog As New MergeFieldsDialog(_app)
                Dim fields As String() = {}
                Dim user As New Timer() With {.Interval = 200}
                AddHandler user.Tick, Sub()
                                          If Not dialog.Visible Then Return
                                          user.Stop()
                                          Dim list = TestApp.Find(Of WeldaVan.UI.DataWindow.ReportViewer)(dialog, "rvMergeFields")
                                          ' Each row becomes table.field, the form the asserts
                                          ' look for.
                                          fields = Enumerable.Range(1, list.RowCount).Select(Function(r) list.GetItem(r, "table") & "." & list.GetItem(r, "field")).ToArray()
                                          TestApp.Find(Of System.Windows.Forms.Button)(dialog, "btnCancel").PerformClick()
                                      End Sub
                user.Start()
                ' No record is passed, only the document type.
                dialog.ShowDialog(Nothing, "T27DOC")
                user.Dispose()
                Assert.Contains("contact.contact_forename", fields)
                Assert.Contains("d_list_contacts_bysurname.surname", fields)
            End Using
        Finally
            _manager.ExecuteNonQuery("delete from dba.doctypereports where doctypecd = 'T27DOC'")
        End Try
    End Sub
End Class
