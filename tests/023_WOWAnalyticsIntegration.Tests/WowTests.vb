' The tests drive WOWIntegration through reflection. ClickCrmLink calls its private Navigating
' handler with a built URL and returns whether the navigation was cancelled. LinkedLeads fills its
' private permalinklist, runs updateLoggedPermalinks and returns loggedlinks. The constructor logs
' in the shared App and registers a WindowAction receiver that records each action as "action
' objecttype objectid". Dialogs the window opens are answered by steps registered on a
' DialogDriver, and each test then checks its Errors and PendingSteps. Every division and company
' the tests create is named with a random prefix, and Dispose deletes by that prefix.
Imports System.Collections
Imports System.Reflection
Imports WeldaVan.STS
Imports WeldaVan.UI.CRM.Search
Imports WeldaVan.UI.CRM.Search.Controls
Imports WeldaVan.UI.DataWindow

' The tests show forms and dialogs and share one App: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The CRM side of the analytics window: a lead of the page linked to a CRM division (created in the division dialog
''' and given the lead's permalink), the query that finds the linked leads for their tick marks, and a linked lead
''' opening its division in the CRM. The page itself (the analytics site in a browser) is not to be had here: the tests
''' hand the window the link clicks and permalinks its page would.
''' </summary>
Public Class WowTests
    Implements IDisposable

    ''' <summary>
    ''' Seeded from a new Guid; divno and compno values are drawn from 100000000 up to, but not
    ''' including, 900000000.
    ''' </summary>
    Private ReadOnly _ids As New Random(Guid.NewGuid().GetHashCode())
    ''' <summary>
    ''' "wow" plus eight hex digits of a new Guid. Deleting names LIKE prefix% therefore reaches
    ''' only rows this test object created.
    ''' </summary>
    Private ReadOnly _prefix As String = "wow" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Private ReadOnly _dialogs As New DialogDriver()
    Private ReadOnly _actions As New List(Of String)
    Private ReadOnly _window As WOWIntegration

    Public Sub New()
        ' Behind the program's login (its ids are placeholders, which the add-in register check refuses): the App is
        ' logged in to profile 1 with the test add-in's registered ids.
        ProfileService.EnsureStarted()
        Dim app = WeldaVan.App.SharedInstance
        app.SetProfile("1")
        app.SetUserID("dba")
        app.SetPassword("sql")
        app.SetDeveloperID(ApiLogin.DeveloperId())
        app.SetApplicationID(ApiLogin.AppId())
        Dim rc = app.Initialise()
        ' Only a negative return code fails here, whereas TestApp.LoggedIn accepts nothing but 1.
        If rc < 0 Then Throw New InvalidOperationException("Initialise returned " & rc)
        ' Every action the window sends is recorded and answered with RESULT_OK, so the window
        ' sees success and the test can check what was sent.
        WindowAction.RegisterReceiver(New Control(), Function(action)
                                                        _actions.Add(action.GetAction() & " " & action.GetParameterValue("objecttype") & " " & action.GetParameterValue("objectid"))
                                                        Return WindowAction.RESULT_OK
                                                    End Function)
        _window = New WOWIntegration()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _dialogs.Dispose()
        WindowAction.UnregisterReceiver()
        _window.Dispose()
        Try
            ' DeleteSetting throws ArgumentException when the section does not exist, as when a
            ' test saved no setting; that case is ignored.
            DeleteSetting("WOWAnalytics")
        Catch ex As ArgumentException
        End Try
        ' Companies and addresses are found through prefixed divisions, so they are deleted before
        ' the division rows. Prefixed companies without a division go last.
        Execute("delete from dba.company where compno in (select compno from dba.division where divname like ?)", _prefix & "%")
        Execute("delete from dba.address where addrno in (select addrno from dba.division where divname like ?)", _prefix & "%")
        Execute("delete from dba.division where divname like ?", _prefix & "%")
        Execute("delete from dba.company where compname like ?", _prefix & "%")
    End Sub

    Private Shared Sub Execute(sql As String, ParamArray args As Object())
        WeldaVan.App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(sql, args)
    End Sub

    Private Shared Function Scalar(sql As String, ParamArray args As Object()) As Object
        Return WeldaVan.App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteScalar(sql, args)
    End Function

    ''' <summary>A click on a lead's CRM link in the page.</summary>
    Private Function ClickCrmLink(permalink As String, leadName As String) As Boolean
        ' The URL carries crm=true, the permalink and the escaped lead name; the target frame is
        ' empty.
        Dim e As New WebBrowserNavigatingEventArgs(New Uri("https://app.wowanalytics.co.uk/leads?crm=true&permalink=" & permalink & "&leadName=" & Uri.EscapeDataString(leadName)), "")
        ' The window is passed as the sender; afterwards e.Cancel tells whether the window took
        ' the click.
        GetType(WOWIntegration).GetMethod("wb_wowbrowser_Navigating", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(_window, {_window, e})
        Return e.Cancel
    End Function

    ''' <summary>A division already linked to a permalink.</summary>
    Private Function LinkedDivision(permalink As String) As Integer
        Dim divno = _ids.Next(100000000, 900000000)
        Execute("insert into dba.division (divno, divname, wowpermalink) values (?, ?, ?)", divno, _prefix & " linked", permalink)
        Return divno
    End Function

    ''' <summary>The leads the page shows (its buttons' permalinks), and the query that finds which are linked.</summary>
    Private Function LinkedLeads(ParamArray permalinks As String()) As Hashtable
        ' permalinklist maps each permalink to its lead's text; the test adds entries as the
        ' page's buttons would.
        Dim shown = CType(GetType(WOWIntegration).GetField("permalinklist", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(_window), Hashtable)
        For Each permalink In permalinks
            shown(permalink) = "Lead " & permalink
        Next
        ' updateLoggedPermalinks fills loggedlinks, which maps each linked permalink to its
        ' division number, as the tick-mark test checks.
        GetType(WOWIntegration).GetMethod("updateLoggedPermalinks", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(_window, Nothing)
        Return CType(GetType(WOWIntegration).GetField("loggedlinks", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(_window), Hashtable)
    End Function

    <Fact>
    Public Sub UnlinkedLead_CreatesADivisionInTheDialogAndSavesThePermalinkOnIt()
        ' With skiplinkprompt False the prompt appears; the step ticks its skip box, so the
        ' setting must read "True" afterwards.
        SaveSetting("WOWAnalytics", "Settings", "skiplinkprompt", "False")
        ' The division dialog creates a new division; the prompt that follows has its skip box
        ' ticked and is confirmed.
        _dialogs.On(Of DivisionSearch)(Function(dialog) DialogDriver.Click(dialog, "btnCreate"))
        _dialogs.On(Of OpenInCRMPrompt)(Function(dialog)
                                            dialog.Controls.Find("chkSkipPrompt", True).OfType(Of CheckBox).Single().Checked = True
                                            Return DialogDriver.Click(dialog, "OK_Button")
                                        End Function)

        Assert.True(ClickCrmLink(_prefix & "-p1", _prefix & " Acme Ltd"))

        Assert.True(_dialogs.Errors.Count = 0, String.Join(vbLf, _dialogs.Errors))
        Assert.Equal(0, _dialogs.PendingSteps)
        ' The created division is named after the lead, here prefix plus " Acme Ltd".
        Assert.Equal(_prefix & "-p1", CStr(Scalar("select wowpermalink from dba.division where divname = ?", _prefix & " Acme Ltd")))
        Assert.Equal("True", GetSetting("WOWAnalytics", "Settings", "skiplinkprompt", "False"))
    End Sub

    ''' <summary>Searches the dialog's list for the prefix, then selects the row whose column holds the value; True once selected.</summary>
    Private Function SearchAndPick(search As SearchControl, ByRef searched As Boolean, column As String, value As String) As Boolean
        ' The first call only starts the search and returns False, so the caller tries again once
        ' the results are shown.
        If Not searched Then
            searched = True
            search.SetSearchText(_prefix)
            search.PerformSearch()
            Return False
        End If
        ' Takes the first visible viewer that has rows; its rows are numbered from 1.
        Dim viewer = Descendants(search).OfType(Of ReportViewer).FirstOrDefault(Function(v) v.Visible AndAlso v.RowCount > 0)
        If viewer Is Nothing Then Return False
        ' FirstOrDefault gives 0 when no row holds the value, because rows start at 1.
        Dim row = Enumerable.Range(1, viewer.RowCount).FirstOrDefault(Function(r) viewer.GetItem(r, column) = value)
        If row = 0 Then Return False
        viewer.DataWindowControl.SetRow(row)
        ' True only once the search control reports the picked row as current.
        Return search.CurrentRow() = row
    End Function

    Private Shared Function Find(Of T As Control)(parent As Control, name As String) As T
        Return CType(parent.Controls.Find(name, True).Single(), T)
    End Function

    Private Shared Function Descendants(root As Control) As IEnumerable(Of Control)
        ' Lists every nested control depth-first, each parent before its children.
        Return root.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    <Fact>
    Public Sub UnlinkedLead_PickingAnExistingDivisionSavesThePermalinkOnIt()
        SaveSetting("WOWAnalytics", "Settings", "skiplinkprompt", "True")
        Dim divno = _ids.Next(100000000, 900000000)
        Execute("insert into dba.division (divno, divname) values (?, ?)", divno, _prefix & " existing")
        Dim searched = False
        ' The user finds the division and double-clicks its row.
        _dialogs.On(Of DivisionSearch)(Function(dialog)
                                           Dim search = Find(Of SearchControl)(dialog, "scMain")
                                           ' Returns False until the division's row is selected;
                                           ' the step is then tried again.
                                           If Not SearchAndPick(search, searched, "division_divno", CStr(divno)) Then Return False
                                           Dim list = search.GetSelectedSearchType().GetSearchTypeControl(True)
                                           ' DrillDown is queued with BeginInvoke so it runs after
                                           ' this step has returned.
                                           dialog.BeginInvoke(New Action(Sub() list.DrillDown()))
                                           Return True
                                       End Function)

        Assert.True(ClickCrmLink(_prefix & "-p5", "New lead"))

        Assert.True(_dialogs.Errors.Count = 0, String.Join(vbLf, _dialogs.Errors))
        Assert.Equal(0, _dialogs.PendingSteps)
        Assert.Equal(_prefix & "-p5", CStr(Scalar("select wowpermalink from dba.division where divno = ?", divno)))
        ' Exactly one prefixed division exists, the existing one, so no new division was created.
        Assert.Equal(1, CInt(Scalar("select count(*) from dba.division where divname like ?", _prefix & "%")))
        ' No window action was sent, so picking the division opened nothing in the CRM.
        Assert.Empty(_actions)
    End Sub

    <Fact>
    Public Sub UnlinkedLead_ANewDivisionOfAnExistingCompanyCreatesNoCompany()
        SaveSetting("WOWAnalytics", "Settings", "skiplinkprompt", "True")
        Dim compno = _ids.Next(100000000, 900000000)
        Execute("insert into dba.company (compno, compname) values (?, ?)", compno, _prefix & " Holdings")
        Dim searched = False
        ' "Use an existing company" opens the company search; the company picked there owns the new division.
        _dialogs.On(Of DivisionSearch)(Function(dialog)
                                           Dim existing = Find(Of RadioButton)(dialog, "RdoExistingCompany")
                                           ' The radio button is checked through BeginInvoke and
                                           ' the step returns False; on a later call it is seen as
                                           ' checked.
                                           If Not existing.Checked Then
                                               dialog.BeginInvoke(New Action(Sub() existing.Checked = True))
                                               Return False
                                           End If
                                           ' While the company search form is open, the division
                                           ' dialog does not act.
                                           If Application.OpenForms.OfType(Of SearchForm).Any() Then Return False
                                           Return DialogDriver.Click(dialog, "btnCreate")
                                       End Function)
        _dialogs.On(Of SearchForm)(Function(dialog)
                                       If Not SearchAndPick(dialog.GetSearchControl(), searched, "company_compno", CStr(compno)) Then Return False
                                       Return DialogDriver.Click(dialog, "btnOK")
                                   End Function)

        Assert.True(ClickCrmLink(_prefix & "-p6", _prefix & " Branch"))

        Assert.True(_dialogs.Errors.Count = 0, String.Join(vbLf, _dialogs.Errors))
        Assert.Equal(0, _dialogs.PendingSteps)
        ' The division's compno and permalink, joined with "|", must be the seeded company's
        ' number and p6.
        Assert.Equal(compno & "|" & _prefix & "-p6", CStr(Scalar("select compno || '|' || wowpermalink from dba.division where divname = ?", _prefix & " Branch")))
        ' Only the seeded Holdings company carries the prefix, so no company was created.
        Assert.Equal(1, CInt(Scalar("select count(*) from dba.company where compname like ?", _prefix & "%")))
    End Sub

    <Fact>
    Public Sub TickMarks_TheQueryFindsTheDivisionOfEachLinkedLead()
        Dim divno = LinkedDivision(_prefix & "-p2")

        ' Three permalinks are shown but only p2 has a division, so only p2 appears in the result.
        Dim linked = LinkedLeads(_prefix & "-p2", _prefix & "-p3", "it's")

        Assert.Equal(1, linked.Count)
        ' The value stored for a permalink is its division's number.
        Assert.Equal(CStr(divno), CStr(linked(_prefix & "-p2")))
    End Sub

    <Fact>
    Public Sub LinkedLead_OpensItsDivisionInTheCrm()
        Dim divno = LinkedDivision(_prefix & "-p4")
        ' Called for its effect on loggedlinks, which the click below uses to find the division.
        LinkedLeads(_prefix & "-p4")

        Assert.True(ClickCrmLink(_prefix & "-p4", "Lead"))

        ' Clicking a linked lead sends a single openwindow action for the division with its divno,
        ' which the receiver records.
        Assert.Equal({"openwindow division " & divno}, _actions)
        Assert.True(_dialogs.Errors.Count = 0, String.Join(vbLf, _dialogs.Errors))
    End Sub
End Class
