Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices
Imports Microsoft.ApplicationInsights
Imports Microsoft.ApplicationInsights.Channel
Imports Microsoft.ApplicationInsights.DataContracts
Imports Microsoft.ApplicationInsights.Extensibility
Imports Microsoft.Win32
Imports System.Reflection
Imports System.Threading

Namespace Configuration
''' <summary>
''' Diagnostics class which is bindable. This can be used to Initialise the diagnostics library, setting of variables.
''' It will try to make Diagnostics easy to use and encourage correct usage of the library
''' </summary>
Public Class Diagnostics

    ''' <summary>Use this TelemetryClient instance to send telemetry. Note that the logger will be fully initialized only after InitTelemetry has been called.</summary>
    Public Shared Telemetry As New Threading.ThreadLocal(Of TelemetryClient)(Function() New TelemetryClient())

    ''' <summary>
    ''' Keyvalue pairs of static information set at initialisation time
    ''' </summary>
    Private Shared _staticInfo As ConcurrentDictionary(Of String, String) = New ConcurrentDictionary(Of String, String)()

    ''' <summary>
    ''' Set an additional property that gets logged to every telemetry message
    ''' </summary>
    Public Shared Sub SetAdditionalProperty(keyName As String, value As String)
        ' Telemetry is per thread, so this property is set only on the calling thread's client and
        ' telemetry sent from other threads does not carry it.
        If Telemetry.Value.Context.Properties.ContainsKey(keyName) Then
            Diagnostics.Telemetry.Value.Context.Properties(keyName) = value
        Else
            Telemetry.Value.Context.Properties.Add(keyName, value)
        End If
    End Sub

    ''' <summary>
    ''' DevTrackTrace() Trace the value when we're running development. 
    ''' During release, do nothing.
    ''' </summary>
    ''' <param name="message">Trace message</param>
    ''' <param name="properties">Dictionary of properties to attach to trace.</param>
    Public Shared Sub DevTrackTrace(message As String, Optional properties As IDictionary(Of String, String) = Nothing)
        ' Traces are sent only in the Development domain; in QA and Live they are dropped.
        If InstallationShared.Get365DomainEnvironment() = BraberexDomain.Development Then
            Diagnostics.Telemetry.Value.TrackTrace(message, properties)
        End If
    End Sub

    Private Shared Function GetDefaultInstrumentKey() As String
        Select Case (InstallationShared.Get365DomainEnvironment())
            Case BraberexDomain.Development
                Return "YOUR_DEV_INSTRUMENTATION_KEY"
            Case BraberexDomain.QA
                Return "YOUR_QA_INSTRUMENTATION_KEY"
            Case BraberexDomain.Live
                Return "YOUR_LIVE_INSTRUMENTATION_KEY"
            ' Any other environment value falls back to the live key.
            Case Else
                Return "YOUR_LIVE_INSTRUMENTATION_KEY"
        End Select
    End Function

    ''' <summary>
    ''' This will initialise the telemetry with the correct values for the environments for Prospect
    ''' spcompno, spcontno, email, UserID, Braberex VB Version
    ''' </summary>
    Public Shared Sub InitTelemetry(appName As String, compno As Integer, contno As Integer, email As String, profile As Integer,
                                    publisher As String, userId As String, version As String)
        InitTelemetry(GetDefaultInstrumentKey, appName, compno, contno, email, profile, publisher, userId, version)
    End Sub
    Public Shared Sub InitTelemetry(appName As String)
        ' Resolves to the four-argument overload with profileId 0 and an empty publisher, which
        ' the initializer omits; compno, contno, email, user ID and version are not recorded.
        InitTelemetry(GetDefaultInstrumentKey(), appName, 0, "")
    End Sub
    Public Shared Sub InitTelemetry(instrumentationKey As String, appName As String, compno As Integer, contno As Integer, email As String, profile As Integer,
                                    publisher As String, userId As String, version As String)
        ' TryAdd keeps the first value for a key, so a later call with a different company or user
        ' does not overwrite it. Integers are stored as their string form.
        _staticInfo.TryAdd("Compno", compno)
        _staticInfo.TryAdd("Contno", contno)
        _staticInfo.TryAdd("email", email)
        _staticInfo.TryAdd("User ID", userId)
        _staticInfo.TryAdd("CRM Version", version)
        InitTelemetry(instrumentationKey, appName, profile, publisher)
    End Sub
    Public Shared Sub InitTelemetry(appName As String, profileId As Integer, publisher As String)
        InitTelemetry(GetDefaultInstrumentKey, appName, profileId, publisher)
    End Sub

    Public Shared Sub InitTelemetry(instrumentationKey As String, appName As String, profileId As Integer, publisher As String)
        ' Memory figures are captured once here, so every event reports the values from
        ' initialisation, not from when it was sent.
        _staticInfo.TryAdd("AvailablePhysicalMemory", My.Computer.Info.AvailablePhysicalMemory)
        _staticInfo.TryAdd("AvailableVirtualMemory", My.Computer.Info.AvailableVirtualMemory)
        _staticInfo.TryAdd("OSFullName", My.Computer.Info.OSFullName)
        _staticInfo.TryAdd("OSPlatform", My.Computer.Info.OSPlatform)
        _staticInfo.TryAdd("OSVersion", My.Computer.Info.OSVersion)
        _staticInfo.TryAdd("TotalPhysicalMemory", My.Computer.Info.TotalPhysicalMemory)
        _staticInfo.TryAdd("TotalVirtualMemory", My.Computer.Info.TotalVirtualMemory)
        _staticInfo.TryAdd("Computer Name", My.Computer.Name)
        _staticInfo.TryAdd("Application.Version", My.Application.Info.Version.ToString())

        ' Like matches names starting with "WeldaVan". The key holds the full assembly name
        ' including its version, so each loaded version gets its own entry.
        For Each asm In My.Application.Info.LoadedAssemblies.Where(Function(x) x.GetName().ToString() Like "WeldaVan*")
            _staticInfo.TryAdd("Assembly:" + asm.GetName().ToString(), asm.FullName)
        Next

        For Each kvp In GetOfficeTelemetryProperties()
            _staticInfo.TryAdd("Office Application:" + kvp.Key, kvp.Value)
        Next

        ' Initializers are appended to the shared configuration and run in order, so after
        ' repeated calls later ones overwrite the ApplicationName and other values set by earlier
        ' ones.
        TelemetryConfiguration.Active.TelemetryInitializers.Add(New DiagnosticsTelemetryInitializer(appName, profileId, publisher))

        ' Set the default instrumentation key. The logger will make use of this key.
        TelemetryConfiguration.Active.InstrumentationKey = instrumentationKey
    End Sub

    ''' <summary>
    ''' Get the version numbers of the installed Office applications
    ''' </summary>
    Private Shared Function GetOfficeTelemetryProperties() As Dictionary(Of String, String)

        Dim officeCrmVersions As String() = New String() {"7.0", "8.0", "9.0", "10.0", "11.0", "12.0", "13.0", "14.0", "15.0", "16.0", "17.0", "18.0", "19.0", "20.0", "21.0"}
        Dim officeCrmApps As String() = New String() {"Word", "Excel", "Outlook"}
        Dim results As New Dictionary(Of String, String)
        Dim OfficeInstallPath As String = ""

        For Each officeApplication In officeCrmApps
            ' Stays "Not Installed" when no listed version has a matching registry key.
            results.Add(officeApplication, "Not Installed")
            ' Versions are tried newest first, and the first match wins, e.g. Word under both 15.0
            ' and 16.0 reports 16.0.
            For Each officeVersion As String In officeCrmVersions.Reverse
                ' Only the Wow6432Node view of HKEY_LOCAL_MACHINE is read.
                OfficeInstallPath = Registry.GetValue(String.Format("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Microsoft\Office\{0}\{1}\InstallRoot",
                                                                    officeVersion, officeApplication), "InstallRoot", "")
                ' Registry.GetValue returns Nothing only when the key is absent; an existing key
                ' without an InstallRoot value yields the "" default and still counts as found.
                If Not OfficeInstallPath Is Nothing Then
                    results.Item(officeApplication) = officeVersion
                    Exit For
                End If
            Next
        Next
        Return results
    End Function

    ''' <summary>
    ''' This is currently stored in the TelemetryContext.Properties() member.
    ''' </summary>
    Public Class DiagnosticsTelemetryInitializer
        Implements ITelemetryInitializer

        Private _applicationName As String
        Private _profileId As String
        Private _publisher As String

        Public Sub New(applicationName As String, profileId As Integer, publisher As String)
            _applicationName = applicationName
            _profileId = profileId
            _publisher = publisher
        End Sub

        ''' <summary>
        ''' Runs for every telemetry item sent through the active configuration.
        ''' </summary>
        Public Sub Initialize(telemetry As ITelemetry) Implements ITelemetryInitializer.Initialize
            telemetry.Context.Properties("ApplicationName") = _applicationName
            ' _profileId holds the integer as text; the comparison converts it back, so zero and
            ' negative profiles are omitted.
            If _profileId > 0 Then
                telemetry.Context.Properties("ProfileId") = _profileId
            End If

            If _publisher <> "" Then
                telemetry.Context.Properties("Publisher") = _publisher
            End If

            ' Static entries are written after the fixed properties and overwrite any with the
            ' same name.
            For Each kvp In _staticInfo
                telemetry.Context.Properties(kvp.Key) = kvp.Value
            Next

            ' Every item gets a new session id, so no two items share a session.
            telemetry.Context.Session.Id = Guid.NewGuid().ToString()
        End Sub
    End Class
End Class

Public Class LogSectionAttribute
    Inherits Attribute
    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property
    Dim _name As String
    Public ReadOnly Property HasVerboseSetting() As Boolean
        Get
            Return _hasVerboseSetting
        End Get
    End Property
    Dim _hasVerboseSetting As Boolean
    ''' <summary>
    ''' Without arguments the name is empty and HasVerboseSetting is False.
    ''' </summary>
    Public Sub New()
        Me.New("", False)
    End Sub

    Public Sub New(ByVal name As String)
        Me.New(name, False)
    End Sub

    Public Sub New(ByVal name As String, ByVal hasVerboseSetting As Boolean)
        _name = name
        _hasVerboseSetting = hasVerboseSetting
    End Sub
End Class
End Namespace
