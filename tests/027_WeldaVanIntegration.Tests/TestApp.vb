' The tests share the registered test plug-in, its schedules and a window: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Schedules run in the Automation Manager's or the automation service's process (009, 004), whose
''' telemetry names the process's entry assembly. The tests play that process: the test assembly is an
''' exe, executed once in the test domain, which makes it the domain's entry assembly.
''' </summary>
Public Module AutomationHost
    Private _started As Boolean

    Public Sub Main()
    End Sub

    Public Sub EnsureStarted()
        SyncLock GetType(AutomationHost)
            If _started Then Return
            ' A Windows process always has its own TEMP (an import spools its blocks under it); Mono's has none.
            If Environment.GetEnvironmentVariable("TEMP") Is Nothing Then Environment.SetEnvironmentVariable("TEMP", IO.Path.Combine(IO.Path.GetTempPath(), "weldavan-automation-" & Process.GetCurrentProcess().Id))
            If Reflection.Assembly.GetEntryAssembly() Is Nothing Then AppDomain.CurrentDomain.ExecuteAssembly(GetType(AutomationHost).Assembly.Location)
            _started = True
        End SyncLock
    End Sub
End Module

''' <summary>
''' The shared App logged in to profile 1 as dba through the version-specific API as the automation host logs in
''' (the profile service played as in 006's tests), with the ids of the tests' own registered add-in (016's tests'
''' ApiLogin): the add-in register check stays in force.
''' </summary>
Public Module TestApp
    Private _initialised As Boolean

    Public Function Create() As App
        AutomationHost.EnsureStarted()
        ProfileService.EnsureStarted()
        Dim app As App = App.SharedInstance
        app.SetProfile("1")
        app.SetUserID("dba")
        app.SetPassword("sql")
        app.SetDeveloperID(ApiLogin.DeveloperId())
        app.SetApplicationID(ApiLogin.AppId())
        SyncLock GetType(TestApp)
            If Not _initialised Then
                Dim rc As Integer = app.Initialise()
                If rc <> 1 Then Throw New InvalidOperationException("Initialise returned " & rc & ": " & If(app.GetLastException()?.ToString(), ""))
                _initialised = True
            End If
        End SyncLock
        Return app
    End Function
End Module
