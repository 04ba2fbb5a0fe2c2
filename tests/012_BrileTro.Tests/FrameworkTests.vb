' Starts the BrileTro framework once for the whole class and drives its CacheManager, and the
' DataWindow manager that the cache hands out, against the CRM database. Report loads report back
' by posting a message to a window handle, so those facts create a form that records the message
' and pump Windows messages in a loop capped at 30 seconds. Facts that open a window or dialog
' start a Windows Forms timer before the blocking call; the timer finds the window, acts on it and
' closes it. Facts that write rows mostly use random keys or a unique context, and they delete
' what they wrote afterwards.
Imports System.Windows.Forms

''' <summary>
''' The framework helper as the CRM's frame program starts it: InitialiseFramework with the library
''' list, a CacheManager made the shared one and initialised (which makes its DataWindowManager).
''' </summary>
Public Class FrameworkTests

    ''' <summary>
    ''' A shared read-only field is initialised once for the class, so every fact shares one started
    ''' framework and one cache.
    ''' </summary>
    Private Shared ReadOnly _cache As BrileTro.CacheManager = StartFramework()

    Private Shared Function StartFramework() As BrileTro.CacheManager
        Dim app As App = XmlApiSession.Initialised()
        ' The start hands the login's client information to the API (a saved login: no access token).
        app.SetLoginData(New WeldaVan.STS.ClientInfo With {.Name = app.GetUserID(), .AccessToken = "", .InsiderRoles = {}})
        ' The framework is set up with the installation's library list before any CacheManager
        ' exists. A return of 1 is taken as success.
        Assert.Equal(1, New BrileTro.Setup().InitialiseFramework(app.GetInstallation().GetCrmLibraryList()))
        Dim cache As New BrileTro.CacheManager()
        ' MakeShared comes before Initialise. The first fact checks that the shared cache manager
        ' is this same instance.
        cache.MakeShared()
        Assert.Equal(1, cache.Initialise())
        Return cache
    End Function

    ''' <summary>The window a report is loaded for: it records the messages the manager posts back.</summary>
    Private Class AskingWindow
        Inherits Form
        ''' <summary>
        ''' Each entry pairs the message's WParam, read as the request id, with its LParam, read as
        ''' the load result.
        ''' </summary>
        Public ReadOnly Posted As New List(Of Tuple(Of UInteger, Integer))
        Protected Overrides Sub WndProc(ByRef m As Message)
            ' WParam goes through Int64 to match the UInteger request ids. Every message still
            ' reaches the base WndProc, so the form behaves normally.
            If m.Msg = 1025 Then Posted.Add(Tuple.Create(CUInt(m.WParam.ToInt64()), m.LParam.ToInt32()))
            MyBase.WndProc(m)
        End Sub
    End Class

    <Fact>
    Public Sub CachesAnswerSystemImagesObjectsUserRolesReportsMenuAndNotepad()
        Assert.Same(_cache, BrileTro.Setup.GetSharedCacheManager())
        Assert.Equal("Contact", _cache.GetSystemObject("friendlyname", "CONTACT"))
        ' The picture number found here for contact, 3, is the id that the icon lookup below
        ' resolves. An id with no image, 999, gives an empty string.
        Assert.Equal("3", _cache.GetSystemObject("explorerpicture", "contact"))
        Assert.Equal("system:Icons\Objects\Contact\Contact.png", _cache.GetSystemImage("icon1616", 3))
        Assert.Equal("", _cache.GetSystemImage("icon1616", 999))
        Assert.Contains("crm_administrator", _cache.GetUserRoles())

        Dim connection = App.SharedInstance.GetConnectionFactory().GetConnectionManager()
        Using menu As New WeldaVan.DataWindow.DataStore("d_list_system_reportsmenu_all", App.SharedInstance)
            ' GetReportsMenu returns a DataWindow full state as bytes. Restoring it into a
            ' DataStore lets its row count be compared with the table.
            menu.SetFullState(Sybase.DataWindow.DataWindowFullState.FromByteArray(_cache.GetReportsMenu()))
            Assert.Equal(CInt(connection.ExecuteScalar("select count(*) from dba.system_reportsmenu")), menu.RowCount)
        End Using

        ' A random contact number in a high range keeps these notes apart from real ones. The
        ' Finally block deletes them even when an assertion fails.
        Dim contno As Integer = 970000000 + New Random().Next(99999)
        connection.ExecuteNonQuery("insert into dba.notepad (noteid, contno, usercode, notedatetime, notetext) values (?, ?, 'dba', '2026-03-01 09:30', 'First call')", contno, contno)
        connection.ExecuteNonQuery("insert into dba.notepad (noteid, contno, usercode, notedatetime, notetext) values (?, ?, null, '2026-03-02 10:00', 'Sent the quote')", contno + 1, contno)
        Try
            Dim notepad = _cache.GetNotepad("contact", CStr(contno))
            ' Newest first; a note without a user shows UNKNOWN.
            Assert.Equal("[02 " & New Date(2026, 3, 2).ToString("MMM") & " 26 10:00 UNKNOWN] Sent the quote" & vbLf & vbLf &
                         "[01 " & New Date(2026, 3, 1).ToString("MMM") & " 26 09:30 dba] First call" & vbLf & vbLf, notepad.Replace(vbCrLf, vbLf))
        Finally
            connection.ExecuteNonQuery("delete from dba.notepad where contno = ?", contno)
        End Try
    End Sub

    <Fact>
    Public Sub ReportLoadsInTheBackgroundAndIsPostedBackToTheAskingWindow()
        Using window As New AskingWindow()
            window.CreateControl()
            Dim manager = _cache.GetDwManager()
            ' The window handle is passed as a UInteger so the manager can post back to it. A
            ' request id of 0 would mean no request was made.
            Dim requestId = manager.LoadReportWithParameters("", "d_cache_systemobject", CUInt(window.Handle.ToInt64()), "", New Object() {}, False, "")
            Assert.NotEqual(0UI, requestId)

            Dim waited = Stopwatch.StartNew()
            ' The result arrives as a posted message, which is delivered only while this thread
            ' pumps messages, so DoEvents runs until something is posted or 30 seconds pass.
            While window.Posted.Count = 0 AndAlso waited.Elapsed.TotalSeconds < 30
                System.Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
            ' Exactly one message must arrive, carrying this request's id and 1.
            Assert.Equal(Tuple.Create(requestId, 1), window.Posted.Single())
            Assert.Equal("", manager.GetError(requestId))

            Using loaded As New WeldaVan.DataWindow.DataStore("d_cache_systemobject", App.SharedInstance)
                loaded.SetFullState(Sybase.DataWindow.DataWindowFullState.FromByteArray(manager.GetData(requestId)))
                Dim expected = App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteScalar("select count(*) from dba.system_object")
                Assert.Equal(CInt(expected), loaded.RowCount)
            End Using
            ' The result is handed out once.
            Assert.Null(manager.GetData(requestId))
        End Using
    End Sub

    <Fact>
    Public Sub ReportLoadWithoutAnArgumentArrayIsPostedBackAsLoaded()
        Using window As New AskingWindow()
            window.CreateControl()
            Dim manager = _cache.GetDwManager()
            ' Passing Nothing instead of an empty argument array must still load and post 1.
            Dim requestId = manager.LoadReportWithParameters("", "d_cache_systemobject", CUInt(window.Handle.ToInt64()), "", Nothing, False, "")
            Dim waited = Stopwatch.StartNew()
            While window.Posted.Count = 0 AndAlso waited.Elapsed.TotalSeconds < 30
                System.Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
            Assert.Equal(Tuple.Create(requestId, 1), window.Posted.Single())
            Assert.NotNull(manager.GetData(requestId))
        End Using
    End Sub

    <Fact>
    Public Sub BlobIsSetAndReadBack()
        Dim manager = _cache.GetDwManager()
        Dim documentNo As Integer = 900000 + New Random().Next(99999)
        ' The manager's ExecuteNonQuery takes SQL and a connection name and returns the number of
        ' affected rows, here 1.
        Assert.Equal(1, manager.ExecuteNonQuery("insert into dba.documentblob (documentno) values (" & documentNo & ")", "SYSTEM"))
        Try
            ' A zero byte and 255 are included so the round trip has to preserve both byte
            ' extremes.
            Dim data As Byte() = {1, 2, 3, 0, 255}
            Assert.Equal(1, manager.SetBlobData("update dba.documentblob set documentblob = ? where documentno = " & documentNo, "SYSTEM", "blob", data))
            Assert.Equal(data, manager.GetBlobData("select documentblob from dba.documentblob where documentno = " & documentNo, "SYSTEM"))
        Finally
            manager.ExecuteNonQuery("delete from dba.documentblob where documentno = " & documentNo, "SYSTEM")
        End Try
    End Sub

    <Fact>
    Public Sub SaveWritesTheWindowsChangedRowsAndHandsBackTheSavedState()
        Dim manager = _cache.GetDwManager()
        Dim connection = App.SharedInstance.GetConnectionFactory().GetConnectionManager()
        Dim syntax = CStr(connection.ExecuteScalar("select reportdef from dba.system_reportdefs where reportid = 'profiling_update_profile'"))
        Dim proid As Integer = 960000000 + New Random().Next(99999)
        ' The asking window's DataWindow: one new row, handed over as its full state.
        Dim state As Byte()
        Using window As New WeldaVan.DataWindow.DataStore(App.SharedInstance)
            window.Create(syntax)
            ' InsertRow(0) appends, so the new row is row 1.
            window.InsertRow(0)
            window.SetItem(1, "proid", CStr(proid))
            window.SetItem(1, "name", "Saved by 012")
            state = window.GetFullState().ToByteArray()
        End Using
        Try
            ' The save must return an empty error string and leave the row in profilingprofile.
            ' The state handed back must show the row as NotModified.
            Dim requestId = manager.PerformSave("SYSTEM", "profiling_update_profile", syntax, state, True, True)
            Assert.Equal("", manager.GetError(requestId))
            Assert.Equal("Saved by 012", CStr(connection.ExecuteScalar("select name from dba.profilingprofile where proid = ?", proid)))
            Using saved As New WeldaVan.DataWindow.DataStore(App.SharedInstance)
                saved.Create(syntax)
                saved.SetFullState(Sybase.DataWindow.DataWindowFullState.FromByteArray(manager.GetData(requestId)))
                Assert.Equal(Sybase.DataWindow.RowStatus.NotModified, saved.GetItemStatus(1, 0, Sybase.DataWindow.DataBuffer.Primary))
            End Using
        Finally
            connection.ExecuteNonQuery("delete from dba.profilingprofile where proid = ?", proid)
        End Try
    End Sub

    ''' <summary>Opens a window the way the CRM asks for it and returns the page its browser shows (then closes it).</summary>
    Private Shared Function PageShownBy(open As Func(Of Object)) As String
        Dim shown As String = Nothing
        ' A Windows Forms timer ticks only while messages are pumped, so it acts while open() is
        ' showing its window. Closing the window lets open() finish and return 1.
        Dim user As New Timer() With {.Interval = 100}
        AddHandler user.Tick, Sub()
                                  ' The window is recognised as a visible form that holds a
                                  ' ChromiumWebBrowser, and its address is recorded before it
                                  ' closes.
                                  Dim window = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.Controls.OfType(Of CefSharp.WinForms.ChromiumWebBrowser)().Any())
                                  If window Is Nothing Then Return
                                  user.Stop()
                                  shown = window.Controls.OfType(Of CefSharp.WinForms.ChromiumWebBrowser)().Single().Address
                                  window.Close()
                              End Sub
        user.Start()
        Assert.Equal(1, CInt(open()))
        user.Dispose()
        Return shown
    End Function

    <Fact>
    Public Sub RecallAndCampaignActivityFilterWindowsShowTheirPagesForTheDatabasesVersion()
        ' The page path must contain the version returned by the database function.
        Dim version = CStr(App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteScalar("select dba.db_webui_version()"))
        Assert.EndsWith(".example/crm/" & version & "/recallwindow/index.html", PageShownBy(Function() New BrileTro.HTMLRecallWindow().Open("42", "contactb2c")))
        Assert.EndsWith(".example/crm/" & version & "/campaignactivityfilter/index.html", PageShownBy(Function() New BrileTro.HTMLCampaignActivityFilterWindow().Open("7")))
    End Sub

    <Fact>
    Public Sub ReportDefinitionsAreExportedFromTheDatabaseToTheUsersReportLibrary()
        Dim manager = _cache.GetDwManager()
        ' The stand-in keeps a report library as a folder of exported definitions beside its file name.
        Dim library = IO.Path.ChangeExtension(manager.ExportedReportsFilePath(), Nothing)
        ' existed is recorded so the Finally block deletes the folder only when this test created
        ' it.
        Dim existed = IO.Directory.Exists(library)
        Try
            manager.CheckReportDefsByType(True, True, False, Nothing)
            Dim syntax = CStr(App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteScalar("select reportdef from dba.system_reportdefs where reportid = 'profiling_update_profile'"))
            Assert.Equal(syntax, IO.File.ReadAllText(IO.Path.Combine(library, "profiling_update_profile.srd")))
            ' This report is expected not to require recent history, shown as "0".
            Assert.Equal("0", manager.GetRequiresRecentHistory("profiling_update_profile"))
        Finally
            If Not existed AndAlso IO.Directory.Exists(library) Then IO.Directory.Delete(library, True)
        End Try
    End Sub

    <Fact>
    Public Sub GridColumnOrderAndWidthsAreKeptForTheUser()
        Dim dwName = "d_list_contact"
        ' A unique context keeps this run's layout rows apart from any others.
        Dim context = "test012_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' Of "contno=120,,bad,surname=x", only the name=integer pair is expected to be kept. The
        ' empty entry, the entry without '=' and the non-numeric width are all dropped.
        Assert.Equal(1, _cache.GetDwManager().SaveGridStylesColumnWidths(dwName, context, "contno=120,,bad,surname=x"))

        Dim connection = App.SharedInstance.GetConnectionFactory().GetConnectionManager()
        Dim saved As Object = Nothing
        Dim waited = Stopwatch.StartNew()
        ' The widths are written in the background, so the query is polled until string_agg stops
        ' returning NULL, which it returns when no rows exist yet.
        While waited.Elapsed.TotalSeconds < 30
            saved = connection.ExecuteScalar("select string_agg(objectname || '=' || propertyvalue, ',') from dba.system_dwlayout where dwname = ? and context = ?", dwName, context)
            If saved IsNot Nothing AndAlso Not IsDBNull(saved) Then Exit While
            Threading.Thread.Sleep(100)
        End While
        Assert.Equal("contno=120", CStr(saved))
        connection.ExecuteNonQuery("delete from dba.system_dwlayout where dwname = ? and context = ?", dwName, context)

        ' Column order: in the choose/move columns dialog the user takes the first column out and puts it back (last).
        Dim columns As String() = Nothing
        Dim user As New Timer() With {.Interval = 100}
        AddHandler user.Tick, Sub()
                                  Dim dialog = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.Name = "ChooseMoveColumns")
                                  If dialog Is Nothing Then Return
                                  user.Stop()
                                  Try
                                      Dim shown = CType(dialog.Controls.Find("lstVisibleItems", True).Single(), ListBox)
                                      Dim hidden = CType(dialog.Controls.Find("lstAvailableItems", True).Single(), ListBox)
                                      ' ColumnName is read late-bound, so the item type need not
                                      ' be referenced.
                                      columns = shown.Items.Cast(Of Object)().Select(Function(i) CStr(CallByName(i, "ColumnName", CallType.Get))).ToArray()
                                      shown.SelectedIndex = 0
                                      ' The first visible column is moved out. The test relies on
                                      ' it landing last in the available list, then moves it back,
                                      ' where it is appended after the others.
                                      CType(dialog.Controls.Find("btnLeft", True).Single(), Button).PerformClick()
                                      hidden.SelectedIndex = hidden.Items.Count - 1
                                      CType(dialog.Controls.Find("btnRight", True).Single(), Button).PerformClick()
                                      CType(dialog.Controls.Find("cbOK", True).Single(), Button).PerformClick()
                                  Catch ex As Exception
                                      ' Closing the dialog on any failure lets ChooseMoveColumns
                                      ' return, so the assertion fails instead of the test
                                      ' hanging.
                                      dialog.Close()
                                  End Try
                              End Sub
        Try
            user.Start()
            Using report As New WeldaVan.DataWindow.DataStore(dwName, App.SharedInstance)
                _cache.GetDwManager().ChooseMoveColumns(dwName, report.GetFullState().ToByteArray())
            End Using
            ' The order is saved as one ps_pos row per column for user dba with an empty context.
            ' The rows are sorted numerically with ::int.
            Dim order = connection.ExecuteScalar("select string_agg(objectname, ',' order by propertyvalue::int) from dba.system_dwlayout where dwname = ? and context = '' and usercode = 'dba' and propertyname = 'ps_pos'", dwName)
            Assert.Equal(String.Join(",", columns.Skip(1).Concat({columns(0)})), CStr(order))
        Finally
            user.Dispose()
            ' The cleanup runs in Finally so a failed assertion still removes this user's layout
            ' rows for the report.
            connection.ExecuteNonQuery("delete from dba.system_dwlayout where dwname = ? and context = '' and usercode = 'dba'", dwName)
            ' The dialog keeps its "always pop up" choice as the user's setting.
            connection.ExecuteNonQuery("delete from dba.system_usersettings where usercode = 'dba' and sectionname = 'ChooseMoveColumns'")
        End Try
    End Sub

End Class
