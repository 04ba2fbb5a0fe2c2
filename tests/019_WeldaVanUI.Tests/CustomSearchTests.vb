' Drives the CRM search screen through its real forms to check two custom searches. The
' constructor seeds contacts and companies whose names carry a random prefix for each instance,
' installs searches 901901 and 901902 and reloads the cache. Dispose removes all of it and then
' asserts that no error dialog appeared. RunSearch opens the search dialog and steers it from a
' timer that ticks on the UI thread while the dialog runs. Each test's callback enters the
' criteria and starts the search.
Imports Microsoft.Win32
Imports WeldaVan.UI.CRM.Search
Imports WeldaVan.UI.CRM.Search.Controls
Imports WeldaVan.UI.DataWindow

''' <summary>
''' The search screens' own searches (dba.system_customsearch): a report with arguments, retrieved with
''' what the user types into its arguments form, and an advanced search, where the user types the
''' criteria into the list's columns (query mode).
''' </summary>
<Collection("WindowAction")>
Public Class CustomSearchTests
    Implements IDisposable

    Private ReadOnly _app As App
    Private ReadOnly _manager As WeldaVan.Database.ConnectionManager
    ''' <summary>
    ''' Seeded from a fresh Guid so ids differ between instances; they are drawn from 100000000 up
    ''' to 899999999.
    ''' </summary>
    Private ReadOnly _ids As New Random(Guid.NewGuid().GetHashCode())
    ''' <summary>
    ''' An eight-character prefix unique to each instance marks the seeded surnames and company
    ''' names, so searches and deletes touch only this instance's rows.
    ''' </summary>
    Private ReadOnly _prefix As String = "cs" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        _app = TestApp.LoggedIn()
        TestApp.WatchDialogs()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        For Each name In {"Brown", "Baker", "Adams"}
            _manager.ExecuteNonQuery("insert into dba.contact (contno, forename, surname) values (?, 'Ann', ?)", _ids.Next(100000000, 900000000), _prefix & name)
        Next
        ' The third company has the prefix after other text, so the %prefix% pattern in Dispose
        ' deletes it but the advanced search's prefix% criterion must not match it.
        For Each name In {_prefix & "Alpha", _prefix & "Beta", "Other " & _prefix}
            _manager.ExecuteNonQuery("insert into dba.company (compno, compname) values (?, ?)", _ids.Next(100000000, 900000000), name)
        Next
        ' Deleting first removes rows an earlier run may have left, so the insert does not hit
        ' duplicate ids.
        _manager.ExecuteNonQuery("delete from dba.system_customsearch where searchid in (901901, 901902)")
        ' 901902 has querymode 1 and no arguments form, which makes it the advanced search; 901901
        ' names an arguments form.
        _manager.ExecuteNonQuery("insert into dba.system_customsearch (searchid, objecttype, displayname, reportid, argumentsform, querymode, sequence, ""lock"") values " &
                                 "(901901, 'contact', 'Contacts by surname', 'd_list_contacts_bysurname', 'd_args_surname', '0', 1, '0'), " &
                                 "(901902, 'company', 'Companies (advanced)', 'd_list_company', '', '1', 1, '0')")
        ' The CRM reloads its cache when the cache summary changes.
        _app.GetCacheManager().ReloadCache()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.system_customsearch where searchid in (901901, 901902)")
        _manager.ExecuteNonQuery("delete from dba.system_dwlayout where dwname = 'd_list_company'")
        _manager.ExecuteNonQuery("delete from dba.contact where surname like ?", _prefix & "%")
        _manager.ExecuteNonQuery("delete from dba.company where compname like ?", "%" & _prefix & "%")
        For Each objectType In {"contact", "company"}
            ' ?. skips a missing key, and the False argument stops DeleteValue from throwing when
            ' the value is absent.
            Registry.CurrentUser.OpenSubKey("Software\WeldaVan\WeldaVan CRM 7\Search\" & objectType, True)?.DeleteValue("SelectedIndex", False)
        Next
        TestApp.AssertNoErrorDialogs()
    End Sub

    ''' <summary>
    ''' Opens the object type's search screen, picks the named search, lets the user's part run once
    ''' its list is there (it returns True when it has started the search), and gives back the rows
    ''' found once the search has finished.
    ''' </summary>
    Private Function RunSearch(objectType As String, searchName As String, userPart As Func(Of SearchControl, ReportViewer, Boolean)) As ReportViewer
        ' found stays Nothing unless the callback starts a search, in which case the
        ' Assert.NotNull after the dialog fails the test.
        Dim found As ReportViewer = Nothing
        Dim stage = 0
        Dim deadline = Stopwatch.StartNew()
        ' A Windows Forms timer ticks on the UI thread, so it keeps firing while LoadSearchDialog
        ' blocks in the dialog.
        Dim driver As New Timer() With {.Interval = 200}
        AddHandler driver.Tick, Sub()
                                    ' An advanced search first offers the columns to search by: the user keeps them.
                                    Dim chooser = Application.OpenForms.OfType(Of ChooseMoveColumns).FirstOrDefault()
                                    ' Clicking OK on the column chooser and returning leaves the
                                    ' remaining steps to later ticks.
                                    If chooser IsNot Nothing AndAlso chooser.Visible Then
                                        TestApp.Find(Of System.Windows.Forms.Button)(chooser, "cbOK").PerformClick()
                                        Return
                                    End If
                                    Dim form = Application.OpenForms.OfType(Of SearchForm).FirstOrDefault()
                                    If form Is Nothing OrElse Not form.Visible Then Return
                                    Dim search = TestApp.Find(Of SearchControl)(form, "MainSearchControl")
                                    ' After 60 seconds the form is closed so that the dialog
                                    ' returns. If no search was started by then, the NotNull check
                                    ' fails.
                                    If deadline.Elapsed > TimeSpan.FromSeconds(60) Then
                                        driver.Stop()
                                        form.Close()
                                    ElseIf stage = 0 Then
                                        Dim searches = TestApp.Find(Of System.Windows.Forms.ComboBox)(form, "cmbSearches")
                                        ' Single requires exactly one search in the list with the
                                        ' given display name.
                                        Dim item = searches.Items.Cast(Of SearchItem).Single(Function(i) i.DisplayName = searchName)
                                        ' The selection is posted with BeginInvoke so the combo's
                                        ' change handling runs after this tick, and stage 1 then
                                        ' waits for the resulting list.
                                        form.BeginInvoke(New Action(Sub() searches.SelectedItem = item))
                                        stage = 1
                                    ElseIf stage = 1 Then
                                        Dim results = search.GetSelectedSearchType().GetSearchTypeControl(False).Controls.Find("rvResults", True).OfType(Of ReportViewer).FirstOrDefault()
                                        ' The callback returns False while the screen is not
                                        ' ready, so the same stage is retried on the next tick.
                                        If results IsNot Nothing AndAlso userPart(search, results) Then
                                            stage = 2
                                            found = results
                                        End If
                                    ElseIf stage = 2 AndAlso search.Text.EndsWith(")") Then
                                        driver.Stop()
                                        form.Close()
                                    End If
                                End Sub
        driver.Start()
        Try
            SearchFactory.LoadSearchDialog(objectType, Nothing)
        Finally
            ' Disposing the timer stops its ticks once the dialog is gone, and also when
            ' LoadSearchDialog throws.
            driver.Dispose()
        End Try
        Assert.NotNull(found)
        Return found
    End Function

    <Fact>
    Public Sub ReportWithArguments_RetrievesWithTheArgumentTyped()
        Dim results = RunSearch("contact", "Contacts by surname",
                             Function(search, list)
                                 Dim arguments = search.GetSelectedSearchType().GetSearchTypeControl(False).Controls.Find("rvArguments", True).OfType(Of ReportViewer).Single()
                                 ' Until the arguments form has its single row, returning False
                                 ' waits for a later tick.
                                 If arguments.RowCount <> 1 Then Return False
                                 ' The pattern is the prefix followed by B%, matching Baker and
                                 ' Brown but not Adams.
                                 arguments.SetItem(1, "as_surname", _prefix & "B%")
                                 search.PerformSearch()
                                 Return True
                             End Function)

        ' Rows are sorted before comparing, so the order the report returns does not matter.
        Assert.Equal({_prefix & "Baker", _prefix & "Brown"}, Enumerable.Range(1, results.RowCount).Select(Function(r) results.GetItem(r, "surname")).OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub AdvancedSearch_RetrievesTheRowsMeetingTheCriteriaTypedIntoTheColumns()
        Dim results = RunSearch("company", "Companies (advanced)",
                             Function(search, list)
                                 ' Criteria can be typed into the list only once it is in query
                                 ' mode.
                                 If Not list.DataWindowControl.QueryMode Then Return False
                                 list.SetItem(1, "company_name", _prefix & "%")
                                 search.PerformSearch()
                                 Return True
                             End Function)

        ' After the search the list has left query mode and shows only the two companies whose
        ' names start with the prefix; the one named Other plus the prefix is excluded.
        Assert.False(results.DataWindowControl.QueryMode)
        Assert.Equal({_prefix & "Alpha", _prefix & "Beta"}, Enumerable.Range(1, results.RowCount).Select(Function(r) results.GetItem(r, "company_name")).OrderBy(Function(s) s).ToArray())
    End Sub
End Class
