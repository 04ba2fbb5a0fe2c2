' Shows the schedule extensions loaded from two extension factories and fills the schedule grid
' with the non-obsolete schedules of the selected extension, fetched by an OData request. On first
' show the form sets up logging and tries to start the client Windows service. It then takes a
' login, swaps the chosen profile's token for an accounts-import login through the profiles
' service client, sets the app's credentials and initialises it. Only after that does it load the
' extensions and write the default profile to the config file. Opening, adding and deleting
' schedules all go through modal dialogs, and each then reloads the grid from the current
' extension selection. Other handlers reach this instance through GlobalSettings.MainForm, and
' every way of closing the form ends the process.
Imports System.IO
Imports System.Net
Imports System.ServiceProcess
Imports WeldaVan.Extensibility
Imports WeldaVan.DataWindow
Imports Newtonsoft.Json.Linq
Imports Sybase.DataWindow
Imports DataStore = WeldaVan.DataWindow.DataStore
Imports Integration.ProfilesSR
Imports WeldaVan.Configuration
Imports Newtonsoft.Json
Imports WeldaVan.Integration
Imports WeldaVan.Core.ErrorHandler
Imports WeldaVan.UI
Imports WeldaVan.UI.Config
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.UI.Forms
Imports WeldaVan.UI.Themes
Imports WeldaVan.UI.Login
Imports WeldaVan.Models
Imports Microsoft.Win32

Public Class MainForm

  Private ii_selectedIndex As Integer = 0
  ''' <summary>
  ''' Set in MainForm_Shown from the selected profile's token. Because the field is Shared, every
  ''' MainForm instance sees the same value. The token is sent to the profiles service with an
  ''' "OData:" prefix.
  ''' </summary>
  Shared ODataToken As String
  ''' <summary>
  ''' Caches DataWindow full states keyed by DataWindow object name, so a later lookup can restore a
  ''' state instead of retrieving it again.
  ''' </summary>
  Private io_items As New Dictionary(Of String, DataWindowFullState)
  Private _app As WeldaVan.App = WeldaVan.App.SharedInstance
  Private _extensionsFailedToLoad As List(Of ExtensionLoadedEventArgs) = New List(Of ExtensionLoadedEventArgs)

  ''' <summary>
  ''' Collection of Integration extensions that failed to load
  ''' </summary>
  Private _unloadedIntegrationExtensions As List(Of ExtensionLoadedEventArgs) = New List(Of ExtensionLoadedEventArgs)

  ''' <summary>
  ''' Collection of Schedule extensions that failed to load
  ''' </summary>
  Private _unloadedScheduleExtensions As List(Of ExtensionLoadedEventArgs) = New List(Of ExtensionLoadedEventArgs)

  Public Sub New()

    ' This call is required by the designer.
    Try
      InitializeComponent()
      ' Other handlers reach this form through GlobalSettings.MainForm: LoadSelectedSchedule and
      ' several catch blocks that reset lblStatus. It must therefore be assigned before any
      ' handler can run.
      GlobalSettings.MainForm = Me

      ActiveTheme.SetFormIcon(WeldaVanIcon.Integration)

    Catch ex As Exception
      ' A failure during construction is shown rather than rethrown, so the form is still created.
      ' The stack trace is the message text and the exception message is the caption.
      MessageBox.Show(ex.StackTrace, ex.Message)
    End Try

    ' Add any initialization after the InitializeComponent() call.

  End Sub

  ''' <summary>
  ''' The caller's schedule item is disposed once the editor closes, so the caller must not use it
  ''' after this returns. Clearing ao_schedule only clears this ByVal copy of the reference, not the
  ''' caller's variable.
  ''' </summary>
  Public Sub LoadSchedule(ByVal ao_schedule As ScheduleItem)

    Dim lo_schedule As New ScheduleForm()
    lo_schedule.SetScheduleItem(ao_schedule)

    Application.DoEvents()

    ' This form stays hidden while the schedule editor is open modally and becomes visible again
    ' when the editor closes.
    Me.Visible = False
    lo_schedule.ShowDialog(Me)
    Me.Visible = True

    If ao_schedule IsNot Nothing Then
      ao_schedule.Dispose()
      ao_schedule = Nothing
    End If

    lo_schedule.Dispose()

    GC.Collect()

    lblStatus.Text = "Ready..."

  End Sub

  ''' <summary>
  ''' Subtracts 1 from the grid's current row, and the overload adds 1 back before reading the grid.
  ''' The net row read is therefore CurrentRow: for example, CurrentRow 3 gives index 2, which reads
  ''' row 3. A CurrentRow of 0 gives -1, and the overload returns Nothing.
  ''' </summary>
  Private Function GetSelectedSchedule() As WeldaVan.Integration.ScheduleItem

    Return GetSelectedSchedule(rvSchedules.CurrentRow - 1)

  End Function

  ''' <summary>
  ''' Returns Nothing when the index is negative or no extension is selected. Otherwise it reads the
  ''' schedule ID stored as text in the "int_schedule_scheduleid" column and asks the selected
  ''' extension for that schedule.
  ''' </summary>
  Private Function GetSelectedSchedule(ai_selectedIndex As Object) As WeldaVan.Integration.ScheduleItem
    Dim lo_view As WeldaVan.Integration.ScheduleExtension = DirectCast(lstExtensions.SelectedItem, WeldaVan.Integration.ScheduleExtension)

    If ai_selectedIndex >= 0 AndAlso lo_view IsNot Nothing Then

      Return lo_view.GetSchedule(rvSchedules.GetItem(CInt(ai_selectedIndex + 1), "int_schedule_scheduleid"))

    End If

    Return Nothing

  End Function

  Private Sub ToolStripMenuItem3_Click(sender As Object, e As EventArgs) Handles OptionsToolStripMenuItem.Click
    Try
      Dim lo_form As OptionsForm = New OptionsForm()

      Call lo_form.ShowDialog(Me)

    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
    End Try

  End Sub

  Private Sub TestToolStripMenuItem_Click(sender As Object, e As EventArgs)

    Dim lo_file As New FileStream("C:\208.dwfs", FileMode.Open, FileAccess.Read, FileShare.Read)
    Dim lo_mem As New FileInfo("lo_stream")
    Dim lo_stream As New MemoryStream(CInt("C:\208.dwfs"))
    Dim lo_dw As DataStore = Nothing
    Dim lbyte_file() As Byte
    Dim ls_object As String = "d_accimp_invoice_hash_prospect"

    ReDim lbyte_file(CInt(lo_file.Length) - 1)
    lo_file.Read(lbyte_file, 0, CInt(lo_file.Length))

    lo_dw.SetFullState(Sybase.DataWindow.DataWindowFullState.FromByteArray(lbyte_file))

    Dim clock As New Stopwatch
    Dim i As Integer

    For i = 1 To 1
      clock.Start()
      lo_dw = New DataStore(ls_object)
      If Me.io_items.ContainsKey(ls_object) Then
        lo_dw.SetFullState(Me.io_items(ls_object))
        Exit For
      End If
      lo_dw.Retrieve("D", "", "", "0")
      io_items.Add(ls_object, lo_dw.GetFullState)
    Next

    clock.Stop()

    MsgBox(clock.Elapsed.ToString)

  End Sub

  ''' <summary>
  ''' Closing raises FormClosed, which kills the whole process, so Cancel ends the application.
  ''' </summary>
  Private Sub cbCancel_Click(sender As Object, e As EventArgs) Handles cbCancel.Click

    Try
      Me.Close()
    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
      GlobalSettings.MainForm.lblStatus.Text = "Ready..."
    End Try

  End Sub

  ''' <summary>
  ''' Only a Yes answer deletes; No and Cancel both leave the schedule in place. The ID passed to
  ''' RemoveSchedule comes from a second lookup of the current row, and the grid is reloaded
  ''' afterwards so the deleted row disappears.
  ''' </summary>
  Private Sub cbDelete_Click(sender As Object, e As EventArgs) Handles cbDelete.Click
    Try

      Dim lo_schedule As WeldaVan.Integration.ScheduleItem = Me.GetSelectedSchedule()
      Dim ll_result As DialogResult
      Dim lo_extension As ScheduleExtension

      If lo_schedule Is Nothing Then
        Return
      End If

      ll_result = MessageBox.Show("Are you sure you wish to delete the selected schedule?", "Confirm schedule deletion", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

      If ll_result = DialogResult.Yes Then
        lo_extension = DirectCast(lstExtensions.SelectedItem, ScheduleExtension)
        lo_extension.RemoveSchedule(Me.GetSelectedSchedule().ScheduleItemID)

        LoadSchedulesList()
      End If

    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
    End Try

  End Sub

  ''' <summary>
  ''' This event also fires when LoadExtensions sets SelectedIndex to 0, which is how the grid gets
  ''' its first fill.
  ''' </summary>
  Private Sub lstExtensions_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstExtensions.SelectedIndexChanged
    Try
      LoadSchedulesList()

    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
      GlobalSettings.MainForm.lblStatus.Text = "Ready..."
    End Try

  End Sub

  ''' <summary>
  ''' Rebuilds the grid for the selected extension; when no extension is selected the grid is left
  ''' as it was. The DataStore is created and attached only on the first call, and later calls reuse
  ''' it.
  ''' </summary>
  Private Sub LoadSchedulesList()

    Dim ls_filter As String = "AutomationSchedules?$select=ScheduleId,DisplayName,OperatingCompanyCode&$filter=ExtensionId eq '{0}' AND Obsolete eq 0"
    Dim lo_dw As DataStore = Nothing
    Dim lo_extension As ScheduleExtension = DirectCast(lstExtensions.SelectedItem, ScheduleExtension)
    Dim ll_row As Integer
    Dim odata As ODataResponse(Of AutomationSchedule)


    If lo_extension IsNot Nothing Then

      If rvSchedules.GetDataStore Is Nothing Then
        lo_dw = New DataStore("d_list_integration_schedules_by_extensionid", GlobalSettings.LibraryLocation)
        rvSchedules.SetDataStore(lo_dw, True)
      End If

      ' The {0} placeholder receives the extension's assembly name inside single quotes. For
      ' example, an assembly name "Sched.A" produces the filter ExtensionId eq 'Sched.A' AND
      ' Obsolete eq 0.
      ls_filter = String.Format(ls_filter, lo_extension.GetAssemblyName())

      ' The rows are cleared before new ones are inserted, so repeated reloads do not pile up
      ' duplicates.
      Me.rvSchedules.DataWindowControl.Reset()

      odata = _app.ODataHelper.GetRequest(Of AutomationSchedule)(ls_filter)

      For Each item In odata.Value
        ll_row = rvSchedules.InsertRow()
        ' The ID is stored as a string because GetSelectedSchedule later reads this column back to
        ' find the schedule. The display name fills both the "scheduledesc" and
        ' "int_schedule_displayname" columns.
        rvSchedules.SetItem(ll_row, "int_schedule_scheduleid", CStr(item.ScheduleId))
        rvSchedules.SetItem(ll_row, "scheduledesc", item.DisplayName)
        rvSchedules.SetItem(ll_row, "int_schedule_displayname", item.DisplayName)
        rvSchedules.SetItem(ll_row, "homecurrency_opco_desc", item.OperatingCompanyCode)
      Next

    End If

  End Sub

  ''' <summary>
  ''' With Json.NET, the attribute on AddressId leaves that property out of serialized JSON whenever
  ''' its value is null.
  ''' </summary>
  Private Class Address
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AddressId As Nullable(Of Integer)
    Public Property AddressLine1 As String
  End Class

  ''' <summary>
  ''' Loads the selected schedule within the schedule form.
  ''' </summary>
  Private Sub LoadSelectedSchedule()

    Dim lo_item As ScheduleItem = Me.GetSelectedSchedule()

    If lo_item IsNot Nothing Then
      ' This calls LoadSchedule on this same form, reached through the instance stored in the
      ' constructor.
      GlobalSettings.MainForm.LoadSchedule(lo_item)
    End If

    ' Runs even when no schedule was selected, and after the editor closes, so that any edits show
    ' in the grid.
    LoadSchedulesList()

  End Sub

  Private Sub cbModify_Click(sender As Object, e As EventArgs) Handles cbOpen.Click

    Try
      Me.LoadSelectedSchedule()
    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
      GlobalSettings.MainForm.lblStatus.Text = "Ready..."
    End Try

  End Sub

  ''' <summary>
  ''' Does nothing when no extension is selected. The grid is reloaded whatever result the dialog
  ''' returns.
  ''' </summary>
  Private Sub cbAddSchedule_Click(sender As Object, e As EventArgs) Handles cbAddSchedule.Click
    Try
      If Me.lstExtensions.SelectedItem IsNot Nothing Then
        Dim lo_form As NewScheduleForm = New NewScheduleForm()
        lo_form.SetSchedule(DirectCast(Me.lstExtensions.SelectedItem, ScheduleExtension))
        If lo_form.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then Me.DialogResult = DialogResult.OK
        Me.LoadSchedulesList()
      End If
    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
      GlobalSettings.MainForm.lblStatus.Text = "Ready..."
    End Try

  End Sub

  ''' <summary>
  ''' Starts the client service only when its registry Start value exists and is not Disabled (4).
  ''' For example, a value of 2 (Automatic) leads to a start if the service is not running, while 4
  ''' is only logged. ServiceController.Start returns without waiting for the Running state. When
  ''' the service cannot be found, or the platform has no service control manager, the method only
  ''' logs the outcome.
  ''' </summary>
  Public Sub EnsureClientServiceIsRunning()
    Dim serviceController As ServiceController

    Try
      serviceController = New ServiceController("Braberex Client Service")

      If serviceController.ServiceName <> "" Then
        ' Registry.GetValue returns Nothing when the service's key or its Start value is absent,
        ' and that case takes the Else branch.
        Dim startType As Object = Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\" & serviceController.ServiceName, "Start", Nothing)

        If startType <> Nothing AndAlso startType <> ServiceStartMode.Disabled Then
          If serviceController.Status <> ServiceControllerStatus.Running Then

            serviceController.Start()
          End If
        Else
          _app.GetLogger().WriteLine("Braberex Client Service has not been started as it is disabled")
        End If
      Else
        _app.GetLogger().WriteLine("Torrara Client Service could not be found")
      End If
    Catch ex As InvalidOperationException
      _app.GetLogger().WriteLine("Torrara Client Service could not be found")
    Catch ex As NotImplementedException
      ' No service control manager here (Mono's ServiceController): the client service is started on its own.
      _app.GetLogger().WriteLine("Torrara Client Service could not be found")
    End Try
  End Sub

  Private Sub PerformFirstLoadChecks()

  End Sub

  ''' <summary>
  ''' Asks each schedule extension that has no schedules to create its defaults. If any factory
  ''' entry is not a ScheduleExtension, the cast throws and the catch reports it, which skips the
  ''' remaining extensions.
  ''' </summary>
  Private Sub InitialiseDefaultSchedules()

    Dim lo_ext As WeldaVan.Integration.ScheduleExtension

    Try

      For Each lo_extension As KeyValuePair(Of String, WeldaVan.Extensibility.BaseExtension) In GlobalSettings.ScheduleExtensionFactory.Extensions
        lo_ext = DirectCast(lo_extension.Value, WeldaVan.Integration.ScheduleExtension)
        If lo_ext.GetAllSchedules.Count < 1 Then
          lo_ext.GetDefaultSchedules()
        End If
      Next

    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
    End Try

  End Sub

  Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
    Try
      Dim lo_form As String = "WeldaVan Automation Manager " & My.Application.Info.Version.ToString(2) & "."

      MessageBox.Show(lo_form, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)

    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
    End Try

  End Sub

  Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click

    Try
      ' As with Cancel, closing leads to FormClosed, which kills the process.
      Me.Close()
    Catch ex As Exception

      Call ErrorHandler.ExceptionManager.HandleError(ex)

    End Try
  End Sub

  Private Sub ListOfServicesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ListOfServicesToolStripMenuItem.Click

    Try
      Dim lo_form As ListOfServicesForm = New ListOfServicesForm()

      Call lo_form.ShowDialog(Me)

    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
    End Try

  End Sub

  Private Sub RegisterDLLToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RegisterDLLToolStripMenuItem.Click
    Dim lo_form As New AssembliesForm

    lo_form.ShowDialog(Me)

  End Sub

  ''' <summary>
  ''' Unloads the extension
  ''' </summary>
  Public Sub UnloadExtension()

    If GlobalSettings.IntegrationExtensionFactory IsNot Nothing Then
      GlobalSettings.IntegrationExtensionFactory.Dispose()
      GlobalSettings.IntegrationExtensionFactory = Nothing
    End If


    If GlobalSettings.ScheduleExtensionFactory IsNot Nothing Then
      GlobalSettings.ScheduleExtensionFactory.Dispose()
      GlobalSettings.ScheduleExtensionFactory = Nothing
    End If

  End Sub

  ''' <summary>
  ''' Only failed loads are kept, and successful ones are ignored. The list is later handed to the
  ''' load-failures dialog.
  ''' </summary>
  Private Sub HandleIntegrationExtensionLoadedEvent(sender As Object, e As ExtensionLoadedEventArgs)

    If e.Successful Then
    Else
      _unloadedIntegrationExtensions.Add(e)
    End If

  End Sub

  ''' <summary>
  ''' Keeps only failures, for the same load-failures dialog as the integration list.
  ''' </summary>
  Private Sub HandleScheduleExtensionLoadedEvent(sender As Object, e As ExtensionLoadedEventArgs)

    If e.Successful Then
    Else
      _unloadedScheduleExtensions.Add(e)
    End If

  End Sub

  ''' <summary>
  ''' A double-click on the grid does the same as the Open button.
  ''' </summary>
  Private Sub rvSchedules_DoubleClick(sender As Object, e As EventArgs) Handles rvSchedules.DoubleClick

    Try
      Me.LoadSelectedSchedule()
    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
    End Try

  End Sub

  Private Sub ValidateSetupToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ValidateSetupToolStripMenuItem.Click

    Try
      LoadValidationWizard()

    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Returns "2" only when the wizard closes with OK and reports zero errors. Any other outcome,
  ''' such as Cancel, or OK with one or more errors, returns "1".
  ''' </summary>
  Public Function LoadValidationWizard() As String

    Dim lo_form As New ValidationWizard

    If lo_form.ShowDialog(Me) = DialogResult.OK Then
      If lo_form.FinalErrorCount = 0 Then
        Return "2"
      End If
    End If

    Return "1"

  End Function

  Private Sub ODBCDataSourcesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ODBCDataSourcesToolStripMenuItem.Click
    Try
      ' Builds the path from the Windows system folder rather than relying on the search path.
      Process.Start(Environment.GetFolderPath(Environment.SpecialFolder.System) & "\odbcad32.exe")

    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
    End Try
  End Sub

  Private Sub WindowsServicesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WindowsServicesToolStripMenuItem.Click
    Try
      Process.Start("services.msc")

    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
    End Try
  End Sub

  Private Sub EventLogToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EventLogToolStripMenuItem.Click
    Try
      Process.Start("eventvwr.msc")

    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
    End Try
  End Sub

  Private Sub InteractiveSQLToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InteractiveSQLToolStripMenuItem.Click
    Try
      ' The path comes from the 64-bit Program Files variable. If that variable is unset,
      ' Path.Combine receives Nothing and throws, and the catch reports the error.
      Process.Start(IO.Path.Combine(Environment.GetEnvironmentVariable("ProgramW6432"), "SQL Anywhere 16\Bin64\dbisql.exe"))
    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
    End Try
  End Sub

  Private Sub SybaseCentralToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SybaseCentralToolStripMenuItem.Click
    Try
      Process.Start(IO.Path.Combine(Environment.GetEnvironmentVariable("ProgramW6432"), "SQL Anywhere 16\Bin64\scjview.exe"))

    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
    End Try
  End Sub

  Private Sub LogFilesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LogFilesToolStripMenuItem.Click
    Try
      Process.Start("explorer.exe", AutomationSettings.LogFileLocation)
    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
    End Try
  End Sub

  Private Sub DefineLogSectionsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DefineLogSectionsToolStripMenuItem.Click
    Try
      Dim lo_form As SystemDefinedLogSectionsForm = New SystemDefinedLogSectionsForm

      lo_form.ShowDialog(Me)


    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Reads and upgrades the config file. It saves only when Upgrade returns 1, and opens the editor
  ''' for any nonzero result. Tracing the cases: 1 saves and then opens the editor, another nonzero
  ''' value opens the editor without saving, and 0 does neither. A failure while reading stops the
  ''' handler once it has been reported.
  ''' </summary>
  Private Sub ManageConfigFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ManageConfigFileToolStripMenuItem.Click
    Try
      Dim ll_result As Integer = 0

      Try
        Dim lo_config As New ConfigHelper(ConfigHelper.GetConfigPath())

        lo_config.Read()

        ll_result = lo_config.Upgrade()

        If ll_result = 1 Then
          lo_config.Save()
        End If

      Catch ex As Exception
        ErrorHandler.ExceptionManager.HandleError(ex)
        Exit Sub
      End Try

      If ll_result <> 0 Then
        Dim lo_form As New MonitorConfigManagerForm

        If lo_form.ShowDialog(Me) = DialogResult.OK Then
          lo_form.SaveConfig()
        End If
      End If

    Catch ex As Exception
      ErrorHandler.ExceptionManager.HandleError(ex)
    End Try
  End Sub

  Private Sub rvSchedules_DrillDown(sender As Object, e As EventArgs) Handles rvSchedules.DrillDown

  End Sub

  ''' <summary>
  ''' Starts from the configured "BasicHttpBinding_IProfiles" endpoint and replaces its address for
  ''' the three known domains. Any other domain value keeps the address from configuration.
  ''' </summary>
  Public Function GetBraberexManagementServiceProfilesClient(domain As BraberexDomain) As Integration.ProfilesSR.ProfilesClient
    Dim c As New Integration.ProfilesSR.ProfilesClient("BasicHttpBinding_IProfiles")

    Select Case domain
      Case BraberexDomain.LiveStaging
        c.Endpoint.Address = New System.ServiceModel.EndpointAddress("https://ws.dev.services.example/ManagementService.Controller.svc")
      Case BraberexDomain.DevelopmentEnvironment
        c.Endpoint.Address = New System.ServiceModel.EndpointAddress("https://ws.qa.services.example/ManagementService.Controller.svc")
      Case BraberexDomain.Live
        c.Endpoint.Address = New System.ServiceModel.EndpointAddress("https://ws.services.example/ManagementService.Controller.svc")
    End Select
    ' The installation setting ManagementServiceAddress points the client at another host (as 006 and 029 do).
    Dim configuredAddress As String = CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "ManagementServiceAddress", ""))
    ' A missing setting comes back as the empty default, so the address chosen by domain stays in
    ' place.
    If Not String.IsNullOrEmpty(configuredAddress) Then c.Endpoint.Address = New System.ServiceModel.EndpointAddress(configuredAddress)

    Return c
  End Function

  Private Sub tsmiShowExtensionLoadExceptions_Click(sender As Object, e As EventArgs) Handles tsmiShowExtensionLoadExceptions.Click
    Try
      ' The dialog receives both failure lists, and Using disposes it once it closes.
      Using lo_form As New ExtensionLoadFailedForm(_unloadedIntegrationExtensions, _unloadedScheduleExtensions)
        lo_form.ShowDialog()
      End Using
    Catch ex As Exception
      ExceptionManager.HandleError(ex)
    End Try
  End Sub

  Private Sub ConfigureLoggingToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConfigureLoggingToolStripMenuItem.Click
    Try
      Using lo_form As New LogOptionsForm
        lo_form.ShowDialog()
      End Using
    Catch ex As Exception
      ExceptionManager.HandleError(ex)
    End Try
  End Sub

  Private Sub ConfigureSystemOptionsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConfigureSystemOptionsToolStripMenuItem.Click
    Try
      Using lo_form As New ConfigureConnectionOptions
        ' The dialog works against the same shared app instance this form initialised.
        lo_form.App = _app
        lo_form.ShowDialog()
      End Using
    Catch ex As Exception
      ExceptionManager.HandleError(ex)
    End Try
  End Sub

  Private Sub MainForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
    ' Every close path ends here, and Kill ends the process at once without further shutdown.
    Process.GetCurrentProcess().Kill()
  End Sub

  Private Async Sub MainForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
    Dim ll_result As Integer

    Try

      Application.DoEvents()

      lblStatus.Text = "Loading Framework..."
      ' The logger is pointed at its file before anything else logs, since
      ' EnsureClientServiceIsRunning writes to it next.
      _app.GetLogger().SetLogFile(AutomationSettings.LogFileLocation + "\Automation Manager.Log")
      _app.GetLogger().SetLogEnabled(True)

      'Ensure the client service is running
      Me.EnsureClientServiceIsRunning()

      ' Display login form
      Dim loginForm = New LoginForm(_app)
      Dim selectedProfile As LoginHandler.Profile

      Try
        If Not loginForm.ShowDialog(Me) = DialogResult.OK Then
          End 'User has cancelled login, terminate application
        End If
        selectedProfile = loginForm.GetSelectedProfile()
      Finally
        If loginForm IsNot Nothing Then loginForm.Dispose()
      End Try

      ' The profile's token is kept before the service call below, which sends it to exchange for
      ' the accounts-import login.
      ODataToken = selectedProfile.Token

      Dim braberexIntegrationServiceClient = GetBraberexManagementServiceProfilesClient(WeldaVan.Configuration.InstallationShared.Get365DomainEnvironment())
      Dim valuePair = braberexIntegrationServiceClient.GetAccountsImportLogin(selectedProfile.Id, "OData:" & ODataToken, "consolidated")

      ' Exactly two entries are required, and the "username" and "password" keys are read from
      ' them next. Any other count shows a message and ends the application.
      If valuePair.Count <> 2 Then
        MsgBox("We were unable to retrieve a valid Accounts Imports login.", MsgBoxStyle.Exclamation, "Automation Manager")
        End
      End If

      ' The profile ID is passed as text, along with the username and password that came back from
      ' the profiles service.
      _app.SetCredentials("YOUR_APP_KEY", "YOUR_APP_SECRET", CStr(selectedProfile.Id), valuePair.Item("username"), valuePair.Item("password"))

      ll_result = _app.Initialise()

      ' store login encrypted
      Dim loginProvider As LoginProvider = New LoginProvider()
      ' The profile is converted with CInt, so the app's profile value must be numeric.
      loginProvider.StoreLogin("AutomationManager", _app.GetUserID, _app.GetPassword, CInt(_app.GetProfile), _app.GetPublisher, "AutomationManager", "AutomationManager")

      ' Force the config file to its correct location. The config settings are stored in memory cache hence the need to
      ' provide a sensible way to set the config path file up. We achieve this as a bootstrap operation dealing with 
      ' a generic scenario to all the monitors 
      WeldaVan.UI.Config.Initialise(My.Application.Info.ProductName)
      _app.GetLogger().WriteLine("Initialising Framework for Automation Manager starting at " & Now.ToString("yyyy_MM_dd__HH_mm_ss_fff"))


      Application.DoEvents()

      rvSchedules.DrillDownEnabled = False

      'load extensions
      Await LoadExtensions()

      PerformFirstLoadChecks()

      Try
        ' save the profile config to ensure the default profile is saved to config
        Dim config = New ConfigHelper(ConfigHelper.GetConfigPath())
        config.Read()

        ' upgrade the config file as necessary
        If config.Upgrade() Then
          config.Save()
        End If

        ' The default profile is written only after the config file has been read and upgraded.
        config.DefaultProfileConfig(CStr(selectedProfile.Id))

      Catch ex As FileNotFoundException
        ' No monitor configuration on this machine: there is no file to hold the profile.
      Catch ex As Exception
        ErrorHandler.ExceptionManager.HandleError(ex)
      End Try

    Catch ex As Exception
      ' Any failure in the start-up sequence is reported and the status is reset, and the form
      ' stays open.
      ErrorHandler.ExceptionManager.HandleError(ex)
      lblStatus.Text = "Ready..."
    End Try
  End Sub

  ''' <summary>
  ''' Replaces both extension factories, fills the list from the schedule factory only, and selects
  ''' the first entry, which triggers the grid load. Exceptions are rethrown to the caller.
  ''' </summary>
  Public Async Function LoadExtensions() As Threading.Tasks.Task

    Dim lo_incr As Dictionary(Of String, BaseExtension).Enumerator
    Dim lo_extension As KeyValuePair(Of String, BaseExtension)
    Dim lo_schedule As ScheduleExtension

    Try

      lblStatus.Text = "Loading Extensions..."
      Me.UnloadExtension()

      GlobalSettings.IntegrationExtensionFactory = New WeldaVan.Extensibility.ExtensionFactory("Integration:IntegrationExtension")
      GlobalSettings.ScheduleExtensionFactory = New WeldaVan.Extensibility.ExtensionFactory("Integration:ScheduleExtension")


      Application.DoEvents()

      ' Both handlers are attached before Initialise, so load failures that happen during
      ' initialisation are recorded.
      AddHandler StandardRetrievalEngine.ExtensionLoaded, AddressOf Me.HandleIntegrationExtensionLoadedEvent
      AddHandler StandardRetrievalEngine.ExtensionLoaded, AddressOf Me.HandleScheduleExtensionLoadedEvent
      GlobalSettings.IntegrationExtensionFactory.Initialise()
      GlobalSettings.ScheduleExtensionFactory.Initialise()
      lstExtensions.Items.Clear()
      lo_incr = GlobalSettings.ScheduleExtensionFactory.Extensions.GetEnumerator()
      While lo_incr.MoveNext
        lo_extension = lo_incr.Current
        ' CType throws if a factory entry is not a ScheduleExtension, and that exception reaches
        ' the caller through the rethrow.
        lo_schedule = CType(lo_extension.Value, ScheduleExtension)
        lstExtensions.Items.Add(lo_schedule)

      End While

      ' When no extensions are loaded, nothing is selected and the grid is not filled.
      If lstExtensions.Items.Count > 0 Then
        lstExtensions.SelectedIndex = 0
      End If

      lblStatus.Text = "Ready..."
    Catch ex As Exception
      Throw
    End Try

  End Function

End Class
