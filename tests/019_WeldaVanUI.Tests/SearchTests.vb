' Drives the search dialog from a timer that ticks while SearchFactory.LoadSearchDialog holds the
' dialog open, and checks its quick search in three cases. Contacts are found by surname start,
' the pick is handed back and the text is kept in the registry history; one seeded row is found
' for each of twelve record types; and a sales ledger search is run first for one operating
' company, then for all. Each tick finds the open search form and types and runs a search once. It
' then waits until the control's title ends with the result count, reads the count, and closes the
' form or clicks OK. The constructor adds two prefixed contacts that Dispose deletes.
Imports Microsoft.Win32
Imports WeldaVan.UI.CRM.Search
Imports WeldaVan.UI.CRM.Search.Controls

''' <summary>
''' The contact search screen: the quick search finds contacts by the start of their surname, the
''' search is kept in the user's history, and OK hands back the contact picked.
''' </summary>
<Collection("WindowAction")>
Public Class SearchTests
    Implements IDisposable

    Private ReadOnly _app As App
    Private ReadOnly _ids As New Random(Guid.NewGuid().GetHashCode())
    ''' <summary>
    ''' Both surnames start with this prefix, which the quick search and the cleanup both rely on.
    ''' </summary>
    Private ReadOnly _prefix As String = "sr" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        _app = TestApp.LoggedIn()
        TestApp.WatchDialogs()
        Dim manager = _app.GetConnectionFactory().GetConnectionManager()
        ' Both names begin with B, so a search for the prefix plus b should find exactly two.
        Dim names = {"Brown", "Baker"}
        For i = 0 To 1
            manager.ExecuteNonQuery("insert into dba.contact (contno, forename, surname) values (?, ?, ?)", _ids.Next(100000000, 900000000), "Ann", _prefix & names(i))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _app.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("delete from dba.contact where surname like ?", _prefix & "%")
        TestApp.AssertNoErrorDialogs()
    End Sub

    <Fact>
    Public Sub QuickSearch_FindsContactsBySurnameAndReturnsThePickedOne()
        Dim found As Integer = -1
        Dim picked As String = Nothing
        Dim stage = 0
        Dim deadline = Stopwatch.StartNew()
        Dim driver As New Timer() With {.Interval = 200}
        AddHandler driver.Tick, Sub()
                                    Dim form = Application.OpenForms.OfType(Of SearchForm).FirstOrDefault()
                                    ' The timer starts before the dialog exists, so ticks do
                                    ' nothing until it is shown.
                                    If form Is Nothing OrElse Not form.Visible Then Return
                                    ' After 60 seconds the form is closed so LoadSearchDialog
                                    ' returns and the asserts report the failure.
                                    If deadline.Elapsed > TimeSpan.FromSeconds(60) Then
                                        driver.Stop()
                                        form.Close()
                                        Return
                                    End If
                                    Dim search = TestApp.Find(Of SearchControl)(form, "MainSearchControl")
                                    If stage = 0 Then
                                        stage = 1
                                        ' The test expects the lower-case b to find both Brown and
                                        ' Baker.
                                        search.SetSearchText(_prefix & "b")
                                        search.PerformSearch()
                                    ' The count shows in the title once the search has finished (and its history is saved).
                                    ElseIf stage = 1 AndAlso search.Text.EndsWith(" (2)") Then
                                        stage = 2
                                        driver.Stop()
                                        found = search.GetRowCount()
                                        ' Finds every rvMain viewer in the search type's control
                                        ' and takes the one holding both results.
                                        Dim results = search.GetSelectedSearchType().GetSearchTypeControl(False).Controls.Find("rvMain", True).OfType(Of WeldaVan.UI.DataWindow.ReportViewer).First(Function(v) v.RowCount = 2)
                                        ' Baker is picked by surname rather than by row position,
                                        ' so the row order of the results does not matter.
                                        Dim row = Enumerable.Range(1, results.RowCount).First(Function(r) results.GetItem(r, "contact_surname") = _prefix & "Baker")
                                        results.DataWindowControl.SetRow(row)
                                        ' The picked contno is what the returned value's ObjectId
                                        ' must equal.
                                        picked = results.GetItem(row, "contact_contno")
                                        TestApp.Find(Of System.Windows.Forms.Button)(form, "btnOK").PerformClick()
                                    End If
                                End Sub
        Try
            driver.Start()
            ' Returns only after the form closes, with the value chosen by OK.
            Dim value = SearchFactory.LoadSearchDialog("contact", Nothing)

            Assert.Equal(2, found)
            Assert.NotNull(value)
            Assert.Equal("contact", value.ObjectType)
            Assert.Equal(picked, value.ObjectId)
            ' Quick-search history is kept per record type under the current user's registry key;
            ' any value equal to the search text passes.
            Dim history = Registry.CurrentUser.OpenSubKey("Software\WeldaVan\WeldaVan CRM 7\Search\contact\quicksearch")
            Assert.Contains(_prefix & "b", history.GetValueNames().Select(Function(n) CStr(history.GetValue(n))))
        Finally
            driver.Dispose()
        End Try
    End Sub
    ''' <summary>The search dialog's quick search of each record type finds that type's row of the tests (ids 8101).</summary>
    <Fact>
    Public Sub QuickSearch_OfEachRecordType_FindsItsRecord()
        Dim manager = _app.GetConnectionFactory().GetConnectionManager()
        Dim rows = {"insert into dba.lead (leadno, description) values (8101, 'T27 lead')", "insert into dba.problem (probno, description, infobase) values (8101, 'T27 problem', 0)",
                    "insert into dba.quotehdr (quoteno, opco_code, customerorderref) values (8101, 'UK', 'T27 quote')", "insert into dba.campaign (campaignid, description) values (8101, 'T27 campaign')",
                    "insert into dba.contract (contractid, description) values (8101, 'T27 contract')", "insert into dba.document (documentno, description) values (8101, 'T27 document')",
                    "insert into dba.job (jobid, description) values (8101, 'T27 job')", "insert into dba.mailmerge (mailmergeid, description) values (8101, 'T27 mail merge')",
                    "insert into dba.prodcatg (opco_code, prodcateg, categdesc, obsolete) values ('UK', 'T27CAT', 'T27 category', 0)", "insert into dba.sledger (opco, sledgerid, name) values ('UK', 'T27SL', 'T27 ledger')",
                    "insert into dba.pledger (opco, pledgerid, name) values ('UK', 'T27PL', 'T27 supplier')", "insert into dba.campaignactivity (campaignactivityid, description) values (8101, 'T27 activity')"}
        Dim found As New Dictionary(Of String, Integer)
        Try
            For Each statement In rows
                ' on conflict do nothing leaves an existing row with the same key in place instead
                ' of failing the insert.
                manager.ExecuteNonQuery(statement & " on conflict do nothing")
            Next
            ' The types follow the same order as the rows above, and each opens its own dialog.
            For Each type In {"lead", "problem", "quote", "campaign", "contract", "document", "job", "mailmerge", "prodcatg", "sledger", "pledger", "campaignactivity"}
                Dim deadline = Stopwatch.StartNew()
                Dim searched = False
                Using driver As New Timer() With {.Interval = 200}
                    AddHandler driver.Tick, Sub()
                                                Dim form = Application.OpenForms.OfType(Of SearchForm).FirstOrDefault()
                                                If form Is Nothing OrElse Not form.Visible Then Return
                                                Dim search = TestApp.Find(Of SearchControl)(form, "MainSearchControl")
                                                If Not searched Then
                                                    searched = True
                                                    ' The text matches the start of every seeded
                                                    ' description; an expected count of 1 per type shows
                                                    ' that each search looks only at its own records.
                                                    search.SetSearchText("t27 ")
                                                    search.PerformSearch()
                                                ElseIf search.Text.EndsWith(")") OrElse deadline.Elapsed > TimeSpan.FromSeconds(30) Then
                                                    driver.Stop()
                                                    found(type) = search.GetRowCount()
                                                    form.Close()
                                                End If
                                            End Sub
                    driver.Start()
                    SearchFactory.LoadSearchDialog(type, Nothing)
                End Using
            Next
        Finally
            ' Cleanup runs before the asserts, so the rows are removed even when a search fails.
            For Each statement In {"delete from dba.lead where leadno = 8101", "delete from dba.problem where probno = 8101", "delete from dba.quotehdr where quoteno = 8101",
                                   "delete from dba.campaign where campaignid = 8101", "delete from dba.contract where contractid = 8101", "delete from dba.document where documentno = 8101",
                                   "delete from dba.job where jobid = 8101", "delete from dba.mailmerge where mailmergeid = 8101", "delete from dba.prodcatg where prodcateg = 'T27CAT'",
                                   "delete from dba.sledger where sledgerid = 'T27SL'", "delete from dba.pledger where pledgerid = 'T27PL'", "delete from dba.campaignactivity where campaignactivityid = 8101"}
                manager.ExecuteNonQuery(statement)
            Next
        End Try
        ' Pairs are compared as type=count strings so that a failure names the type.
        Assert.Equal({"lead=1", "problem=1", "quote=1", "campaign=1", "contract=1", "document=1", "job=1", "mailmerge=1", "prodcatg=1", "sledger=1", "pledger=1", "campaignactivity=1"},
                     found.Select(Function(f) f.Key & "=" & f.Value).ToArray())
    End Sub
    ''' <summary>A quick search for all operating companies after one for a single company finds the rows of every company.</summary>
    <Fact>
    Public Sub QuickSearch_ForAllCompanies_AfterOneCompany_FindsTheRowsOfEach()
        Dim manager = _app.GetConnectionFactory().GetConnectionManager()
        For Each opco In {"UK", "UI"}
            ' The same ledger id under two companies: one row for UK alone, two for all companies.
            manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name) values (?, ?, ?)", opco, _prefix, _prefix & " ledger")
        Next
        Dim found As New List(Of Integer)
        Dim stage = 0
        Try
            Using driver As New Timer() With {.Interval = 200}
                Dim deadline = Stopwatch.StartNew()
                AddHandler driver.Tick, Sub()
                                            Dim form = Application.OpenForms.OfType(Of SearchForm).FirstOrDefault()
                                            If form Is Nothing OrElse Not form.Visible Then Return
                                            Dim search = TestApp.Find(Of SearchControl)(form, "MainSearchControl")
                                            Dim opcos = TestApp.Find(Of System.Windows.Forms.ComboBox)(form, "cmbOpCode")
                                            ' Stage 3 means both counts are in; the next tick
                                            ' closes the form.
                                            If stage = 3 OrElse deadline.Elapsed > TimeSpan.FromSeconds(60) Then
                                                driver.Stop()
                                                form.Close()
                                            ElseIf stage = 0 OrElse (stage = 1 AndAlso search.Text.EndsWith(")")) Then
                                                If stage = 1 Then found.Add(search.GetRowCount())
                                                ' Clearing the title removes the old count, so the
                                                ' next check for ) waits for the new search.
                                                search.Text = ""
                                                ' The company UK first, then "All Operating Companies" (code "").
                                                opcos.SelectedItem = opcos.Items.Cast(Of WeldaVan.Configuration.OperatingCompany).Single(Function(o) o.Code = If(stage = 0, "UK", ""))
                                                search.SetSearchText(_prefix)
                                                search.PerformSearch()
                                                stage += 1
                                            ElseIf stage = 2 AndAlso search.Text.EndsWith(")") Then
                                                found.Add(search.GetRowCount())
                                                stage = 3
                                            End If
                                        End Sub
                driver.Start()
                SearchFactory.LoadSearchDialog("sledger", Nothing)
            End Using
        Finally
            manager.ExecuteNonQuery("delete from dba.sledger where sledgerid = ?", _prefix)
        End Try
        ' 1 for UK alone, then 2 for all companies.
        Assert.Equal({1, 2}, found.ToArray())
    End Sub
End Class
