Imports System.ServiceProcess
Imports System.Threading
Imports WeldaVan.Integration
Imports WeldaVan.Core.Logging
Imports WeldaVan.ErrorHandler
Imports WeldaVan
Imports WeldaVan.Configuration
Imports System.ServiceModel
Imports ZalbeZa.ProfilesSR

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class ZalbeZa
    Inherits System.ServiceProcess.ServiceBase

    Const REGKEY_LOGFILELOCATION As String = "LogFileLocation"
    Const REGKEY_LOADDEBUGGER As String = "LoadDebugger"

    Const LOG_SECTION As String = "zalbeza"
    Const LOG_SECTION_CREDENTIALS As String = "zalbeza_logindetails"


    Private is_regLocation As String
    Private is_profile As String
    Private ii_scheduleId As Integer
    Private ib_stopping As Boolean
    Private io_mainThread As Thread
    Private io_schedule As ScheduleItem
    Private _serviceManager As New ServiceManager
    Private _appObject As New App
    Private is_publisher As String

#Region " Windows Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Handles exceptions no thread caught. It logs what it can, then always ends the process with
    ''' exit code -1, even when logging itself fails.
    ''' </summary>
    Private Sub io_mainApplicationDelegate(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Try

            If TypeOf e.ExceptionObject Is Exception Then

                _appObject.GetLogger.WriteLine((New ErrorObject(DirectCast(e.ExceptionObject, Exception))).ToString)

            Else

                ' The thrown object is not an Exception, so it cannot be wrapped in an
                ' ErrorObject.
                EventLog.WriteEntry("Automation Service (" & ii_scheduleId & ")", "This app domain threw an exeception that did not inherit from Exception.", EventLogEntryType.Error, 1)

            End If
        Catch ex As Exception

            EventLog.WriteEntry("Automation Service", "Schedule ID: " & CStr(ii_scheduleId) & ", Profile Name: " & is_profile & " - Error processing app domain exception: " & ex.Message & vbNewLine & vbNewLine & ex.StackTrace, EventLogEntryType.Error, 1)

        End Try

        ' A process that exits this way reports a failure code instead of running on in an unknown
        ' state.
        System.Environment.Exit(-1)

    End Sub

    ''' <summary>
    ''' These are the process command-line arguments, not the start parameters passed to OnStart.
    ''' They are read by position: 1 is the schedule id, 3 the profile and 5 the publisher.
    ''' </summary>
    Private Sub ProcessCommandLineArgs()

        ' Only the schedule id is checked before use.
        If My.Application.CommandLineArgs.Count < 2 OrElse Not IsNumeric(My.Application.CommandLineArgs(1)) Then

            Throw New ArgumentException("The service was started with an invalid scheduleid.")

        End If

        ii_scheduleId = CInt(My.Application.CommandLineArgs(1))

        'Profile name added as argument 3
        is_profile = My.Application.CommandLineArgs(3)

        'Publisher added as argument 5
        is_publisher = My.Application.CommandLineArgs(5)

        EventLog.WriteEntry("Automation Service (" & ii_scheduleId & ")", "Schedule ID: " & ii_scheduleId & " - Profile Name: " & is_profile)

    End Sub

    'OnStart is better for light processing due to speed of execution however we do not know when
    'it is finished, and what is going on.
    Protected Overrides Sub OnStart(ByVal args() As String)

        Try

            Dim ls_debugger As String

            ' The "0" default applies only when the value is absent. A missing key yields Nothing,
            ' which also skips the break.
            ls_debugger = CType(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", REGKEY_LOADDEBUGGER, "0"), String)

            If ls_debugger = "1" Then

                ' Set REGKEY_LOADDEBUGGER = 1 in registry to enable debugging.
                ' Useful if services only run on startup.
                _appObject.GetLogger.WriteLine("Debugging enabled, about to break", LOG_SECTION)
                ' Acts as a breakpoint under an attached debugger. The sleep gives ten seconds to
                ' attach one.
                Stop ' Can add this to reload in debugger
                System.Threading.Thread.Sleep(10000)

            End If

            ' Must run before the logger is configured, because the schedule id names its
            ' settings.
            ProcessCommandLineArgs()

            ''Add global error handler
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf io_mainApplicationDelegate

            ' Now configure our Framework and make it read-only (edited_by_user => false)
            _appObject.GetLogger.ConfigureXmlApiDefaults(CStr(ii_scheduleId))
            ' Set after configuring so the schedule's log location cannot be changed later.
            _appObject.GetLogger.LockLogFileLocation = True

            _appObject.GetLogger.WriteLine("Initialising Framework for service (" & ii_scheduleId & ") starting at " & Now.ToString("yyyy_MM_dd__HH_mm_ss_fff"), LOG_SECTION)

            ' Create a new, separate thread in which to
            ' start the main processing thread.
            io_mainThread = New Thread(AddressOf StartIntegrationService)

            ' Set the Main processing thread to be an STA Apartment, as it uses COM components that
            ' are built using Apartment threading.
            ' To avoid an 'interop' exception which otherwise occurs when the MTA thread is used
            ' to call the component.  (Legacy COM Ocx controls.)
            io_mainThread.SetApartmentState(ApartmentState.STA)

            io_mainThread.Name = "Main Service Thread"

            ' Start the new thread processing.
            io_mainThread.Start()

            ' This only confirms that the worker thread was launched. Login and schedule errors
            ' appear later, from that thread.
            EventLog.WriteEntry("Automation Service", "Schedule ID: " & ii_scheduleId & ", Profile Name: " & is_profile & " - The service has been started successfully", EventLogEntryType.Information, 1)

        Catch ex As Exception

            EventLog.WriteEntry("Automation Service", "Schedule ID: " & ii_scheduleId & ", Profile Name: " & is_profile & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ControlChars.NewLine & ex.StackTrace, EventLogEntryType.Error, 1)
            ' Rethrown so the service fails to start rather than running without a worker thread.
            Throw

        End Try

    End Sub

    Private Sub StartIntegrationService()

        ' Load and start each of the schedules in this thread.
        Try

            ' On failure InitialiseFramework has already logged the cause and requested Stop.
            If InitialiseFramework() <> 1 Then
                Exit Try
            End If

            Dim lo_schedule As ScheduleItem

            lo_schedule = ScheduleExtensionFactory.GetScheduleItem(ii_scheduleId, _appObject)

            '' Update the service details so that we know where to
            '' look when the service is stopped / started.
            UpdateServiceDetails(lo_schedule)

            ' Run the schedule's items.
            RunSchedule(lo_schedule)

            _appObject.GetLogger.WriteLine("Finished loading schedule", LOG_SECTION)

        Catch ex As Exception

            ' Stops the service through its controller, looked up by schedule id, because this
            ' code runs on the worker thread.
            Dim lb_stopItself As Boolean = False
            Try
                Using lo_serviceController As ServiceController = _serviceManager.GetScheduleServiceController(ii_scheduleId)

                    _appObject.GetLogger.WriteLine("Crashed starting integration service. Database possibly offline. Stopping service.")

                    lo_serviceController.Stop()
                End Using
            Catch exController As NotImplementedException
                ' No service control manager here (Mono's ServiceController): the service stops itself once the error is logged.
                lb_stopItself = True
            End Try

            ' Log error details to the Windows Event Log
            EventLog.WriteEntry("Automation Service", "Schedule ID: " & ii_scheduleId & ", Profile Name: " & is_profile & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ControlChars.NewLine & ex.StackTrace, EventLogEntryType.Error, 1)

            _appObject.GetLogger.WriteLine((New ErrorObject(ex)).ToString())

            If lb_stopItself Then Me.Stop()

        End Try

    End Sub

    ''' <summary>
    ''' Returns 1 after login, or -1 after logging the cause and requesting Stop.
    ''' </summary>
    Public Function InitialiseFramework() As Long


        Dim ls_xmlApiKey As String = "YOUR_XML_API_KEY"
        Dim ls_dataEncryptionKey As String = "YOUR_DATA_ENCRYPTION_KEY"


        _appObject.GetLogger.WriteLine("Before XML API Login", LOG_SECTION)
        Dim loginHandler As New LoginHandler(_appObject)

        Try
            ' CInt throws on a non-numeric profile argument, and the Catch below handles that.
            ' FirstOrDefault gives Nothing when no saved profile has that id.
            Dim profile As LoginHandler.Profile = loginHandler.LoadProfiles().Profiles.FirstOrDefault(Function(x) x.Id = CInt(is_profile))

            If profile Is Nothing Then
                _appObject.GetLogger.WriteLine("Unable to locate profile in saved credentials: " + is_profile, LOG_SECTION)
                Me.Stop()
                Return -1
            End If

            _appObject.ODataToken = profile.Token
            ' The profile id is passed as "reserved" and the token is sent with an "OData:"
            ' prefix.
            Dim result As Dictionary(Of String, String) = Me.GetBraberexManagementServiceProfilesClient(InstallationShared.Get365DomainEnvironment()).GetAccountsImportLogin(profile.Id, "OData:" & profile.Token, "consolidated")
            ' Exactly two entries are expected. If the count is two but the keys are not
            ' "username" and "password", the lookup below throws and the Catch handles it.
            If result.Count <> 2 Then
                _appObject.GetLogger.WriteLine("Unable to get login credentials for profile: " + is_profile, LOG_SECTION)
                Me.Stop()
                Return -1
            End If

            _appObject.SetCredentials(ls_xmlApiKey, ls_dataEncryptionKey, CStr(profile.Id), result("username"), result("password"))

            Dim ll_loginResult As Integer = _appObject.Initialise()

            If ll_loginResult <> 1 Then
                _appObject.GetLogger.WriteLine("Login Failed Initialising XML API: " & CStr(ll_loginResult), LOG_SECTION)
            End If


        Catch ex As Exception

            _appObject.GetLogger.WriteLine(ex.ToString(), LOG_SECTION)
            Me.Stop()
            Return -1
        End Try

        _appObject.GetLogger.WriteLine("Login OK", LOG_SECTION)

        Return 1

    End Function

    ''' <summary>
    ''' A domain not listed keeps the address configured for "BasicHttpBinding_IProfiles".
    ''' </summary>
    Public Function GetBraberexManagementServiceProfilesClient(domain As BraberexDomain) As ProfilesClient
        Dim profilesClient As New ProfilesClient("BasicHttpBinding_IProfiles")
        Select Case domain
            Case BraberexDomain.Development
                profilesClient.Endpoint.Address = New EndpointAddress("https://ws.dev.contoso.example/ManagementService.Controller.svc")
            Case BraberexDomain.QualityAssurance
                profilesClient.Endpoint.Address = New EndpointAddress("https://ws.qa.contoso.example/ManagementService.Controller.svc")
            Case BraberexDomain.Production
                profilesClient.Endpoint.Address = New EndpointAddress("https://ws.contoso.example/ManagementService.Controller.svc")
        End Select
        ' The installation setting ManagementServiceAddress points the client at another host (as 006 and 029 do).
        Dim configuredAddress As String = CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "ManagementServiceAddress", ""))
        If Not String.IsNullOrEmpty(configuredAddress) Then profilesClient.Endpoint.Address = New EndpointAddress(configuredAddress)
        Return profilesClient
    End Function

    ''' <summary>
    ''' Calls InitialiseFramework again, so the profile lookup and login repeat whenever this runs.
    ''' </summary>
    Public Sub RunSchedule(ByVal ao_scheduleItem As ScheduleItem)

        Try

            _appObject.GetLogger.WriteLine("_RunSchedule " & ao_scheduleItem.DisplayName, LOG_SECTION)

            If Not InitialiseFramework() = 1 Then
                Exit Try
            End If

            _appObject.GetLogger.WriteLine("Initialised Schedule " & ao_scheduleItem.DisplayName, LOG_SECTION)

            ao_scheduleItem.Initialise()

            'do this any time the threaded time event wakes up.
            Using proc As Process = Process.GetCurrentProcess

                ' Priority is set on the whole process, not only the schedule's thread.
                proc.PriorityClass = ao_scheduleItem.ProcessPriority

            End Using

            _appObject.GetLogger.WriteLine("Starting Schedule " & ao_scheduleItem.DisplayName, LOG_SECTION)

            ' The schedule runs on its own thread so this method can return.
            Dim lo_thread As New Thread(AddressOf StartInWindowsService)
            lo_thread.Start(ao_scheduleItem)

        Catch ex As Exception

            _appObject.GetLogger.WriteLine((New ErrorObject(ex)).ToString())
            EventLog.WriteEntry("Automation Service", "Schedule ID: " & ii_scheduleId & ", Profile Name: " & is_profile & ControlChars.NewLine & (New ErrorObject(ex)).ToString(), EventLogEntryType.Error, 2)
            Me.Stop()

        End Try

    End Sub

    Private Sub StartInWindowsService(ByVal ao_scheduleItem As ScheduleItem)

        ' Saved so OnStop can signal the schedule. Before this assignment, OnStop skips the wait.
        io_schedule = ao_scheduleItem
        ' Blocks until the schedule finishes or sees StopRequested.
        ao_scheduleItem.StartInWindowsService(Me)

        ' Once the schedule is finished, stop the service.
        Me.Stop()

    End Sub

    Private Sub UpdateServiceDetails(ByVal ao_scheduleItem As ScheduleItem)

        Try
            Using lo_serviceController As ServiceController = _serviceManager.GetScheduleServiceController(ao_scheduleItem.ScheduleItemID)
                ' Shown in the service list so each schedule's service can be told apart.
                lo_serviceController.DisplayName = "Contoso Automation (" & ao_scheduleItem.DisplayName & ")"


            End Using
        Catch ex As NotImplementedException
            ' No service control manager here (Mono's ServiceController): the service keeps the name it was started with.
            _appObject.GetLogger.WriteLine("Service details not updated: " & ex.Message, LOG_SECTION)
        End Try

    End Sub

    Protected Overrides Sub OnStop()

        Try

            ib_stopping = True

            'No need to do anything special, simply killing the
            'main processing thread will cause the service to exit.
            'The only reason we would want to put custom stop code here
            'is if the main thread was waiting for something that we need
            'to actively interrupt in some custom way.
            'NB: We should avoid calling Abort() on the main thread, as this depends
            'on an Exception being thrown in the host thread, and APPEAR to the other thread
            'as an exception (done simply for convenance).
            'This levies significant overhead on the CLR, and can cause messages to be posted
            'in the event-log as recurring internal errors.

            If Not io_schedule Is Nothing Then

                ' Asks the schedule to finish its current work instead of aborting the thread.
                io_schedule.StopRequested = True

                Dim li_check As Integer = 0

                ' Polls at most 1000 times at 60 ms, about 60 seconds. After that the schedule is
                ' disposed whether or not it is still running.
                While io_schedule.CurrentlyRunning And (li_check < 1000)

                    li_check = li_check + 1
                    Thread.Sleep(60)

                End While

                io_schedule.Dispose()

            End If

            ' Ends the process at once, including any threads still running. Nothing after this
            ' line runs.
            Process.GetCurrentProcess().Kill()

        Catch ex As Exception
            EventLog.WriteEntry("Automation Service", "Schedule ID: " & ii_scheduleId & ", Profile Name: " & is_profile & ControlChars.NewLine & "Stop failed: " & ex.Message, EventLogEntryType.Error, 0)
        End Try

    End Sub

    'UserService overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Shared Sub Main()
        ' Hosts exactly one service instance per process.
        System.ServiceProcess.ServiceBase.Run(New System.ServiceProcess.ServiceBase() {New ZalbeZa()})
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ServiceName = "ZalbeZa"
    End Sub

#End Region

End Class
