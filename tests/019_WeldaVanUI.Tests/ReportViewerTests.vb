' Exercises the report viewer on a contact list: sorting and filtering through its grid style
' service, hiding a column with the column chooser, saving as CSV, drilling down to a row, and
' adding the list's contacts to a campaign activity. For each test the constructor deletes any
' saved layout for the list, then fills a viewer on a fresh form with three prefixed contacts.
' Dispose drops the drill-down receiver, the form and the rows. The class shares the WindowAction
' collection with the search tests, so xUnit runs them one after another.
Imports WeldaVan.Database
Imports WeldaVan.UI.DataWindow

''' <summary>
''' A list of contacts (DataWindow d_list_contacts_bysurname from the CRM database) in a ReportViewer: the
''' grid's sort from the context menu, choosing the columns, export to CSV, and drill-down to a
''' record, which asks the CRM's frame to open it through WindowAction.
''' </summary>
<Collection("WindowAction")>
Public Class ReportViewerTests
    Implements IDisposable

    Private ReadOnly _app As App
    Private ReadOnly _ids As New Random(Guid.NewGuid().GetHashCode())
    Private ReadOnly _prefix As String = "rv" & Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' The host form stays open for the whole test; the activity test's timeout closes every form
    ''' except this one.
    ''' </summary>
    Private ReadOnly _form As New Form()
    Private ReadOnly _viewer As New ReportViewer()

    Public Sub New()
        _app = TestApp.LoggedIn()
        TestApp.WatchDialogs()
        Dim manager = _app.GetConnectionFactory().GetConnectionManager()
        ' Removing any saved layout makes the grid start with its default columns, which the
        ' column-chooser test counts.
        manager.ExecuteNonQuery("delete from dba.system_dwlayout where dwname = ?", "d_list_contacts_bysurname")
        ' Listed out of alphabetical order, so the sort test's result can't simply mirror the
        ' insert order.
        Dim names = {"Brown", "Adams", "Clark"}
        For i = 0 To 2
            manager.ExecuteNonQuery("insert into dba.contact (contno, forename, surname, email) values (?, ?, ?, ?)",
                                    _ids.Next(100000000, 900000000), "Ann", _prefix & names(i), names(i).ToLower() & "@example.org")
        Next
        _viewer.Dock = DockStyle.Fill
        _form.Controls.Add(_viewer)
        _form.Show()
        Dim list As New WeldaVan.DataWindow.DataStore("d_list_contacts_bysurname", _app)
        _viewer.SetDataStore(list, True)
        ' The prefix pattern matches just this instance's three contacts; Retrieve returns their
        ' count.
        Assert.Equal(3, _viewer.Retrieve(_prefix & "%"))
        ' Lets queued window messages run so the grid is ready before a test uses it.
        TestApp.Pump()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clears the receiver that the drill-down test registers, which is shared beyond this
        ' instance.
        WindowAction.UnregisterReceiver()
        _form.Dispose()
        _app.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("delete from dba.contact where surname like ?", _prefix & "%")
        _app.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("delete from dba.system_dwlayout where dwname = ?", "d_list_contacts_bysurname")
        TestApp.AssertNoErrorDialogs()
    End Sub

    Private Function Surnames() As String()
        ' Rows are 1-based; the prefix is cut off so tests compare the bare names.
        Return Enumerable.Range(1, _viewer.RowCount).Select(Function(r) _viewer.GetItem(r, "surname").Substring(_prefix.Length)).ToArray()
    End Function

    <Fact>
    Public Sub Sort_FromTheContextMenu_OrdersTheRowsByTheColumn()
        Dim styles = _viewer.DataWindowControl.GetStyleService()
        ' The sort and filter calls belong to the grid style service, so the list must be shown as
        ' a grid.
        Assert.IsType(Of Styles.DwGridStyleService)(styles)

        styles.Sort("surname", SortDirection.Ascending)
        Assert.Equal({"Adams", "Brown", "Clark"}, Surnames())

        styles.Sort("surname", SortDirection.Descending)
        Assert.Equal({"Clark", "Brown", "Adams"}, Surnames())
    End Sub

    <Fact>
    Public Sub Filter_ExcludingAnEmptyCell_ThenBySelectionOfAQuotedText_KeepsTheRowWithThatText()
        Dim manager = _app.GetConnectionFactory().GetConnectionManager()
        ' Brown gets an empty email cell and Clark a forename containing double quotes, the two
        ' cases the filters must handle; the Retrieve below reloads the rows.
        manager.ExecuteNonQuery("update dba.contact set email = null where surname = ?", _prefix & "Brown")
        manager.ExecuteNonQuery("update dba.contact set forename = ? where surname = ?", "Ann ""Jo""", _prefix & "Clark")
        Assert.Equal(3, _viewer.Retrieve(_prefix & "%"))
        Dim styles = _viewer.DataWindowControl.GetStyleService()

        ' IndexOf is 0-based and rows are 1-based, hence the +1; excluding Brown's empty email
        ' cell drops Brown, and the remaining order isn't fixed, so it is sorted before comparing.
        styles.FilterExcludingSelection(Array.IndexOf(Surnames(), "Brown") + 1, "email")
        Assert.Equal({"Adams", "Clark"}, Surnames().OrderBy(Function(n) n))

        ' Filtering by Clark's forename, Ann "Jo", must keep only Clark and not Adams's plain Ann,
        ' so the quotes have to survive in the filter.
        styles.FilterBySelection(Array.IndexOf(Surnames(), "Clark") + 1, "forename")
        Assert.Equal({"Clark"}, Surnames())
    End Sub

    <Fact>
    Public Sub ChooseColumns_HidesTheColumnsMovedOut()
        Using dialog As New ChooseMoveColumns()
            dialog.SetDataWindow(_viewer.DataWindowControl, "d_list_contacts_bysurname", "", "")
            dialog.Show()
            TestApp.Pump()
            Dim visible = TestApp.Find(Of ListBox)(dialog, "lstVisibleItems")
            ' The default layout shows five columns.
            Assert.Equal(5, visible.Items.Count)

            visible.ClearSelected()
            ' Items are read late-bound through ColumnName; only email is selected and then moved
            ' out of the visible list.
            visible.SetSelected(visible.Items.Cast(Of Object).ToList().FindIndex(Function(i) i.ColumnName = "email"), True)
            TestApp.Find(Of Button)(dialog, "btnLeft").PerformClick()
            TestApp.Find(Of Button)(dialog, "cbOK").PerformClick()
        End Using

        ' Describe reports visibility as the text 0 or 1.
        Assert.Equal("0", _viewer.Describe("email.visible"))
        Assert.Equal("1", _viewer.Describe("surname.visible"))
        ' The user's layout is kept in the database for the next time the list opens.
        Assert.True(CInt(_app.GetConnectionFactory().GetConnectionManager().ExecuteScalar(
            "select count(*) from dba.system_dwlayout where dwname = 'd_list_contacts_bysurname' and objectname = 'surname'")) > 0)
    End Sub

    <Fact>
    Public Sub SaveAs_Csv_WritesTheRows()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), _prefix & ".csv")
        Try
            ' SaveAs returns 1 on success.
            Assert.Equal(1, _viewer.DataWindowControl.SaveAs(file, Sybase.DataWindow.FileSaveAsType.CSV))
            Dim lines = IO.File.ReadAllLines(file)
            ' A header line plus the three rows.
            Assert.Equal(4, lines.Length)
            Assert.Contains(lines, Function(l) l.Contains(_prefix & "Adams") AndAlso l.Contains("adams@example.org"))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub DrillDown_AsksTheCrmToOpenTheRowsContact()
        Dim received As WindowAction = Nothing
        ' Captures the request the drill-down sends and answers RESULT_OK.
        WindowAction.RegisterReceiver(Nothing, Function(action)
                                                   received = action
                                                   Return WindowAction.RESULT_OK
                                               End Function)
        _viewer.DrillDownEnabled = True
        ' Row 2 is made current so the request must carry that row's contact, not the first one.
        _viewer.DataWindowControl.SetRow(2)

        _viewer.OnDrillDown()

        Assert.Equal("openwindow", received.GetAction())
        Assert.Equal("contact", received.GetParameterValue("objecttype"))
        Assert.Equal(_viewer.GetItem(2, "contno"), received.GetParameterValue("objectid"))
        Assert.Equal("2", received.GetParameterValue("currentrow"))
        ' FullState is only checked for presence; its content is not compared.
        Assert.NotNull(received.FullState)
    End Sub
    <Fact>
    Public Sub AddToCampaignActivity_AddsTheListsContactsToTheActivityPickedInTheSearch()
        Dim manager = _app.GetConnectionFactory().GetConnectionManager()
        ' The search below finds this activity by its description; it is removed in Finally.
        manager.ExecuteNonQuery("insert into dba.campaignactivity (campaignactivityid, description) values (8102, 'T27 add contacts') on conflict do nothing")
        TestApp.ExpectedDialogs("Action Completed") = True
        Dim stage = 0
        Dim deadline = Stopwatch.StartNew()
        Dim user As New Timer() With {.Interval = 200}
        AddHandler user.Tick, Sub()
                                  If deadline.Elapsed > TimeSpan.FromSeconds(60) Then
                                      user.Stop()
                                      ' On timeout every form except the host is closed, newest
                                      ' first, so the action call returns.
                                      For Each open In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot _form).Reverse().ToList()
                                          open.Close()
                                      Next
                                      Return
                                  End If
                                  ' The end: "open the activity now?" is answered No.
                                  Dim done = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.Text = "Action Completed")
                                  If done IsNot Nothing Then
                                      user.Stop()
                                      Dim no = done.Controls.OfType(Of System.Windows.Forms.Button).First(Function(b) b.Text.Replace("&", "") = "No")
                                      done.BeginInvoke(New Action(AddressOf no.PerformClick))
                                      Return
                                  End If
                                  ' The activity is picked in the search dialog.
                                  Dim form = Application.OpenForms.OfType(Of CRM.Search.SearchForm).FirstOrDefault()
                                  If form Is Nothing OrElse Not form.Visible Then Return
                                  Dim search = TestApp.Find(Of CRM.Search.Controls.SearchControl)(form, "MainSearchControl")
                                  ' Stage 0 starts the search once; stage 1 waits until the title
                                  ' shows a single result.
                                  If stage = 0 Then
                                      stage = 1
                                      search.SetSearchText("T27 add")
                                      search.PerformSearch()
                                  ElseIf stage = 1 AndAlso search.Text.EndsWith(" (1)") Then
                                      stage = 2
                                      ' Searches the whole control tree for rvMain viewers and
                                      ' takes the one holding the single result.
                                      Dim results = search.GetSelectedSearchType().GetSearchTypeControl(False).Controls.Find("rvMain", True).OfType(Of ReportViewer).First(Function(v) v.RowCount = 1)
                                      results.DataWindowControl.SetRow(1)
                                      TestApp.Find(Of System.Windows.Forms.Button)(form, "btnOK").PerformClick()
                                  End If
                              End Sub
        Try
            user.Start()
            ' The call returns only after the timer has worked through the search and the
            ' completion box.
            Actions.AddContactsToActivityAction.SelectActivityAddContacts(_viewer.DataWindowControl)
            ' All three list contacts must now be linked to the activity.
            Assert.Equal(3, CInt(manager.ExecuteScalar("select count(*) from dba.campaignactivitycontact a join dba.contact c on c.contno = a.contno where a.campaignactivityid = 8102 and c.surname like ?", _prefix & "%")))
        Finally
            user.Dispose()
            manager.ExecuteNonQuery("delete from dba.campaignactivitycontact where campaignactivityid = 8102")
            manager.ExecuteNonQuery("delete from dba.campaignactivity where campaignactivityid = 8102")
            ' The expected title is removed so later tests don't inherit it.
            TestApp.ExpectedDialogs.TryRemove("Action Completed", Nothing)
            ' The next test starts as the program does, with no owner set.
            Config.SetParentForm(CType(Nothing, System.Windows.Forms.IWin32Window))
        End Try
    End Sub
End Class
