' Drives the Automation Manager's main form and dialogs as a user would, against test servers,
' checking rows over ODBC. xUnit makes a fresh instance per test, so the constructor clears the
' test extension's schedules, re-registers its row and copies this assembly into the extensions
' folder. Dispose undoes that and restores every registry value changed through SetValue. Dialogs
' are modal, so each test queues its steps with WhenShown on Application.Idle before the click
' that opens them, and any error form is recorded in _errors and closed on idle.
Imports System.Data.Odbc
Imports System.IO
Imports Microsoft.Win32
Imports WeldaVan.Extensibility

''' <summary>
''' The Automation Manager's jobs as its main form runs them (menu items, buttons), logged in as the manager's login
''' leaves the App, with a schedule plug-in registered as a SystemExtensions row in the extensions folder (no schedules
''' of it yet).
''' </summary>
Public Class ManagerTests
    Implements IDisposable

    ''' <summary>
    ''' This is the App the login dialog signs into; the login tests read its token and user id
    ''' afterwards.
    ''' </summary>
    Private ReadOnly _app As App = TestApp.Create()
    ''' <summary>
    ''' Each entry holds key, value name and the value before SetValue changed it (Nothing when
    ''' absent). Dispose walks the list backwards, so a value set twice ends at its first saved
    ''' value: "a" set to "" then "b" returns to "" and then "a".
    ''' </summary>
    Private ReadOnly _saved As New List(Of Tuple(Of String, String, Object))
    ''' <summary>Error dialogs the manager showed (closed at once, so a failure does not hold the test).</summary>
    Private ReadOnly _errors As New List(Of String)
    ''' <summary>
    ''' Any form whose type name ends in ErrorForm has the texts of its top-level controls joined
    ''' with LF and recorded, then is closed. ToList copies the forms first because Close changes
    ''' OpenForms while it is being enumerated.
    ''' </summary>
    Private ReadOnly _closeErrors As EventHandler = Sub(s, e)
                                                        For Each f In Application.OpenForms.Cast(Of Form).Where(Function(o) o.GetType().Name.EndsWith("ErrorForm")).ToList()
                                                            _errors.Add(String.Join(vbLf, f.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                                            f.Close()
                                                        Next
                                                    End Sub

    Public Sub New()
        ' The handler is hooked before anything else, so an error shown during any step of the
        ' test is caught and cannot block a modal loop.
        AddHandler Application.Idle, _closeErrors
        Servers.EnsureStarted()
        DeleteSchedules()
        ' The old row is deleted before the insert so a row left by an earlier run cannot clash.
        ' The extension id is stored upper-cased, while the initialisation object keeps its own
        ' case.
        Execute("delete from dba.system_extensions where extensionid = '" & UCase(TestScheduleExtension.Id) & "'")
        Execute("insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values ('" & UCase(TestScheduleExtension.Id) & "', 'Integration:ScheduleExtension', '" & TestScheduleExtension.Id & "', 0)")
        Dim folder = StandardRetrievalEngine.GetExtensionsFolderLocation()
        Directory.CreateDirectory(folder)
        ' Under the name the extension loader asks for (the assembly name lower-cased, ".DLL").
        File.Copy(GetType(TestScheduleExtension).Assembly.Location, Path.Combine(folder, "integration.tests.DLL"), True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The error handler is unhooked first, then the same rows are cleared as in the
        ' constructor.
        RemoveHandler Application.Idle, _closeErrors
        DeleteSchedules()
        Execute("delete from dba.system_extensions where extensionid = '" & UCase(TestScheduleExtension.Id) & "'")
        ' A saved Nothing means the value did not exist, so it is deleted; passing False means no
        ' exception is thrown if it is already gone.
        For Each saved In Enumerable.Reverse(_saved)
            Using k = Registry.LocalMachine.CreateSubKey(saved.Item1)
                If saved.Item3 Is Nothing Then k.DeleteValue(saved.Item2, False) Else k.SetValue(saved.Item2, saved.Item3)
                k.Flush()
            End Using
        Next
    End Sub

    <Fact>
    Public Sub Start_LogsInWithTheSavedProfileAndListsTheExtensions()
        Dim handler As New LoginHandler()
        Dim cacheFile = handler.GetCacheFileName()
        ' The profile cache is kept as raw bytes and written back in Finally, so the profile
        ' changed below does not outlive the test.
        Dim cache = File.ReadAllBytes(cacheFile)
        Try
            Dim logins = handler.LoadProfiles()
            ' Any profile with id 1 is replaced by "Automation" holding the servers' token, the
            ' profile LoggedInMainForm picks.
            logins.Profiles.RemoveAll(Function(p) p.Id = 1)
            logins.Profiles.Add(New LoginHandler.Profile With {.Id = 1, .Name = "Automation", .Token = Servers.Token})
            handler.SaveProfiles(logins)

            Dim form = LoggedInMainForm()
            Dim extensions = DirectCast(form.Controls.Find("lstExtensions", True).Single(), ListBox)
            ' The form is hidden, not closed, once the extension list has loaded.
            form.Hide()

            ' The failure message lists the texts of any error dialogs.
            Assert.True(_errors.Count = 0, String.Join(vbLf, _errors))
            ' Signed in as the saved profile's token says; the database login is the one the management service handed out.
            Assert.Equal(Servers.Token, _app.ODataToken)
            Assert.Equal("dba", _app.GetUserID())
            Assert.Contains(extensions.Items.Cast(Of ScheduleExtension), Function(e) e.GetAssemblyName() = TestScheduleExtension.Id)
        Finally
            File.WriteAllBytes(cacheFile, cache)
        End Try
    End Sub

    <Fact>
    Public Sub Login_WithNoSavedProfile_AddsTheProfileOfTheToken()
        Dim handler As New LoginHandler()
        Dim cacheFile = handler.GetCacheFileName()
        Dim cache = File.ReadAllBytes(cacheFile)
        Try
            ' An empty profile list makes the login dialog open the profile dialog straight away.
            handler.SaveProfiles(New LoginHandler.ProfilesList())
            ' Without saved profiles the login dialog opens the profile dialog at once.
            WhenShown(Of Form)(Sub(dialog)
                                             dialog.Controls.Find("txtToken", True).Single().Text = Servers.Token
                                             DirectCast(dialog.Controls.Find("cbAdd", True).Single(), Button).PerformClick()
                                         End Sub, "ManageProfiles")
            Using login As New LoginForm(_app)
                ' The login dialog is closed only once its profile list has an entry, i.e. after
                ' the profile dialog added one.
                WhenShown(Of LoginForm)(Sub(dialog) dialog.Close(), ready:=Function(dialog) DirectCast(dialog.Controls.Find("cmbProfiles", True).Single(), ComboBox).Items.Count > 0)
                login.ShowDialog()
            End Using

            ' Single fails unless exactly one profile was saved.
            Dim saved = handler.LoadProfiles().Profiles.Single()
            Assert.Equal({"1", "Automation", Servers.Token}, {CStr(saved.Id), saved.Name, saved.Token})
            Assert.Empty(_errors)
        Finally
            File.WriteAllBytes(cacheFile, cache)
        End Try
    End Sub

    <Fact>
    Public Sub Options_SavesTheServiceAndLogLocations()
        ' The values are blanked first, and recorded for restoring, so what is asserted can only
        ' come from the dialog's save.
        SetValue("SOFTWARE\WeldaVan\Integration", "ServiceLocation", "")
        SetValue("SOFTWARE\WeldaVan\Integration", "LogFileLocation", "")
        SetValue("SOFTWARE\WeldaVan\Integration", "InstallUtilLocation", "")
        Using form = LoadedMainForm()
            WhenShown(Of OptionsForm)(Sub(dialog)
                                          dialog.Controls.Find("txtZalbeZaLocation", True).Single().Text = "/opt/weldavan/ZalbeZa.exe"
                                          dialog.Controls.Find("txtLogFileLocation", True).Single().Text = "/var/log/weldavan"
                                          DirectCast(dialog.Controls.Find("cbSave", True).Single(), Button).PerformClick()
                                      End Sub)
            ' WhenShown is queued before the click because the click opens a modal dialog and
            ' returns only after it has closed.
            MenuItem(form, "OptionsToolStripMenuItem").PerformClick()
        End Using

        Assert.Equal("/opt/weldavan/ZalbeZa.exe", AutomationSettings.ServiceLocation)
        Assert.Equal("/var/log/weldavan", AutomationSettings.LogFileLocation)
        Assert.Empty(_errors)
    End Sub

    <Fact>
    Public Sub Options_ShowsTheSavedInstallUtilLocationWhenReopened()
        ' This registry value name ends in "-v4"; it is blanked so the reopened dialog can only
        ' show what the first dialog saved.
        SetValue("SOFTWARE\WeldaVan\Integration", "InstallUtilLocation-v4", "")
        Dim shown As String = Nothing
        Using form = LoadedMainForm()
            WhenShown(Of OptionsForm)(Sub(dialog)
                                          dialog.Controls.Find("txtInstallUtilLocation", True).Single().Text = "/usr/lib/mono/4.5/installutil.exe"
                                          DirectCast(dialog.Controls.Find("cbSave", True).Single(), Button).PerformClick()
                                      End Sub)
            MenuItem(form, "OptionsToolStripMenuItem").PerformClick()
            ' This second step is queued only after the first dialog has closed, so it acts on the
            ' reopened dialog.
            WhenShown(Of OptionsForm)(Sub(dialog)
                                          shown = dialog.Controls.Find("txtInstallUtilLocation", True).Single().Text
                                          dialog.Close()
                                      End Sub)
            MenuItem(form, "OptionsToolStripMenuItem").PerformClick()
        End Using

        Assert.Equal("/usr/lib/mono/4.5/installutil.exe", shown)
        Assert.Empty(_errors)
    End Sub

    <Fact>
    Public Sub AddSchedule_CreatesTheScheduleForTheSelectedExtensionAndListsIt()
        Using form = LoadedMainForm()
            WhenShown(Of NewScheduleForm)(Sub(dialog)
                                              dialog.Controls.Find("txtDisplayName", True).Single().Text = "Manager schedule"
                                              dialog.Controls.Find("txtOperatingCompany", True).Single().Text = "UK"
                                              DirectCast(dialog.Controls.Find("cbOK", True).Single(), Button).PerformClick()
                                          End Sub)
            ' The main form is never shown, so Click raises the button's click through OnClick.
            ' The extension LoadedMainForm selected is the one the new schedule is made for.
            Click(form, "cbAddSchedule")

            Assert.Equal("UK", CStr(Scalar("select opco_code from dba.int_schedule where displayname = 'Manager schedule' and extensionid = '" & TestScheduleExtension.Id & "'")))
            Dim list = DirectCast(form.Controls.Find("rvSchedules", True).Single(), WeldaVan.UI.DataWindow.ReportViewer)
            ' ReportViewer rows are numbered from 1, and the list must hold just the one new
            ' schedule.
            Assert.Equal({"Manager schedule"}, Enumerable.Range(1, list.RowCount).Select(Function(r) CStr(list.GetItem(r, "int_schedule_displayname"))))
            Assert.True(_errors.Count = 0, String.Join(vbLf, _errors))
        End Using
    End Sub

    <Fact>
    Public Sub RegisterExtension_RegistersTheBrowsedPluginListsItAndMakesASchedule()
        ' Admin > Register Extension with 020's library browsed from a folder of its own (this machine has no GAC_32 folder).
        Const id As String = "WeldaVan.Integration.OdbcCompat.ScheduleExtension"
        ' The folder path is fixed, and the copy overwrites, so a rerun reuses it.
        Dim source = Path.Combine(Path.GetTempPath(), "t09register")
        Directory.CreateDirectory(source)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WeldaVan.Integration.OdbcCompat.dll"), Path.Combine(source, "WeldaVan.Integration.OdbcCompat.dll"), True)
        ' Every earlier registration from that library is cleared, so the dialog should open with
        ' an empty grid.
        Execute("delete from dba.system_extensions where extensionid like 'WeldaVan.Integration.OdbcCompat.%'")
        Try
            Using form = LoadedMainForm()
                Dim listed = 0
                WhenShown(Of AssembliesForm)(Sub(dialog)
                                                 ' The grid's row count is read when the dialog first
                                                 ' shows, before anything is registered.
                                                 listed = DirectCast(dialog.Controls.Find("dgvMain", True).Single(), DataGridView).Rows.Count
                                                 dialog.Controls.Find("txtAssembly", True).Single().Text = Path.Combine(source, "WeldaVan.Integration.OdbcCompat.dll")
                                                 ' After registering, the manager opens its validation wizard: cancelled here.
                                                 WhenShown(Of ValidationWizard)(Sub(wizard) wizard.Close())
                                                 DirectCast(dialog.Controls.Find("cbOK", True).Single(), Button).PerformClick()
                                             End Sub)
                MenuItem(form, "RegisterDLLToolStripMenuItem").PerformClick()

                Assert.True(_errors.Count = 0, String.Join(vbLf, _errors))
                Assert.Equal(0, listed)
                Assert.Equal("WeldaVan\WeldaVan.Integration.OdbcCompat\WeldaVan.Integration.OdbcCompat.ScheduleExtension", CStr(Scalar("select initialisationobject from dba.system_extensions where extensionid = '" & id & "' and applicationname = 'Integration:ScheduleExtension'")))
                Dim extensions = DirectCast(form.Controls.Find("lstExtensions", True).Single(), ListBox)
                ' Selecting the newly listed extension makes the next schedule belong to it.
                extensions.SelectedItem = extensions.Items.Cast(Of ScheduleExtension).Single(Function(e) e.GetAssemblyName() = id)
                WhenShown(Of NewScheduleForm)(Sub(dialog)
                                                  dialog.Controls.Find("txtDisplayName", True).Single().Text = "Registered schedule"
                                                  dialog.Controls.Find("txtOperatingCompany", True).Single().Text = "UK"
                                                  DirectCast(dialog.Controls.Find("cbOK", True).Single(), Button).PerformClick()
                                              End Sub)
                Click(form, "cbAddSchedule")
                Assert.Equal("UK", CStr(Scalar("select opco_code from dba.int_schedule where displayname = 'Registered schedule' and extensionid = '" & id & "'")))
            End Using
        Finally
            ' The schedule rows go before the extension rows.
            Execute("delete from dba.int_schedule where extensionid = '" & id & "'")
            Execute("delete from dba.system_extensions where extensionid like 'WeldaVan.Integration.OdbcCompat.%'")
        End Try
    End Sub

    <Fact>
    Public Sub OpenSchedule_RunOnce_RunsTheScheduleAndLogsTheRun()
        Dim handler As New LoginHandler()
        Dim cacheFile = handler.GetCacheFileName()
        Dim cache = File.ReadAllBytes(cacheFile)
        Try
            Dim logins = handler.LoadProfiles()
            logins.Profiles.RemoveAll(Function(p) p.Id = 1)
            logins.Profiles.Add(New LoginHandler.Profile With {.Id = 1, .Name = "Automation", .Token = Servers.Token})
            handler.SaveProfiles(logins)
            Dim form = LoggedInMainForm()
            Dim extensions = DirectCast(form.Controls.Find("lstExtensions", True).Single(), ListBox)
            Dim extension = extensions.Items.Cast(Of ScheduleExtension).Single(Function(e) e.GetAssemblyName() = TestScheduleExtension.Id)
            ' The schedule is created through the extension itself, before the screen is opened.
            Dim id = CInt(extension.CreateNewSchedule("Manager run", "UK").ScheduleItemID)
            ' Clearing the selection first makes re-selecting the same extension a real change for
            ' the list.
            extensions.SelectedIndex = -1
            extensions.SelectedItem = extension
            ' The user picks the schedule's row and opens it: the schedule's screen (modal); run it once, close it when
            ' the run is logged and the screen has taken the run's end (Run Once enabled again).
            DirectCast(form.Controls.Find("rvSchedules", True).Single(), WeldaVan.UI.DataWindow.ReportViewer).DataWindowControl.SetRow(1)
            Dim itemControlOfUiThread As Boolean
            WhenShown(Of ScheduleForm)(Sub(screen)
                                           ' The first item's panel, made as the screen loads, belongs to the UI thread (a run's Invoke on it
                                           ' waits for the thread that made it).
                                           Dim all As Func(Of Control, IEnumerable(Of Control)) = Nothing
                                           ' The lambda is declared as Nothing first so it can
                                           ' call itself. It yields every control under the given
                                           ' one, depth first.
                                           all = Function(c) c.Controls.Cast(Of Control).SelectMany(Function(child) {child}.Concat(all(child)))
                                           ' InvokeRequired is False only when the control was
                                           ' made on the thread running this handler, the UI
                                           ' thread.
                                           itemControlOfUiThread = Not all(screen).OfType(Of IntegrationItemControl)().Single().InvokeRequired
                                           DirectCast(screen.Controls.Find("cbRunOnce", True).Single(), Button).PerformClick()
                                       End Sub)
            ' Both steps are queued together. Before the run there is no "C" status row, so this
            ' one waits even though Run Once starts out enabled. Any recorded error also closes
            ' the screen, so a failing run cannot hang the test.
            WhenShown(Of ScheduleForm)(Sub(screen) screen.Close(), ready:=Function(screen) _errors.Count > 0 OrElse ("C".Equals(Scalar("select status from dba.int_schedulerun where scheduleid = " & id)) AndAlso screen.Controls.Find("cbRunOnce", True).Single().Enabled))
            Click(form, "cbOpen")
            form.Hide()

            Assert.True(itemControlOfUiThread, "The item's control was made on another thread than the screen's")
            Assert.True(_errors.Count = 0, String.Join(vbLf, _errors))
            Assert.Equal("C", CStr(Scalar("select status from dba.int_schedulerun where scheduleid = " & id)))
            ' Exactly one message row with that text must be logged for the run.
            Assert.Equal(1, CInt(Scalar("select count(*) from dba.int_message where scheduleid = " & id & " and messagetext = 'Service batch item ran'")))
        Finally
            File.WriteAllBytes(cacheFile, cache)
        End Try
    End Sub

    <Fact>
    Public Sub DefineLogSections_ListsTheSystemSectionsAndSavesTheCheckedOnes()
        ' Two sections are enabled beforehand. The dialog should show scheduleitem unchecked,
        ' zalbeza checked and mycustom marked "Custom" in its third column.
        SetValue("SOFTWARE\WeldaVan\WeldaVanFramework", "SystemEnabledLogSections", "zalbeza,mycustom")
        Using form = LoadedMainForm()
            WhenShown(Of SystemDefinedLogSectionsForm)(Sub(dialog)
                                                           Dim list = DirectCast(dialog.Controls.Find("lvMain", True).Single(), ListView)
                                                           Dim items = list.Items.Cast(Of ListViewItem).ToDictionary(Function(i) i.Text)
                                                           Assert.False(items("scheduleitem").Checked)
                                                           Assert.True(items("zalbeza").Checked)
                                                           Assert.Equal("Custom", items("mycustom").SubItems(2).Text)
                                                           items("scheduleitem").Checked = True
                                                           DirectCast(dialog.Controls.Find("cbSave", True).Single(), Button).PerformClick()
                                                       End Sub)
            MenuItem(form, "DefineLogSectionsToolStripMenuItem").PerformClick()

            ' The sections are sorted, so only which sections are enabled is compared.
            Assert.Equal({"mycustom", "scheduleitem", "zalbeza"}, WeldaVan.Configuration.FileLogger.SystemEnabledLogSections.OrderBy(Function(s) s))
            Assert.Empty(_errors)
        End Using
    End Sub

    <Fact>
    Public Sub ManageConfigFile_UpgradesTheMonitorsConfigurationWhichTheMonitorThenLoads()
        Dim ini = Path.Combine(Path.GetTempPath(), "weldavan-009-" & Guid.NewGuid().ToString("N") & ".ini")
        ' The file starts with no memory settings. The 80% warning the monitor reads afterwards
        ' therefore comes from the manager's rewrite, and the section prefix "1" becomes the
        ' profile id.
        File.WriteAllText(ini, "[settings]" & vbLf & "[1-settings]" & vbLf & "publisher=consolidated" & vbLf & "username=dba" & vbLf & "password=sql" & vbLf & "[1-emails]" & vbLf & "ops@example.com")
        SetValue("SOFTWARE\WeldaVan\Integration", "AutomationMonitorConfigLocation", ini)
        Try
            Using form = LoadedMainForm()
                WhenShown(Of MonitorConfigManagerForm)(Sub(dialog) DirectCast(dialog.Controls.Find("btnOK", True).Single(), Button).PerformClick())
                MenuItem(form, "ManageConfigFileToolStripMenuItem").PerformClick()
            End Using
            Assert.Empty(_errors)

            ' The monitor (030) reads the file the manager wrote.
            Dim config As New AutomationMonitor.MonitorConfig()
            config.Load()
            Assert.Equal("80%", config.MemoryWarning.ToString())
            Dim profile = config.Profiles.Single()
            Assert.Equal("1", profile.ProfileId)
            Assert.Equal({"ops@example.com"}, profile.EmailAddresses)
        Finally
            File.Delete(ini)
        End Try
    End Sub

    <Fact>
    Public Sub ManageConfigFile_RemovingAProfileKeepsTheProfileWhoseNameBeginsWithIt()
        Dim ini = Path.Combine(Path.GetTempPath(), "weldavan-009-" & Guid.NewGuid().ToString("N") & ".ini")
        ' Two profiles share a prefix: "sales" and "sales-east". Removing "sales" must leave every
        ' section beginning "sales-east-" in place.
        File.WriteAllText(ini, "[settings]" & vbLf & "memwarning=80%" & vbLf & "memcritical=95%" & vbLf & "[sales-settings]" & vbLf & "publisher=consolidated" & vbLf & "[sales-emails]" & vbLf & "sales@example.com" & vbLf & "[sales-east-settings]" & vbLf & "publisher=consolidated" & vbLf & "[sales-east-emails]" & vbLf & "east@example.com")
        SetValue("SOFTWARE\WeldaVan\Integration", "AutomationMonitorConfigLocation", ini)
        Try
            Using form = LoadedMainForm()
                WhenShown(Of MonitorConfigManagerForm)(Sub(dialog)
                                                           DirectCast(dialog.Controls.Find("lbSections", True).Single(), ListBox).SelectedItem = "sales Settings"
                                                           Dim remove = DirectCast(dialog.Controls.Find("llblRemoveProfile", True).Single(), LinkLabel)
                                                           ' LinkLabel has no PerformClick, so its protected
                                                           ' OnLinkClicked is invoked through reflection with
                                                           ' the label's first link.
                                                           GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(remove, {New LinkLabelLinkClickedEventArgs(remove.Links(0))})
                                                           DirectCast(dialog.Controls.Find("btnOK", True).Single(), Button).PerformClick()
                                                       End Sub)
                MenuItem(form, "ManageConfigFileToolStripMenuItem").PerformClick()
            End Using
            Assert.Empty(_errors)

            Dim config As New ConfigHelper(ini)
            config.Read()
            Assert.Equal({"sales-east-emails", "sales-east-settings", "settings"}, config.Sections.Keys.OrderBy(Function(k) k))
        Finally
            File.Delete(ini)
        End Try
    End Sub

    <Fact>
    Public Sub ValidateSetup_RunsTheExtensionsValidationItemsAndShowsTheResults()
        ' 024 (Access Dimensions) registered as an integration extension in the extensions folder; its one connection fails.
        Const access As String = "WeldaVan.Integration.AccessDimensions.IntegrationExtension"
        Execute("delete from dba.system_extensions where extensionid = '" & UCase(access) & "'")
        ' The rows chain up: extension, then a database system naming it, then a connection with a
        ' DSN that does not exist, then a module connection for operating company T09 using it.
        ' The Finally block deletes them in reverse.
        Execute("insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values ('" & UCase(access) & "', 'Integration:IntegrationExtension', '" & access & "', 0)")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WeldaVan.Integration.AccessDimensions.dll"), Path.Combine(StandardRetrievalEngine.GetExtensionsFolderLocation(), "weldavan.integration.accessdimensions.DLL"), True)
        Execute("insert into dba.system_dbsystem (systemcode, description, extensionid) values ('T09ACCESS', 'Access Dimensions', '" & access & "')")
        Execute("insert into dba.system_dbconnections (connection_name, parameters, dbsystem) values ('T09BAD', 'DSN=NoSuchAccessDimensions;UID=dba;PWD=sql', 'T09ACCESS')")
        Execute("insert into dba.system_moduleconnections (module, opco, connection_name) values ('sledger', 'T09', 'T09BAD')")
        ManagerSettingsInPlace()
        Dim results As Dictionary(Of String, String) = Nothing
        Dim firstError As String = Nothing
        Try
            Using form = LoadedMainForm()
                ' Welcome -> Next runs the tests; once they have run (Next enabled again) -> Next shows the first error left.
                WhenShown(Of ValidationWizard)(Sub(wizard) wizard.m_nextButton.PerformClick())
                WhenShown(Of ValidationWizard)(Sub(wizard)
                                                   ' The result list maps each item's first column to
                                                   ' its result text.
                                                   results = DirectCast(wizard.Controls.Find("lvMain", True).Single(), ListView).Items.Cast(Of ListViewItem).ToDictionary(Function(i) i.Text, Function(i) i.SubItems(1).Text)
                                                   wizard.m_nextButton.PerformClick()
                                                   ' After Next, the error page's title holds the first
                                                   ' error left.
                                                   firstError = wizard.Controls.Find("lblErrorTitle", True).Single().Text
                                                   wizard.m_cancelButton.PerformClick()
                                               End Sub, ready:=Function(wizard) wizard.Controls.Find("lvMain", True).Single().Visible AndAlso wizard.m_nextButton.Enabled)
                MenuItem(form, "ValidateSetupToolStripMenuItem").PerformClick()
            End Using
        Finally
            Execute("delete from dba.system_moduleconnections where opco = 'T09'")
            Execute("delete from dba.system_dbconnections where connection_name = 'T09BAD'")
            Execute("delete from dba.system_dbsystem where systemcode = 'T09ACCESS'")
            Execute("delete from dba.system_extensions where extensionid = '" & UCase(access) & "'")
        End Try

        Assert.True(_errors.Count = 0, String.Join(vbLf, _errors))
        Assert.Equal("Passed.", results("CRM Settings & Profiles"))
        Assert.Equal("Passed.", results("Options & Settings"))
        Assert.Equal("There was an error.", results("Access Connections"))
        Assert.Equal("Unable to connect to Access Dimensions", firstError)
    End Sub

    <Fact>
    Public Sub ValidateSetup_WithNothingLeftToFix_GoesStraightToTheFinish()
        ManagerSettingsInPlace()
        Using form = LoadedMainForm()
            WhenShown(Of ValidationWizard)(Sub(wizard) wizard.m_nextButton.PerformClick())
            ' Once the tests have run: Next skips the error page; Close (Cancel anywhere else).
            WhenShown(Of ValidationWizard)(Sub(wizard)
                                               wizard.m_nextButton.PerformClick()
                                               ' The wizard is closed by Finish when the finish
                                               ' page shows and by Cancel otherwise, so the value
                                               ' returned below is checked either way.
                                               If wizard.Controls.Find("FinishPage", True).Single().Visible Then wizard.m_finishButton.PerformClick() Else wizard.m_cancelButton.PerformClick()
                                           End Sub, ready:=Function(wizard) wizard.Controls.Find("lvMain", True).Single().Visible AndAlso wizard.m_nextButton.Enabled)
            Assert.Equal("2", form.LoadValidationWizard())
        End Using
        Assert.True(_errors.Count = 0, String.Join(vbLf, _errors))
    End Sub

    ''' <summary>The manager's own settings in place, so its two validation items pass.</summary>
    Private Sub ManagerSettingsInPlace()
        SetValue("SOFTWARE\WeldaVan", "BaseDataPath", Path.GetTempPath())
        SetValue("SOFTWARE\WeldaVan\Integration", "ServiceLocation", "/opt/weldavan/ZalbeZa.exe")
        SetValue("SOFTWARE\WeldaVan\Integration", "LogFileLocation", "/var/log/weldavan")
        SetValue("SOFTWARE\WeldaVan\Integration", "InstallUtilLocation", "/usr/lib/mono/4.5/installutil.exe")
    End Sub

    <Fact>
    Public Sub ListOfServices_OffersToStartTheMonitorAndLeavesOutServicesNoServiceManagerAnswersFor()
        ' A schedule service as its installer registers it; there is no service control manager here to ask about it.
        Const service As String = "SYSTEM\CurrentControlSet\Services\WeldaVan Automation - (1:9009)"
        Using k = Registry.LocalMachine.CreateSubKey(service)
            k.SetValue("ImagePath", """/opt/weldavan/ZalbeZa.exe"" -sid 9009 -profile 1")
            k.SetValue("CRM Profile", 1)
            k.Flush()
        End Using
        ' The starting values of -1 and Nothing stay in place if the dialog step never ran, which
        ' tells that case apart from an empty list.
        Dim rows As Integer = -1
        Dim links As Dictionary(Of String, Boolean) = Nothing
        Try
            Using form = LoadedMainForm()
                WhenShown(Of ListOfServicesForm)(Sub(dialog)
                                                     rows = DirectCast(dialog.Controls.Find("rvMain", True).Single(), WeldaVan.UI.DataWindow.ReportViewer).RowCount
                                                     links = {"llStartMonitor", "llStopMonitor", "llRemoveMonitor", "llStartService"}.ToDictionary(Function(n) n, Function(n) dialog.Controls.Find(n, True).Single().Enabled)
                                                     dialog.Close()
                                                 End Sub)
                MenuItem(form, "ListOfServicesToolStripMenuItem").PerformClick()
            End Using
        Finally
            ' False means no exception is thrown if the key has already gone.
            Registry.LocalMachine.DeleteSubKeyTree(service, False)
        End Try

        Assert.True(_errors.Count = 0, String.Join(vbLf, _errors))
        Assert.Equal(0, rows)
        ' Of the four links, only Start Monitor is expected to be enabled.
        Assert.Equal({True, False, False, False}, {links("llStartMonitor"), links("llStopMonitor"), links("llRemoveMonitor"), links("llStartService")})
    End Sub

    ''' <summary>The main form shown and logged in through its login dialog with the saved profile "Automation".</summary>
    Private Function LoggedInMainForm() As MainForm
        Dim form As New MainForm()
        Dim loginShown As Boolean
        ' On each idle, a login dialog with profiles listed gets "Automation" chosen and Login
        ' clicked. loginShown keeps this to a single login.
        Dim login As EventHandler = Sub(s, e)
                                        Dim dialog = Application.OpenForms.OfType(Of LoginForm)().FirstOrDefault()
                                        If dialog Is Nothing OrElse loginShown Then Return
                                        Dim profiles = DirectCast(dialog.Controls.Find("cmbProfiles", True).Single(), ComboBox)
                                        If profiles.Items.Count = 0 Then Return
                                        loginShown = True
                                        profiles.SelectedItem = profiles.Items.Cast(Of Object).Single(Function(p) p.ToString() = "Automation")
                                        DirectCast(dialog.Controls.Find("cbLogin", True).Single(), Button).PerformClick()
                                    End Sub
        AddHandler Application.Idle, login
        ' Show, not ShowDialog: the loop below pumps messages until the extensions are listed, an
        ' error is recorded, or 60 seconds pass.
        form.Show()
        Dim extensions = DirectCast(form.Controls.Find("lstExtensions", True).Single(), ListBox)
        Dim until = Date.Now.AddSeconds(60)
        While Date.Now < until AndAlso extensions.Items.Count = 0 AndAlso _errors.Count = 0
            ' DoEvents is what raises the Idle events the login and error handlers wait on.
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        RemoveHandler Application.Idle, login
        Return form
    End Function

    ''' <summary>The main form with its extensions loaded, as after the manager's login.</summary>
    Private Shared Function LoadedMainForm() As MainForm
        Dim form As New MainForm()
        ' LoadExtensions returns a task, and waiting on it fills the list without showing the form
        ' or logging in.
        form.LoadExtensions().Wait()
        Dim extensions = DirectCast(form.Controls.Find("lstExtensions", True).Single(), ListBox)
        extensions.SelectedItem = extensions.Items.Cast(Of ScheduleExtension).Single(Function(e) e.GetAssemblyName() = TestScheduleExtension.Id)
        Return form
    End Function

    ''' <summary>Clicks a button of the main form, which is not on screen (PerformClick needs a visible button).</summary>
    Private Shared Sub Click(form As Form, name As String)
        ' Find searches all nested controls, and Single throws if the name is missing or used
        ' twice.
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(form.Controls.Find(name, True).Single(), {EventArgs.Empty})
    End Sub

    Private Shared Function MenuItem(form As Form, name As String) As ToolStripItem
        Dim all As Func(Of ToolStripItemCollection, IEnumerable(Of ToolStripItem)) = Nothing
        ' Menu items are flattened with their drop-down children, depth first; an item without a
        ' drop-down contributes only itself.
        all = Function(items) items.Cast(Of ToolStripItem).SelectMany(Function(i) {i}.Concat(If(TypeOf i Is ToolStripDropDownItem, all(DirectCast(i, ToolStripDropDownItem).DropDownItems), {})))
        ' This relies on the form's MainMenuStrip being set and the name matching exactly one
        ' item.
        Return all(form.MainMenuStrip.Items).Single(Function(i) i.Name = name)
    End Function

    ''' <summary>Runs the action on the first form of the type (or name) when the modal loop shows it and it is ready (once).</summary>
    Private Shared Sub WhenShown(Of T As Form)(action As Action(Of T), Optional typeName As String = Nothing, Optional ready As Func(Of T, Boolean) = Nothing)
        Dim handler As EventHandler = Nothing
        ' The handler is declared first so it can unhook itself. It does so before acting, because
        ' the action may open another modal loop whose idles would otherwise run it again.
        ' typeName narrows the match by runtime type name when T is plain Form.
        handler = Sub(s, e)
                      Dim shown = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) typeName Is Nothing OrElse f.GetType().Name = typeName)
                      If shown Is Nothing OrElse Not shown.Visible OrElse (ready IsNot Nothing AndAlso Not ready(shown)) Then Return
                      RemoveHandler Application.Idle, handler
                      action(shown)
                  End Sub
        AddHandler Application.Idle, handler
    End Sub

    Private Sub SetValue(key As String, name As String, value As String)
        Using k = Registry.LocalMachine.CreateSubKey(key)
            ' The old value (Nothing if absent) is recorded before it is overwritten, for Dispose
            ' to restore.
            _saved.Add(Tuple.Create(key, name, k.GetValue(name)))
            k.SetValue(name, value)
            k.Flush()
        End Using
    End Sub

    Private Shared Sub DeleteSchedules()
        ' The child tables are emptied before int_schedule, each picking the test extension's
        ' schedules through the subquery.
        For Each table In {"int_message", "int_schedulerun", "automationschedulesettings"}
            Execute("delete from dba." & table & " where scheduleid in (select scheduleid from dba.int_schedule where extensionid = '" & TestScheduleExtension.Id & "')")
        Next
        Execute("delete from dba.int_schedule where extensionid = '" & TestScheduleExtension.Id & "'")
    End Sub

    ''' <summary>
    ''' A new connection is opened per call. ExecuteScalar gives the first column of the first row,
    ''' or Nothing when no row comes back.
    ''' </summary>
    Private Shared Function Scalar(sql As String) As Object
        Using conn As New OdbcConnection(ProfileService.ConnectionString)
            conn.Open()
            Using cmd As New OdbcCommand(sql, conn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Shared Sub Execute(sql As String)
        ' The scalar result is discarded for statements that return no rows.
        Scalar(sql)
    End Sub
End Class
