' Runs CrmHelper.ShowNotifyDialog on the serialised state of a one-row contact list, with a
' Windows Forms Timer playing the user. The timer ticks on the UI thread while the modal dialog
' runs. On each tick it first answers any visible box whose title is in ExpectedDialogs, then
' fills the NotifyDialog once and clicks Send. The test then looks up the queued message by the
' contact's e-mail address. Dispose uses that same address, together with the surname, to remove
' the queue row, documents and contact.
Imports WeldaVan.CrmCore.Helper

''' <summary>
''' The frame program's "notify" on a list: it hands the list's full state to the shell's helper (CrmHelper), whose
''' notification dialog queues the user's e-mail for the list's contacts through 006's messaging.
''' </summary>
Public Class NotifyTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.LoggedIn()
    Private ReadOnly _manager As WeldaVan.Database.ConnectionManager = _app.GetConnectionFactory().GetConnectionManager()
    Private ReadOnly _surname As String = "Ntfy" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        TestApp.WatchDialogs()
        ' Dispose removes the same two keys, so they do not stay in TestApp.ExpectedDialogs for
        ' other test classes.
        TestApp.ExpectedDialogs.TryAdd("Continue?", True)
        TestApp.ExpectedDialogs.TryAdd("Messages Queued", True)
    End Sub

    <Fact>
    Public Sub ShowNotifyDialog_OnAListsState_QueuesTheEmailForItsContact()
        _manager.ExecuteNonQuery("insert into dba.contact (contno, forename, surname, email, emailflag) values (?, 'Ned', ?, ?, '1')",
                                 New Random(Guid.NewGuid().GetHashCode()).Next(100000000, 900000000), _surname, LCase(_surname) & "@example.org")
        Dim list As New WeldaVan.DataWindow.DataStore("d_list_contacts_bysurname", _app)
        ' Retrieve by the surname must yield exactly the inserted contact before the list's state
        ' is handed over.
        Assert.Equal(1, list.Retrieve(_surname))

        Dim user As New Timer() With {.Interval = 200}
        Dim written = False
        ' The handler runs on the UI thread between messages of the modal loop, so it sees forms
        ' shown by ShowNotifyDialog while that call has not yet returned.
        AddHandler user.Tick, Sub()
                                  Dim forms = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
                                  ' The confirmation and the report of the queued messages are answered.
                                  For Each box In forms.Where(Function(f) TestApp.ExpectedDialogs.ContainsKey(f.Text))
                                      ' Ampersands are stripped so that a caption with a mnemonic,
                                      ' such as "&Yes", still matches. "Continue?" is answered Yes
                                      ' and the other expected box OK. The Return means each tick
                                      ' clicks at most one box.
                                      Dim answer = box.Controls.OfType(Of System.Windows.Forms.Button)().First(Function(b) b.Text.Replace("&", "") = If(box.Text = "Continue?", "Yes", "OK"))
                                      box.BeginInvoke(New Action(AddressOf answer.PerformClick))
                                      Return
                                  Next
                                  Dim dialog = forms.OfType(Of WeldaVan.UI.Messaging.NotifyDialog)().FirstOrDefault()
                                  ' written keeps the dialog from being filled and sent twice,
                                  ' since it can still be visible on later ticks.
                                  If dialog Is Nothing OrElse written Then Return
                                  written = True
                                  TestApp.Find(Of WeldaVan.UI.Forms.PlaceholderTextBox)(dialog, "txtFromAddress").Text = "sales@example.org"
                                  TestApp.Find(Of WeldaVan.UI.Forms.PlaceholderTextBox)(dialog, "txtSubjectLine").Text = "Your order"
                                  TestApp.Find(Of WeldaVan.UI.Forms.EmbeddedHtmlEditor)(dialog, "txtEmail").Text = "<p>Dear {contact_forename},</p>"
                                  TestApp.Find(Of System.Windows.Forms.Button)(dialog, "btnSelectAll").PerformClick()
                                  ' The Send click is posted rather than called directly, so any
                                  ' modal box it opens is answered by later ticks instead of
                                  ' blocking this one.
                                  dialog.BeginInvoke(New Action(AddressOf TestApp.Find(Of System.Windows.Forms.Button)(dialog, "btnSend").PerformClick))
                              End Sub
        user.Start()
        Try
            Call New CrmHelper().ShowNotifyDialog(list.GetFullState().ToByteArray())
        Finally
            ' Disposing the timer in Finally stops further ticks even if ShowNotifyDialog throws.
            user.Dispose()
        End Try

        Assert.Equal(LCase(_surname) & "@example.org|Your order", CStr(_manager.ExecuteScalar("select toaddresses || '|' || subject from dba.system_messagequeue where toaddresses = ?", LCase(_surname) & "@example.org")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim ignored As Boolean
        TestApp.ExpectedDialogs.TryRemove("Continue?", ignored)
        TestApp.ExpectedDialogs.TryRemove("Messages Queued", ignored)
        _manager.ExecuteNonQuery("delete from dba.system_messagequeue where toaddresses = ?", LCase(_surname) & "@example.org")
        ' Documents are found through the contact's contno, so they are removed before the contact
        ' row.
        _manager.ExecuteNonQuery("delete from dba.document where contno in (select contno from dba.contact where surname = ?)", _surname)
        _manager.ExecuteNonQuery("delete from dba.contact where surname = ?", _surname)
        TestApp.AssertNoErrorDialogs()
    End Sub
End Class
