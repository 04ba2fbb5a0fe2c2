' Checks that the infobase search, opened for a plain problem with a unique word and one problem
' type, lists only the article of that type, shows its solution, and on closing links the article
' marked useful to that problem. The constructor seeds two problem types, the problem, and two
' articles that share the word but not the type, and Dispose removes them. The test drives the
' modal dialog from a Windows Forms timer whose ticks run inside ShowDialog's message loop,
' playing the user.
Imports WeldaVan.UI.CRM.General

''' <summary>
''' The infobase search: articles (problems kept in the infobase) found by a word of their text
''' and type; those the user marks useful are linked to the problem the search was opened from.
''' </summary>
Public Class InfobaseSearchTests
    Implements IDisposable

    Private ReadOnly _app As App
    Private ReadOnly _manager As WeldaVan.Database.ConnectionManager
    ''' <summary>
    ''' Seeded from a new GUID so each test instance draws its own ids; Next(100000000, 900000000)
    ''' yields nine-digit values from 100000000 to 899999999.
    ''' </summary>
    Private ReadOnly _ids As New Random(Guid.NewGuid().GetHashCode())
    ''' <summary>
    ''' "ib" plus the first 8 hex digits of a GUID gives a 10-character word that only this
    ''' instance's two articles contain.
    ''' </summary>
    Private ReadOnly _word As String = "ib" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Private ReadOnly _problem As Integer = _ids.Next(100000000, 900000000)
    Private ReadOnly _printerArticle As Integer = _ids.Next(100000000, 900000000)
    Private ReadOnly _networkArticle As Integer = _ids.Next(100000000, 900000000)

    Public Sub New()
        _app = TestApp.LoggedIn()
        TestApp.WatchDialogs()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ' The types are shared by every instance, hence on conflict do nothing; the problem itself
        ' is inserted without the infobase flag the two articles carry.
        _manager.ExecuteNonQuery("insert into dba.probtype (probtypecd, typedesc) values ('UI019HW', 'Hardware'), ('UI019NET', 'Network') on conflict do nothing")
        _manager.ExecuteNonQuery("insert into dba.problem (probno, description) values (?, 'Cannot print')", _problem)
        _manager.ExecuteNonQuery("insert into dba.problem (probno, description, probtypecd, symptoms, solution, infobase) values (?, ?, 'UI019HW', 'Paper jams', 'Open tray 2', 1)", _printerArticle, "Printer " & _word)
        ' Both articles contain the word and only their type differs, so finding just the printer
        ' article shows that the type filter was applied.
        _manager.ExecuteNonQuery("insert into dba.problem (probno, description, probtypecd, symptoms, solution, infobase) values (?, ?, 'UI019NET', 'No link', 'Replace the cable', 1)", _networkArticle, "Router " & _word)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Link rows keyed by the problem go first, then the problems, and the types last, after
        ' the articles that use them.
        _manager.ExecuteNonQuery("delete from dba.infobase_seealso where probno = ?", _problem)
        _manager.ExecuteNonQuery("delete from dba.problem where probno in (?, ?, ?)", _problem, _printerArticle, _networkArticle)
        _manager.ExecuteNonQuery("delete from dba.probtype where probtypecd in ('UI019HW', 'UI019NET')")
        TestApp.AssertNoErrorDialogs()
    End Sub

    <Fact>
    Public Sub Search_FindsTheArticlesOfTheType_AndLinksTheUsefulOnesToTheProblem()
        Dim found As String() = Nothing
        Dim details As String = Nothing
        Using dialog As New InfobaseSearchDialog(_problem, _word, "UI019HW")
            Dim deadline = Stopwatch.StartNew()
            Dim user As New Timer() With {.Interval = 200}
            ' Once the first article's details show, the user marks it useful and closes the search.
            AddHandler user.Tick, Sub()
                                      ' Ticks can start before ShowDialog has shown the dialog;
                                      ' until then there is nothing to act on.
                                      If Not dialog.Visible Then Return
                                      details = TestApp.Find(Of System.Windows.Forms.TextBox)(dialog, "txtDetails").Text
                                      ' Waits for the details to fill, but after 30 seconds goes
                                      ' on anyway, so the dialog closes and the asserts report the
                                      ' failure instead of the test hanging.
                                      If details = "" AndAlso deadline.Elapsed < TimeSpan.FromSeconds(30) Then Return
                                      user.Stop()
                                      Dim results = TestApp.Find(Of WeldaVan.UI.DataWindow.ReportViewer)(dialog, "rvResults")
                                      ' Report rows are 1-based, hence Range(1, RowCount).
                                      found = Enumerable.Range(1, results.RowCount).Select(Function(r) results.GetItem(r, "probno")).ToArray()
                                      ' Marking row 1 useful before Close is what should make the
                                      ' dialog write the link checked at the end.
                                      results.SetItem(1, "useful", "1")
                                      dialog.Close()
                                  End Sub
            user.Start()
            dialog.ShowDialog()
            user.Dispose()
        End Using

        Assert.Equal({CStr(_printerArticle)}, found)
        Assert.Contains("Open tray 2", details)
        ' Both sides go through CLng, so the comparison holds whatever integer type the provider
        ' returns.
        Assert.Equal(CLng(_printerArticle), CLng(_manager.ExecuteScalar("select infobaseno from dba.infobase_seealso where probno = ?", _problem)))
    End Sub
End Class
