' Gathers machine, application, assembly, Office and installation details into one shared
' dictionary and attaches them to every Application Insights telemetry item. It does this through
' an initializer registered on the active configuration, which also adds the application name,
' profile and publisher. InitTelemetry overloads that take no key use GetDefaultInstrumentKey,
' chosen by domain environment. The user-details overload adds company, contact and user entries
' and then hands on to the four-argument overload, which does the collection and registration.
' Entries are added with TryAdd, so the first value stored for a key stays and later calls do not
' overwrite it.
Option Strict On
Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading
Imports Microsoft.ApplicationInsights
Imports Microsoft.ApplicationInsights.Channel
Imports Microsoft.ApplicationInsights.DataContracts
Imports Microsoft.ApplicationInsights.Extensibility
Imports Microsoft.Win32
Imports WeldaVan.Configuration

Public Class Diagnostics

    ''' <summary>
    ''' A concurrent dictionary, so initializers running on several threads can read it while
    ''' entries are added.
    ''' </summary>
    Private Shared _staticInfo As New ConcurrentDictionary(Of String, String)

    ''' <summary>
    ''' Each thread gets its own TelemetryClient, created by the factory the first time that thread
    ''' reads Value.
    ''' </summary>
    Public Shared Telemetry As ThreadLocal(Of TelemetryClient) = New ThreadLocal(Of TelemetryClient)(Function() New TelemetryClient)

    Public Shared Sub DevTrackTrace(ByVal message As String, Optional properties As IDictionary(Of String, String) = Nothing)
        Select Case Configuration.InstallationShared.Get365DomainEnvironment
            Case Configuration.BraberexDomain.Dev
        End Select
    End Sub

    Private Shared Function GetDefaultInstrumentKey() As String
        ' Dev and Pilot each get their own key; every other environment falls to the Else branch.
        Select Case Configuration.InstallationShared.Get365DomainEnvironment
            Case Configuration.BraberexDomain.Dev
                Return "DEV_INSTRUMENTATION_KEY"
            Case Configuration.BraberexDomain.Pilot
                Return "PILOT_INSTRUMENTATION_KEY"
            Case Else
                Return "LIVE_INSTRUMENTATION_KEY"
        End Select
    End Function

    Public Shared Sub InitTelemetry(ByVal appName As String, ByVal compno As Integer, ByVal contno As Integer, ByVal email As String, ByVal profile As Integer, ByVal publisher As String, ByVal userId As String, ByVal version As String)
        InitTelemetry(GetDefaultInstrumentKey, appName, compno, contno, email, profile, publisher, userId, version)
    End Sub

    Public Shared Sub InitTelemetry(ByVal appName As String)
        ' Passing profile 0 and an empty publisher means the initializer later leaves out
        ' ProfileId and Publisher.
        InitTelemetry(GetDefaultInstrumentKey, appName, 0, "")
    End Sub

    Public Shared Sub InitTelemetry(instrumentationKey As String, ByVal appName As String, ByVal compno As Integer, ByVal contno As Integer, ByVal email As String, ByVal profile As Integer, ByVal publisher As String, ByVal userId As String, ByVal version As String)
        ' The numbers are stored as text, for example compno 12 becomes "12".
        _staticInfo.TryAdd("Compno", CStr(compno))
        _staticInfo.TryAdd("Contno", CStr(contno))
        _staticInfo.TryAdd("email", email)
        _staticInfo.TryAdd("User ID", userId)
        _staticInfo.TryAdd("CRM Version", version)
        ' Only this overload records the company, contact and user entries; the shared details are
        ' added by the overload it calls.
        InitTelemetry(instrumentationKey, appName, profile, publisher)
    End Sub

    Public Shared Sub InitTelemetry(ByVal appName As String, ByVal profileId As Integer, ByVal publisher As String)
        InitTelemetry(GetDefaultInstrumentKey, appName, profileId, publisher)
    End Sub

    Public Shared Sub InitTelemetry(instrumentationKey As String, ByVal appName As String, ByVal profileId As Integer, ByVal publisher As String)
        ' My.Computer.Info reports memory as byte counts, stored here as strings.
        _staticInfo.TryAdd("AvailablePhysicalMemory", CStr(My.Computer.Info.AvailablePhysicalMemory))
        _staticInfo.TryAdd("AvailableVirtualMemory", CStr(My.Computer.Info.AvailableVirtualMemory))
        _staticInfo.TryAdd("OSFullName", My.Computer.Info.OSFullName)
        _staticInfo.TryAdd("OSPlatform", My.Computer.Info.OSPlatform)
        _staticInfo.TryAdd("OSVersion", My.Computer.Info.OSVersion)
        _staticInfo.TryAdd("TotalPhysicalMemory", CStr(My.Computer.Info.TotalPhysicalMemory))
        _staticInfo.TryAdd("TotalVirtualMemory", CStr(My.Computer.Info.TotalVirtualMemory))
        _staticInfo.TryAdd("Computer Name", My.Computer.Name)
        _staticInfo.TryAdd("Application.Version", My.Application.Info.Version.ToString)
        'Save the Dynamic Link Library information
        For Each lo_assembly In My.Application.Info.LoadedAssemblies.Where(Function(x) x.GetName().ToString Like "WeldaVan*")
            _staticInfo.TryAdd("Assembly:" & lo_assembly.GetName.ToString, lo_assembly.FullName)
        Next

        'Save the version of MS office that is installed
        For Each lo_kvp As KeyValuePair(Of String, String) In GetOfficeTelemetryProperties()
            ' Each program's result is stored under a prefixed key, for example "Office
            ' Application:Excel".
            _staticInfo.TryAdd("Office Application:" & lo_kvp.Key, lo_kvp.Value)
        Next

        'Get information about the current assembly
        _staticInfo.TryAdd("EntryAssemblyVersion", FileVersionInfo.GetVersionInfo(Assembly.GetEntryAssembly.Location).FileVersion)
        _staticInfo.TryAdd("EntryAssembly", Assembly.GetEntryAssembly.FullName)

        'Get information about the automation manager
        Try
            ' A missing file throws here, and the Catch stores the error text so the rest of setup
            ' still runs.
            Dim fileInfo = FileVersionInfo.GetVersionInfo(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "WeldaVan Shared\Automation\Manager\Integration.exe"))
            Dim AutoVersionString = fileInfo.FileVersion.ToString()
            _staticInfo.TryAdd("AutomationManagerVersion", AutoVersionString)
        Catch ex As Exception
            _staticInfo.TryAdd("AutomationManagerVersion", "Error: " & ex.Message)
        End Try

        'Get info about the version of the 365 CRM
        Try
            ' GetValue returns "Unknown" when the key exists without DisplayVersion; when the key
            ' is absent it returns Nothing, ToString throws, and the Catch records the error.
            Dim installerVersion = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WOW6432Node\Microsoft\Windows\CurrentVersion\Uninstall\{5884A665-B68B-45E0-BCF4-43CC6FFF1919}", "DisplayVersion", "Unknown")
            Dim InstallerVersionString = installerVersion.ToString()
            _staticInfo.TryAdd("InstallerVersion", InstallerVersionString)
        Catch ex As Exception
            _staticInfo.TryAdd("InstallerVersion", "Error: " & ex.Message)
        End Try

        ' The initializer runs for each telemetry item that goes through the active configuration;
        ' the instrumentation key is assigned after it is registered.
        TelemetryConfiguration.Active.TelemetryInitializers.Add(New DiagnosticsTelemetryInitializer(appName, profileId, publisher))
        TelemetryConfiguration.Active.InstrumentationKey = instrumentationKey
    End Sub

    Public Class DiagnosticsTelemetryInitializer
        Implements ITelemetryInitializer

        Private _applicationName As String
        Private _profileId As String
        Private _publisher As String

        Public Sub New(ByVal applicationName As String, ByVal profileId As Integer, ByVal publisher As String)
            _applicationName = applicationName
            ' The profile id is kept as text and parsed back in Initialize.
            _profileId = CStr(profileId)
            _publisher = publisher
        End Sub

        Public Sub Initialize(telemetry As ITelemetry) Implements ITelemetryInitializer.Initialize
            telemetry.Context.Properties("ApplicationName") = _applicationName
            ' A profile of 0 or less is left out; a profile of 5 is added as "5".
            If CDbl(_profileId) > 0 Then
                telemetry.Context.Properties("ProfileId") = _profileId
            End If
            ' An empty publisher is left out.
            If _publisher <> "" Then
                telemetry.Context.Properties("Publisher") = _publisher
            End If

            ' The static entries are copied onto every item after the named properties.
            For Each kvp As KeyValuePair(Of String, String) In _staticInfo
                telemetry.Context.Properties(kvp.Key) = kvp.Value
            Next

            ' Each telemetry item gets a new GUID as its session id, so no two items share one.
            telemetry.Context.Session.Id = Guid.NewGuid.ToString
        End Sub
    End Class

    Private Shared Function GetOfficeTelemetryProperties() As Dictionary(Of String, String)
        ' The list is checked in reverse, so the highest version found wins; if Word has both 15.0
        ' and 16.0 keys, the result is "16.0".
        Dim lr_version = New String() {"7.0", "8.0", "9.0", "10.0", "11.0", "12.0", "13.0", "14.0", "15.0", "16.0", "17.0", "18.0", "19.0", "20.0", "21.0"}
        Dim lr_program = New String() {"Word", "Excel", "Outlook"}
        Dim lo_telemetryInfo As New Dictionary(Of String, String)

        Dim Debugharness As String = ""
        For Each program As String In lr_program
            ' "Not Installed" remains the value when no version key is found for the program.
            lo_telemetryInfo.Add(program, "Not Installed")
            'Access the registry entry to get the version of office installed
            For Each version In lr_version.Reverse
                Debugharness = CStr(Registry.GetValue(String.Format("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Microsoft\Office\{0}\{1}\InstallRoot", version, program), "InstallRoot", ""))
                ' GetValue returns Nothing only when the key is absent; a key without an
                ' InstallRoot value returns "", which still counts as installed.
                If Debugharness IsNot Nothing Then
                    lo_telemetryInfo(program) = version
                    Exit For
                End If
            Next
        Next

        Return lo_telemetryInfo

    End Function

End Class
