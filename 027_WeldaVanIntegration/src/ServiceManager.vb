' Installs, configures, starts, stops and queries Windows services for numbered schedules and for
' one monitor service, using InstallUtil, sc.exe, ServiceController and direct edits under the
' Services registry key. A schedule service has two possible names, a legacy one holding only the
' schedule id and a newer one holding profile and schedule id, and most lookups try the legacy
' name first. InstallScheduleService saves the service name and profile to the VB settings store
' before calling SetServiceUserLogin, which reads them back, so that order must hold. After
' installing, it appends -sid, -profile and -publisher arguments to ImagePath and leaves the
' service disabled. StartScheduleService and StopScheduleService flip the registry Start value
' before acting, and GetScheduleIdFromServiceName later parses those ImagePath arguments back out.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports WeldaVan

Public Class ServiceManager
    Inherits BaseObject
#Region "Constants"
    ''' <summary>
    ''' Section name passed to the logger for every installer and sc.exe output this class writes.
    ''' </summary>
    Private Const LOG_SECTION As String = "servicemanager"
    Public Const SCHEDULE_SERVICE_PREFIX As String = "WeldaVan Automation"
    ''' <summary>
    ''' Both schedule name forms begin with this text, which is what GetScheduleServiceNames filters
    ''' on; the monitor name lacks the " - (" part, so it is never listed as a schedule.
    ''' </summary>
    Private Const SCHEDULE_SERVICE_FULLPREFIX As String = SCHEDULE_SERVICE_PREFIX & " - ("
    Public Const SCHEDULE_SERVICE_MONITOR_NAME As String = SCHEDULE_SERVICE_PREFIX & " Monitor"

    Public Const REGKEY_SERVICE_SETTINGS As String = "HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration"
    Private Const EXENAME_AUTOMATION_MONITOR As String = "AutomationMonitor.exe"
    Private Const EXENAME_AUTOMATION_SERVICE As String = "ZalbeZa.exe"

    Private Const SERVICESKEY As String = "HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services"
#End Region

#Region "Constructors"
    Public Sub New()
        MyClass.New(App.SharedInstance)
    End Sub

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' The App Paths default value for the service exe wins; the ServiceLocation setting is only
    ''' the default passed in for when that value is missing. VB's = treats Nothing as equal to "",
    ''' so both an empty and a Nothing result raise InvalidOperationException.
    ''' </summary>
    Private Function GetZalbeZaExeLocation() As String
        Dim as_psintLocation As String = Registry.GetValue(REGKEY_SERVICE_SETTINGS, "ServiceLocation", "")
        Dim as_location As String = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\" & EXENAME_AUTOMATION_SERVICE, Nothing, as_psintLocation)

        If as_location = "" Then
            Throw New InvalidOperationException("ZalbeZa Location has not been set.  Please configure this first and try again")
        End If

        Return as_location
    End Function

    ''' <summary>
    ''' Unlike the schedule exe lookup, there is no settings fallback here: the monitor exe must be
    ''' registered under App Paths.
    ''' </summary>
    Private Function GetPsMonitorServiceExeLocation() As String
        Dim as_servicelocation As String = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\" & EXENAME_AUTOMATION_MONITOR, Nothing, "")

        If as_servicelocation = "" Then
            Throw New InvalidOperationException("Automation Monitor Service Location has not been set.  Please configure this first and try again")
        End If

        Return as_servicelocation
    End Function

    ''' <summary>
    ''' A registry override is used when present; otherwise the path is built from windir to the
    ''' .NET Framework 4 InstallUtil.exe.
    ''' </summary>
    Private Shared Function GetInstallUtilLocation() As String
        Dim as_location As String = Registry.GetValue(REGKEY_SERVICE_SETTINGS, "InstallUtilLocation-v4", "")

        If as_location = "" Then
            as_location = Environment.GetEnvironmentVariable("windir") & "\Microsoft.NET\Framework\v4.0.30319\InstallUtil.exe"
        End If

        Return as_location
    End Function
#End Region

#Region "Service Commands"
    'Installing, Updating, Creating
    Public Sub InstallScheduleService(ai_scheduleId As Integer, ai_profileId As Integer, Optional ab_uninstall As Boolean = False)
        ' Installs with no explicit account and the profile-based service name.
        InstallScheduleService(ai_scheduleId, ai_profileId, ab_uninstall, "", "", False)
    End Sub

    ''' <summary>
    ''' Runs InstallUtil (or InstallUtil /u) on the schedule exe. On install it then sets the logon
    ''' account, rewrites ImagePath with schedule arguments and disables the service. With legacy
    ''' True, only the name saved to settings changes; ImagePath patching still tries both names.
    ''' </summary>
    Public Sub InstallScheduleService(ai_scheduleId As Integer, ai_profileId As Integer, Optional ab_uninstall As Boolean = False, Optional as_username As String = "", Optional as_password As String = "", Optional legacy As Boolean = False)
        Dim as_insutilLoc As String = GetInstallUtilLocation()
        Dim as_servicelocation As String = GetZalbeZaExeLocation()
        Dim install_proc As Process = New Process
        Dim as_proc As String
        Dim as_output As String
        Dim as_serviceName As String = If(legacy, GetLegacyScheduleServiceName(ai_scheduleId), GetScheduleServiceName(ai_scheduleId, ai_profileId))

        If ab_uninstall Then
            as_proc = "/u "
        Else
            as_proc = ""
        End If

        ' These values go to the per-user VB settings store; SetServiceUserLogin reads ServiceName
        ' and ProfileName back from there, so they must be saved first. ProfileName holds the
        ' numeric profile id.
        SaveSetting("PS Integration", "Install", "ScheduleId", ai_scheduleId)
        SaveSetting("PS Integration", "Install", "ProfileName", ai_profileId)
        SaveSetting("PS Integration", "Install", "ServiceName", as_serviceName)

        ' Records the profile per schedule in a subkey named by the schedule id, e.g.
        ' ...\Integration\107 gets Profile = 1.
        Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration\" & ai_scheduleId, "Profile", ai_profileId)

        install_proc.StartInfo.UseShellExecute = False
        install_proc.StartInfo.RedirectStandardOutput = True
        install_proc.StartInfo.FileName = as_insutilLoc
        install_proc.StartInfo.Arguments = as_proc & """" & as_servicelocation & """"
        install_proc.Start()
        ' Output is read to the end before WaitForExit so the child never blocks on a full
        ' redirected output buffer.
        as_output = install_proc.StandardOutput.ReadToEnd()
        install_proc.WaitForExit()
        GetLogger().WriteLine("Install Schedule Service: " & vbNewLine & as_output, LOG_SECTION)
        install_proc.WaitForExit()
        install_proc.Dispose()

        ' InstallUtil reports a failed install with a rollback, so "Rollback" in its output is
        ' treated as failure. The output has already been logged and the process disposed when
        ' this throws.
        If as_output.Contains("Rollback") Then
            Throw New ApplicationException("The service installer failed: " & vbNewLine & as_output)
        End If

        If Not ab_uninstall Then
            ' Runs only when as_username is non-blank; on sc.exe failure it uninstalls the service
            ' and throws, so nothing below runs.
            SetServiceUserLogin(ai_scheduleId, as_username, as_password)

            ' The profile-based name uses the given profile. When that service has no ImagePath,
            ' the legacy name is tried instead.
            Dim scheduleKey = "HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\" & GetScheduleServiceName(ai_scheduleId, ai_profileId)
            Dim ps_Location As String = Registry.GetValue(scheduleKey, "ImagePath", "")

            If ps_Location = "" Then
                Dim legacyScheduleKey = "HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\" & GetLegacyScheduleServiceName(ai_scheduleId)
                Dim psLegacyLocation As String = Registry.GetValue(legacyScheduleKey, "ImagePath", "")

                ' The legacy key is adopted only when its ImagePath is still bare, ending in a
                ' quote; otherwise scheduleKey stays profile-based and ps_Location stays as read.
                If (Not (psLegacyLocation Is Nothing)) AndAlso psLegacyLocation.EndsWith("""") Then
                    'service uses legacy name
                    scheduleKey = legacyScheduleKey
                    ps_Location = psLegacyLocation
                End If
            End If

            ' Arguments are only appended while ImagePath still ends with the closing quote of the
            ' bare exe path, so they are never added twice. "...\ZalbeZa.exe" becomes
            ' "...\ZalbeZa.exe" -sid 107 -profile 1 -publisher P.
            If (Not (ps_Location Is Nothing)) AndAlso ps_Location.EndsWith("""") Then
                ps_Location &= " -sid " & ai_scheduleId
                ps_Location &= " -profile " & ai_profileId
                ps_Location &= " -publisher " & AppObject.GetPublisher()
            End If

            ' All four values are written as strings; GetProfileIdFromServiceName later reads "CRM
            ' Profile" back and converts it with CInt.
            Registry.SetValue(scheduleKey, "ImagePath", ps_Location, RegistryValueKind.String)
            Registry.SetValue(scheduleKey, "CRM Profile", ai_profileId, RegistryValueKind.String)
            Registry.SetValue(scheduleKey, "CRM Schedule ID", ai_scheduleId, RegistryValueKind.String)
            Registry.SetValue(scheduleKey, "CRM Publisher", AppObject.GetPublisher(), RegistryValueKind.String)

            ' Leaves the new service disabled (Start 4) so it cannot run until
            ' StartScheduleService sets it back to manual. Called without a profile, so the
            ' non-legacy key is the one named with the application's current profile.
            DisableScheduleService(ai_scheduleId)
        End If
    End Sub

    ''' <summary>
    ''' Sets the service's logon account with "sc config &lt;name&gt; obj= &lt;user&gt; password=
    ''' &lt;pass&gt;"; sc.exe requires the space after each "=". Blank usernames skip the call
    ''' entirely.
    ''' </summary>
    Private Sub SetServiceUserLogin(ai_scheduleId As Integer, as_username As String, as_password As String)
        If Not String.IsNullOrWhiteSpace(as_username) Then
            ' A name without a domain part gets ".\", which sc.exe reads as a local machine
            ' account, e.g. "svc" becomes ".\svc".
            If as_username.IndexOf("\") < 0 Then
                as_username = ".\" & as_username
            End If

            Dim update_proc As Process = New Process
            update_proc.StartInfo.UseShellExecute = False
            update_proc.StartInfo.RedirectStandardOutput = True
            update_proc.StartInfo.FileName = "sc.exe"
            ' The service name comes from the settings InstallScheduleService saved just before,
            ' and each value is escaped by QuoteArgument so spaces and quotes survive.
            update_proc.StartInfo.Arguments = "config " & QuoteArgument(GetSetting("PS Integration", "Install", "ServiceName")) & " obj= " & QuoteArgument(as_username) & " password= " & QuoteArgument(as_password)
            update_proc.Start()
            update_proc.WaitForExit()

            Dim as_output As String = update_proc.StandardOutput.ReadToEnd
            GetLogger().WriteLine("Update service user for Service: " & vbNewLine & as_output, LOG_SECTION)
            update_proc.WaitForExit()
            update_proc.Dispose()

            ' sc.exe prints "FAILED" on error. The uninstall call passes ab_uninstall True, which
            ' skips this method, so the cleanup cannot loop back here.
            If as_output.Contains("FAILED") Then
                InstallScheduleService(ai_scheduleId, CInt(GetSetting("PS Integration", "Install", "ProfileName")), True) 'Remove the service registration
                Throw New ApplicationException("The service user could not be set. " & vbNewLine & as_output)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Quotes one command-line argument by the standard Windows rules: backslashes are literal
    ''' except before a quote, where they are doubled and the quote gets one more. Nothing becomes
    ''' "".
    ''' </summary>
    Private Shared Function QuoteArgument(as_value As String) As String
        If as_value Is Nothing Then
            as_value = ""
        End If

        Dim sb As New Text.StringBuilder("""")
        Dim ai_backslashes As Integer = 0

        ' Backslashes are only counted here; how many to write depends on what follows them.
        For Each c As Char In as_value
            If c = "\"c Then
                ai_backslashes += 1
                Continue For
            End If

            If c = """"c Then
                ' Example: a\"b has one backslash before the quote, so 1*2+1 = 3 are written,
                ' giving "a\\\"b".
                sb.Append("\"c, ai_backslashes * 2 + 1)
            Else
                sb.Append("\"c, ai_backslashes)
            End If

            sb.Append(c)
            ai_backslashes = 0
        Next

        ' Trailing backslashes precede the closing quote, so they are doubled: C:\dir\ becomes
        ' "C:\dir\\".
        sb.Append("\"c, ai_backslashes * 2)
        sb.Append(""""c)

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Same InstallUtil run as for schedules but on the monitor exe, with no settings saved, no
    ''' rollback check and no registry changes afterwards; failures only show in the log.
    ''' </summary>
    Public Sub InstallMonitorService(Optional ab_uninstall As Boolean = False)
        Dim as_insutilLoc As String = GetInstallUtilLocation()
        Dim as_servicelocation As String = GetPsMonitorServiceExeLocation()
        Dim install_proc As Process = New Process
        Dim as_proc As String
        Dim as_output As String

        If ab_uninstall Then
            as_proc = "/u "
        Else
            as_proc = ""
        End If

        install_proc.StartInfo.UseShellExecute = False
        install_proc.StartInfo.RedirectStandardOutput = True
        install_proc.StartInfo.FileName = as_insutilLoc
        install_proc.StartInfo.Arguments = as_proc & """" & as_servicelocation & """"
        install_proc.Start()
        as_output = install_proc.StandardOutput.ReadToEnd()
        install_proc.WaitForExit()
        GetLogger().WriteLine("Install Monitor Service: " & vbNewLine & as_output, LOG_SECTION)
        install_proc.WaitForExit()
        install_proc.Dispose()
    End Sub

    'Starting, Stopping, Enable, Disabling
    Public Function GetScheduleServiceName(ai_scheduleId As Integer) As String
        ' Uses the application's current profile for the name.
        Return GetScheduleServiceName(ai_scheduleId, AppObject.GetProfile())
    End Function

    ''' <summary>
    ''' The profile is placed in the name as given.
    ''' </summary>
    Public Function GetScheduleServiceName(ai_scheduleId As Integer, as_profileName As String) As String
        ' For profile "1" and schedule 107 this gives "WeldaVan Automation - (1:107)". The legacy
        ' form has no profile and gives "WeldaVan Automation - (107)".
        Return SCHEDULE_SERVICE_FULLPREFIX & as_profileName & ":" & ai_scheduleId & ")"
    End Function

    Public Function GetLegacyScheduleServiceName(ai_scheduleId As Integer) As String
        Return SCHEDULE_SERVICE_FULLPREFIX & ai_scheduleId & ")"
    End Function

    ''' <summary>
    ''' A service with Start 4 cannot be started, so it is set back to manual (Start 3) before Start
    ''' is called.
    ''' </summary>
    Public Sub StartScheduleService(ai_scheduleid As Integer, Optional ao_timeToWait As TimeSpan = Nothing)
        Using sc As ServiceProcess.ServiceController = GetScheduleServiceController(ai_scheduleid)
            EnableScheduleService(ai_scheduleid)
            sc.Start()

            ' The default of a TimeSpan parameter is TimeSpan.Zero, so an omitted or zero wait
            ' returns right after Start; otherwise WaitForStatus throws a timeout exception if
            ' Running is not reached in time.
            If ao_timeToWait <> Nothing Then
                sc.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, ao_timeToWait)
            End If
        End Using
    End Sub

    Public Sub StopScheduleService(ai_scheduleId As Integer, Optional ao_timeToWait As TimeSpan = Nothing)
        Using sc As ServiceProcess.ServiceController = GetScheduleServiceController(ai_scheduleId)
            ' Disabling first keeps the stopped service from being started again until
            ' StartScheduleService re-enables it.
            DisableScheduleService(ai_scheduleId)
            sc.Stop()

            If ao_timeToWait <> Nothing Then
                sc.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped, ao_timeToWait)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Unlike the schedule methods, the monitor's Start value is never changed.
    ''' </summary>
    Public Sub StartMonitorService(Optional ao_timeToWait As TimeSpan = Nothing)
        Using sc As ServiceProcess.ServiceController = GetMonitorServiceController()
            sc.Start()

            If ao_timeToWait <> Nothing Then
                sc.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, ao_timeToWait)
            End If
        End Using
    End Sub

    Public Sub StopMonitorService(Optional ao_timeToWait As TimeSpan = Nothing)
        Using sc As ServiceProcess.ServiceController = GetMonitorServiceController()
            sc.Stop()

            If ao_timeToWait <> Nothing Then
                sc.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped, ao_timeToWait)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The legacy name is kept only if a service with exactly that name exists; otherwise the
    ''' profile-based name for the current profile is used. The returned controller is not checked
    ''' against installed services.
    ''' </summary>
    Public Function GetScheduleServiceController(ai_scheduleId As Integer) As ServiceProcess.ServiceController
        Dim as_serviceName As String = Me.GetLegacyScheduleServiceName(ai_scheduleId)

        ' GetServices lists every installed service on each call.
        If Not Array.Exists(ServiceProcess.ServiceController.GetServices(), Function(s) s.ServiceName = as_serviceName) Then
            as_serviceName = GetScheduleServiceName(ai_scheduleId)
        End If

        Return New ServiceProcess.ServiceController(as_serviceName)
    End Function

    ''' <summary>
    ''' Same lookup as above but with the caller's profile in the fallback name.
    ''' </summary>
    Public Function GetScheduleServiceController(ai_scheduleId As Integer, ai_profileId As String) As ServiceProcess.ServiceController
        Dim as_serviceName As String = Me.GetLegacyScheduleServiceName(ai_scheduleId)

        If Not Array.Exists(ServiceProcess.ServiceController.GetServices(), Function(s) s.ServiceName = as_serviceName) Then
            as_serviceName = GetScheduleServiceName(ai_scheduleId, ai_profileId)
        End If

        Return New ServiceProcess.ServiceController(as_serviceName)
    End Function

    ''' <summary>
    ''' Returns Nothing rather than throwing when the service cannot be resolved, so callers must
    ''' allow for a Nothing controller.
    ''' </summary>
    Public Function GetMonitorServiceController() As ServiceProcess.ServiceController
        Try
            Dim l_serviceController = New ServiceProcess.ServiceController(SCHEDULE_SERVICE_MONITOR_NAME)

            If l_serviceController.ServiceName <> "" Then
                Return l_serviceController
            End If

            Return Nothing
        Catch ex As InvalidOperationException
            Return Nothing
        Catch ex As NotImplementedException
            ' No service control manager here (Mono's ServiceController): no monitor service is found.
            Return Nothing
        End Try
    End Function

    'Dealing with the service from within the service
    Public Function IsScheduleServiceInstalledOnMachine(ai_scheduleId As Integer) As Boolean
        ' Any exception, from the controller lookup or from reading ServiceName, counts as not
        ' installed.
        Try
            Using l_scheduleService As ServiceProcess.ServiceController = GetScheduleServiceController(ai_scheduleId)
                Return l_scheduleService.ServiceName <> ""
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function IsScheduleServiceRunningOnMachine(ai_scheduleId As Integer) As Boolean
        Try
            ' Status asks the service control manager; any failure, including a missing service,
            ' yields False.
            Using l_scheduleService As ServiceProcess.ServiceController = GetScheduleServiceController(ai_scheduleId)
                Return l_scheduleService.Status = ServiceProcess.ServiceControllerStatus.Running
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function IsMonitorServiceInstalledOnMachine() As Boolean
        Try
            ' When the monitor controller is Nothing, Using skips disposal but the member access
            ' throws, which the Catch turns into False.
            Using l_monitorService = GetMonitorServiceController()
                Return l_monitorService.ServiceName <> ""
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function IsMonitorServiceRunningOnMachine() As Boolean
        Try
            Using l_monitorService = GetMonitorServiceController()
                Return l_monitorService.Status = ServiceProcess.ServiceControllerStatus.Running
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    'Registry Entries - for a quirk where a reset requires that you enable the service when the machine power off/on in its service properties
    Public Sub EnableScheduleService(ai_scheduleId As Integer, Optional ai_profileId As String = Nothing)
        ' The legacy key is chosen whenever its Start value exists; only otherwise is the
        ' profile-based key written, using the given profile or, when it is Nothing, the current
        ' one.
        Dim l_scheduleServiceWithoutProfile As Object = Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\" & GetLegacyScheduleServiceName(ai_scheduleId), "Start", Nothing)
        If Not l_scheduleServiceWithoutProfile Is Nothing Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\" & GetLegacyScheduleServiceName(ai_scheduleId), "Start", "3", RegistryValueKind.DWord)
        Else
            If Not ai_profileId Is Nothing Then
                Registry.SetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\" & GetScheduleServiceName(ai_scheduleId, ai_profileId), "Start", "3", RegistryValueKind.DWord)
            Else
                Registry.SetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\" & GetScheduleServiceName(ai_scheduleId), "Start", "3", RegistryValueKind.DWord)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of EnableScheduleService with the same key choice, writing Start 4.
    ''' </summary>
    Public Sub DisableScheduleService(ai_scheduleId As Integer, Optional ai_profileId As String = Nothing)
        Dim l_scheduleServiceWithoutProfile As Object = Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\" & GetLegacyScheduleServiceName(ai_scheduleId), "Start", Nothing)
        If Not l_scheduleServiceWithoutProfile Is Nothing Then
            Registry.SetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\" & GetLegacyScheduleServiceName(ai_scheduleId), "Start", "4", RegistryValueKind.DWord)
        Else
            If Not ai_profileId Is Nothing Then
                Registry.SetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\" & GetScheduleServiceName(ai_scheduleId, ai_profileId), "Start", "4", RegistryValueKind.DWord)
            Else
                Registry.SetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\" & GetScheduleServiceName(ai_scheduleId), "Start", "4", RegistryValueKind.DWord)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks only the legacy name; the two-argument overload checks the profile-based name.
    ''' </summary>
    Public Function IsScheduleMarkedForDeletion(ai_scheduleId As Integer)
        Return IsServiceMarkedForDeletion(GetLegacyScheduleServiceName(ai_scheduleId))
    End Function

    Public Function IsScheduleMarkedForDeletion(ai_scheduleId As Integer, ai_profileId As Integer) As Boolean
        Return IsServiceMarkedForDeletion(GetScheduleServiceName(ai_scheduleId, ai_profileId))
    End Function

    Public Function IsMonitorMarkedForDeletion() As Boolean
        Return IsServiceMarkedForDeletion(SCHEDULE_SERVICE_MONITOR_NAME)
    End Function

    Public Function IsServiceMarkedForDeletion(as_serviceName As String) As Boolean
        ' A missing DeleteFlag defaults to "0", so only an explicit 1 counts as pending deletion.
        Dim as_Deleted As String = Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\" & as_serviceName, "DeleteFlag", "0")

        If as_Deleted = "1" Then
            Return True
        End If

        Return False
    End Function
#End Region

#Region "Service Helper Methods"
    Public Function GetScheduleServiceNames() As String()
        ' OpenSubKey takes a path relative to the hive, so the "HKEY_LOCAL_MACHINE\" prefix is
        ' stripped off.
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey(SERVICESKEY.Replace("HKEY_LOCAL_MACHINE\", ""))
        Dim s_out = key.GetSubKeyNames()

        ' Keys without an ImagePath are skipped, so leftover keys that hold only values written by
        ' this class are not listed.
        s_out = Array.FindAll(s_out, Function(x) x.StartsWith(SCHEDULE_SERVICE_FULLPREFIX) AndAlso HasImagePath(key, x))
        key.Close()

        Return s_out
    End Function

    ''' <summary>
    ''' Same filter as GetScheduleServiceNames, but with a prefix chosen by the caller.
    ''' </summary>
    Public Function GetLegacyServiceNames(as_servicePrefix As String) As String()
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey(SERVICESKEY.Replace("HKEY_LOCAL_MACHINE\", ""))
        Dim s_out = key.GetSubKeyNames()

        s_out = Array.FindAll(s_out, Function(x) x.StartsWith(as_servicePrefix) AndAlso HasImagePath(key, x))
        key.Close()

        Return s_out
    End Function

    ''' <summary>
    ''' Opens a subkey named by GetSubKeyNames on the same parent and reports whether it has an
    ''' ImagePath value.
    ''' </summary>
    Private Shared Function HasImagePath(ao_parent As RegistryKey, as_name As String) As Boolean
        Using l_key As RegistryKey = ao_parent.OpenSubKey(as_name)
            Return l_key.GetValue("ImagePath") IsNot Nothing
        End Using
    End Function

    ''' <summary>
    ''' One controller per listed name, in registry order; the caller owns and should dispose each
    ''' of them.
    ''' </summary>
    Public Function GetScheduleServiceControllers() As IEnumerable(Of ServiceProcess.ServiceController)
        Dim to_listit = New List(Of ServiceProcess.ServiceController)
        Dim as_allServices() As String = GetScheduleServiceNames()

        For Each as_scheduleName In as_allServices
            to_listit.Add(New ServiceProcess.ServiceController(as_scheduleName))
        Next

        Return to_listit
    End Function


    Public Function GetScheduleIdFromServiceName(as_serviceName As String) As Integer
        'Service paths are something like this:
        '"C:\Program Files (x86)\WeldaVan\Integration\ZalbeZa.exe" -sid 107 -profile 1
        Dim as_path As String = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\" & as_serviceName, "ImagePath", "")
        ' Splitting on the closing quote plus " -sid " isolates the argument text: "…exe" -sid 107
        ' -profile 1 gives "107 -profile 1" as the second part.
        Dim as_split() As String = Split(as_path, """ -sid ")
        If as_split.Length < 2 Then
            Return -1
        End If
        Dim ai_scheduleId As String = as_split(1)
        ' Cutting at the next " -" leaves "107"; without a following switch the whole remainder is
        ' used.
        Dim as_sids() As String = Split(ai_scheduleId, " -")
        Dim as_sid As String = Trim(as_sids(0))

        ' Returns -1 when there is no -sid marker or the text after it is not numeric.
        If IsNumeric(as_sid) Then
            Return CInt(as_sid)
        End If

        Return -1
    End Function

    Public Function GetProfileIdFromServiceName(as_serviceName As String) As Integer
        ' Reads the "CRM Profile" value that InstallScheduleService writes; -1 when the value is
        ' missing.
        Return CInt(Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\" & as_serviceName, "CRM Profile", -1))
    End Function
#End Region

#Region "Overrides"
    ''' <summary>
    ''' Supplies Nothing as the base class's internal object.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function
#End Region
End Class
