Imports System.ServiceProcess
Imports System.Configuration.Install
Imports System.Threading
Imports System.IO
Imports WeldaVan.Core
Imports WeldaVan.Core.IO
Imports Microsoft.Win32

''' <summary>
''' Keeps a registry running flag: set to "1" on a clean start and cleared to "0" in OnStop. If the
''' flag is still "1" at the next start, each profile with recipients gets a warning e-mail.
''' </summary>
Public Class AutomationMonitorService
    Inherits ServiceBase

    ''' <summary>
    ''' Value name under the Integration key. A clean stop leaves "0"; a crash or a missed OnStop
    ''' leaves "1".
    ''' </summary>
    Private Const REGKEY_AUTOMONRUNNING As String = "AutomationMonitorRunning"

    ''' <summary>
    ''' Set only by the SessionEnding handler, and read only in OnStop to log why the session ended.
    ''' </summary>
    Private _sessionIsEnding As Boolean = False
    Private _sessionEndingReason As Microsoft.Win32.SessionEndReasons
    Private _config As MonitorConfig

    ' Service processing/job processing thread and list of email sending thread for each database.
    Private _serviceManagerThread As Thread
    ''' <summary>
    ''' One thread per profile that has e-mail recipients. The list is filled in OnStart and never
    ''' joined.
    ''' </summary>
    Private _emailSendingThreads As New List(Of Thread)

    ' serviceId should be fixed to the correct id allocated for the package/service
    Private Shared _serviceId As Integer = -1001

    ''' <summary>
    ''' Handles the unhandled exception.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="UnhandledExceptionEventArgs" /> instance containing the event data.</param>
    Private Sub Application_UnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        ' Exiting here skips OnStop, so the running flag stays "1" and the next start reports an
        ' unexpected shutdown.
        Logger.LogError("Unhandled Exception: " & e.ExceptionObject.ToString(), "")
        Environment.Exit(-1)
    End Sub

    ''' <summary>
    ''' Handles the SessionEnding event of the Application control.
    ''' Store relevant information.
    ''' </summary>
    ''' <param name="sender">The <see cref="System.Object" /> instance containing the event data.</param>
    ''' <param name="e">The <see cref="SessionEndingEventArgs" /> instance containing the event data.</param>
    Private Sub Application_SessionEnding(ByVal sender As Object, ByVal e As SessionEndingEventArgs)
        _sessionIsEnding = True
        _sessionEndingReason = e.Reason
    End Sub

    ''' <summary>
    ''' Failures for a single profile are logged and the loop moves on to the next profile. Any
    ''' other failure is logged and rethrown, which also fails OnStart.
    ''' </summary>
    Private Sub SendCrashedEmail()
        Dim lastErrorLog As String = "No error log entry found"

        ' Get last error message in log
        Dim entries As EventLogEntryCollection = EventLog.Entries
        For i As Integer = entries.Count - 1 To 0 Step -1
            Dim logEntry As EventLogEntry = entries(i)
            ' Matches on the source prefix, and Exit For keeps only the newest error entry, as the
            ' entries are read from the end.
            If logEntry.Source.StartsWith("WeldaVan Automation Monitor") AndAlso
                    logEntry.EntryType = EventLogEntryType.Error Then

                ' Wrapped in pre tags because the message body is HTML and the log text has its
                ' own line breaks.
                lastErrorLog = "<pre>[" & logEntry.TimeWritten.ToString() & "] " & logEntry.Message & "</pre>"
                Exit For
            End If
        Next

        Try
            Logger.LogEvent("Sending service crashed email.", EventLogEntryType.Information, 2, "automationmonitor")

            For Each profile As MonitorProfile In _config.Profiles
                If profile.HasEmailRecipients Then
                    Logger.LogOutput("Sending service crashed email for profile " & profile.ToString(), "automationmonitor_verbose")
                    Try
                        profile.SendEmail("<h2>Automation Monitor Warning</h2>The automation monitor service running flag " & _
                                          "was not reset on last stop.<br/> This indicates that the service or system may " & _
                                          "have crashed.<br/><br/>Last error event log: <br/><br/>" & _
                                            Environment.NewLine & lastErrorLog, EmailBuilder.GetSubject("Automation Monitor Unexpected Shutdown", _config))
                        Logger.LogOutput("Sent service crashed email for profile " & profile.ToString(), "automationmonitor_verbose")
                    Catch ex As Exception
                        Logger.LogEvent("Sending service crashed email failed for profile " & profile.ToString() & ": " & ex.ToString(), EventLogEntryType.Error, 2, "automationmonitor")
                    End Try
                End If
            Next

            Logger.LogEvent("Sending service crashed email done.", EventLogEntryType.Information, 2, "automationmonitor")

        Catch ex As Exception
            Logger.LogEvent("Sending service crashed email failed:" & ex.ToString(), EventLogEntryType.Error, 2, "automationmonitor")
            ' Rethrowing reaches OnStart's catch, which rethrows again, so the service does not
            ' start.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' When implemented in a derived class, executes when a Start command is sent to the service by 
    ''' the Service Control Manager (SCM) or when the operating system starts (for a service that 
    ''' starts automatically). Specifies actions to take when the service starts.
    ''' 
    ''' Essentially, this allows us to do all the default service functionality that allows the 
    ''' service to have additional "nice to have" robustness, without disrupting the core functionality.
    ''' </summary>
    ''' <param name="args">Data passed by the start command.</param>
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Registered first so that failures later in startup are still logged.
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Application_UnhandledException
        AddHandler Microsoft.Win32.SystemEvents.SessionEnding, AddressOf Application_SessionEnding

        Try
            ' The temp path is used only when the key itself is missing. A missing value under an
            ' existing key yields "C:", which gives "C:\Service (-1001).log".
            Dim logDir As String = If(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", _
                                                    "LogFileLocation", "C:"), Path.GetTempPath()).ToString()
            ' A string value of "1" breaks into a debugger before any other startup work.
            If CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", _
                                "LoadDebugger", "0")) = "1" Then
                System.Diagnostics.Debugger.Break()
            End If

            Logger.SetLogFile(System.String.Concat(logDir, "\Service (", CStr(_serviceId), ").log")) ' four strings: Mono has no vararg Concat(Object x4)

            Logger.LogEnabled = True
            Logger.LogOutput("Monitor service running", "automationmonitor")

            ' load config - do this here so any sending crashed emails go to designated profiles.
            _config = New MonitorConfig()
            ' Loaded before the flag check so crash e-mails can reach the configured profiles. A
            ' load failure aborts the start.
            _config.Load()

            ' Only a string value "1" counts. A numeric registry value of 1 is not equal to the
            ' string "1".
            Dim serviceWasNotPreviouslyStopped = "1".Equals(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", REGKEY_AUTOMONRUNNING, "0"))

            ' When the flag is already set it is left at "1" and is not rewritten.
            If serviceWasNotPreviouslyStopped Then
                ' Running flag set meant service did not shut down correctly, send alert e-mail.
                Logger.LogOutput("Running flag already set, service did not shut down correctly previously", "automationmonitor")
                If _config.HasEmailProfiles Then
                    SendCrashedEmail()
                End If
            Else
                ' set the registry flag for AutomationMonitorRunning = true
                Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", REGKEY_AUTOMONRUNNING, "1")
            End If

            ' Set up and start the primary service thread.
            _serviceManagerThread = New Thread(AddressOf ServiceRobustness.ServiceRobustnessThreadProc)
            _serviceManagerThread.Name = "Main Service Thread"
            ' A background thread does not keep the process alive after the service stops.
            _serviceManagerThread.IsBackground = True
            _serviceManagerThread.Start()

            ' Start the e-mail sending threads for each profile.
            For Each profile In _config.Profiles
                If profile.HasEmailRecipients Then
                    Logger.LogOutput("Starting email thread for " & profile.ToString(), "automationmonitor_verbose")
                    ' AddressOf binds to this iteration's profile instance, so each thread reports
                    ' for its own profile.
                    Dim t As New System.Threading.Thread(AddressOf profile.SendEmailReport)
                    t.Name = "Email Thread" & profile.ToString()
                    t.IsBackground = True
                    t.Start()
                    _emailSendingThreads.Add(t)
                End If
            Next

            Logger.LogOutput("The service has been started successfully", True, "1")
        Catch ex As Exception
            Logger.LogOutput("Service Start Failed: " & ex.ToString(), "")
            ' Rethrowing makes the Service Control Manager report a failed start.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' When implemented in a derived class, executes when a Stop command is 
    ''' sent to the service by the Service Control Manager (SCM). 
    ''' Specifies actions to take when a service stops running.
    ''' 
    ''' As this is not guaranteed to be called (e.g. a shutdown), additional logic at service start is required.
    ''' </summary>
    Protected Overrides Sub OnStop()
        ' Set first so the main thread sees the stop. The threads are background threads and are
        ' not waited for.
        ServiceRobustness.ServiceStopping = True

        Logger.LogOutput("Monitor service stopping, clearing running flag", "automationmonitor")

        If _sessionIsEnding Then
            Logger.LogOutput("Exit Reason: " & _sessionEndingReason.ToString(), "automationmonitor")
        End If

        ' A failed clear is logged but not thrown. The flag then stays "1", and the next start
        ' sends the crash e-mail.
        Try
            'Clear the running flag in the registry - this way if it is not set at next startup we know a reboot or shutdown happened instead.
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", REGKEY_AUTOMONRUNNING, "0")
        Catch ex As Exception
            Logger.LogEvent("Clearing Monitor running flag failed: " & ex.ToString(), EventLogEntryType.Error, 1, "automationmonitor")
        End Try
    End Sub

#Region " Component Designer generated code "
    Private components As System.ComponentModel.IContainer

    '''UserService overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso Not (components Is Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '''The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun As ServiceBase()

        ServicesToRun = New ServiceBase() {New AutomationMonitorService()}

        ' Blocks until every service in the array has stopped.
        ServiceBase.Run(ServicesToRun)
    End Sub

    '''Required by the Component Designer
    ''' 
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'AutomationMonitorService
        '
        Me.ServiceName = "WeldaVan Automation Monitor"

    End Sub
#End Region

End Class
