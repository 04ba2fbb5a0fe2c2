' Manages database connection profiles for a Windows service: it fetches contact and profile data
' from a remote management web service, caches it as XML on disk, and regenerates a stunnel
' configuration so that each database service gets a local TLS tunnel endpoint. Callers ask for
' contact profiles or connection strings. Those calls go through CreateProfileClient, which
' decides per call whether a configured system proxy is needed. Fetched contacts are saved to
' disk, and then UpdateStunnelConfig rebuilds the tunnel file. It keeps the services already
' present in that file, adds the ones the profiles report, assigns loopback ports and asks stunnel
' to reload. Insider feature flags are fetched the same way and cached encrypted so they are still
' available offline.
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Security.AccessControl
Imports System.Security
Imports System.Security.Cryptography
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceProcess
Imports System.Text
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports Newtonsoft.Json

''' <summary>
''' The host keeps one instance and lets calls run concurrently, so the instance field
''' _currentlySupportElevating and all shared fields are seen by every caller at once;
''' _profileWriteLock serializes the read-modify-write of the profile file.
''' </summary>
<WcfErrorHandler(GetType(WcfErrorHandler))>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple)>
Public Class ProfileHandler
    Implements IProfileHandler

    Const HOST_DB_1 As String = "connect1"
    Const HOST_DB_2 As String = "connect2"
    ''' <summary>
    ''' Hosts used only for the FTPDATA and FTPCONTROL sections, which are written only while the
    ''' FTP wrapper process is running.
    ''' </summary>
    Const HOST_FTP_1 As String = "haftpproxy1"
    Const HOST_FTP_2 As String = "haftpproxy2"
    Const SNI_DOMAIN As String = "secureproxy"
    ''' <summary>
    ''' Appended to the BaseDataPath registry value, or to %LOCALAPPDATA% when that value is absent,
    ''' before environment variables are expanded.
    ''' </summary>
    Const PROFILES_XML_LOCATION As String = "\WeldaVan\WeldaVan CRM 7\Profiles\Profiles.xml"
    Const SYSTEM_DATA_LOCATION As String = "\WeldaVan\WeldaVan CRM 7\System Data"
    Const PROFILES_DEFAULT_LOCATION As String = "%LOCALAPPDATA%"
    ''' <summary>
    ''' Upper bound of the port scan: FreeTcpPort searches from the given port up to
    ''' STUNNEL_STARTPORT + 999, which is 42999.
    ''' </summary>
    Const STUNNEL_STARTPORT As Integer = 42000

    Public Event InstallPluginsTriggered As EventHandler
    ''' <summary>
    ''' Captured once, before this class ever replaces WebRequest.DefaultWebProxy, so
    ''' CreateProfileClient can restore the original before it probes for direct access.
    ''' </summary>
    Private Shared _defaultWebProxy As IWebProxy
    Private Shared _stunnelLocation As String
    ''' <summary>
    ''' Set once the 10-second direct-access probe has run; it stops later calls from waiting that
    ''' long again until NetworkAddressChanged clears it.
    ''' </summary>
    Private Shared _longTimeout As Boolean = False
    ''' <summary>
    ''' Profile id sent to the web service as the support-elevation context; Nothing until
    ''' SetSupportElevator is called.
    ''' </summary>
    Private _currentlySupportElevating As Integer? = Nothing

    Shared Sub New()
        _defaultWebProxy = WebRequest.DefaultWebProxy
        ' The config path depends on the stunnel install layout: with bin\stunnel.exe present, the
        ' config is read from the config subfolder, otherwise from the install root.
        If File.Exists(Environment.ExpandEnvironmentVariables("%programfiles%\stunnel\bin\stunnel.exe")) Then
            _stunnelLocation = Environment.ExpandEnvironmentVariables("%programfiles%\stunnel\config\stunnel.conf")
        Else
            _stunnelLocation = Environment.ExpandEnvironmentVariables("%programfiles%\stunnel\stunnel.conf")
        End If
    End Sub

    ''' <summary>
    ''' Called on a network change so that the next CreateProfileClient may again spend up to 10
    ''' seconds testing direct access before it falls back to the proxy.
    ''' </summary>
    Friend Sub NetworkAddressChanged()
        _longTimeout = False
    End Sub

    Public Function GetConnectionString(profileId As Integer, publisher As String, username As String, password As String, connectionType As String) As String Implements IProfileHandler.GetConnectionString
        Return GetConnectionStringWithProxy(profileId, publisher, username, password, connectionType, False)
    End Function

    Public Sub SetSupportElevator(profileId As Integer) Implements IProfileHandler.SetSupportElevator
        ' GetValueOrDefault turns Nothing into 0, so a first call with profileId 0 changes nothing
        ' and triggers no reload; any other new id is stored and then all contacts are refetched
        ' with it.
        If _currentlySupportElevating.GetValueOrDefault() <> profileId Then
            _currentlySupportElevating = profileId
            ReloadProfilesFromWeb()
        End If
    End Sub

    ''' <summary>
    ''' The connection string comes from the web service with placeholders. {CREDENTIALS} becomes
    ''' "UID=u;PWD=p;", or nothing when both are empty. {stunnelhost} becomes the accept values of
    ''' the profile's two stunnel sections, read back from the local stunnel file, with the -PROXY
    ''' sections used when useProxy is set. For example, accept values A and B give "A,B".
    ''' </summary>
    Friend Function GetConnectionStringWithProxy(profileId As Integer, publisher As String, username As String, password As String, connectionType As String, useProxy As Boolean) As String
        Dim profile = LoadProfileDataFromDisk
        Dim userpass As String
        If username = "" And password = "" Then
            userpass = ""
        Else
            userpass = "UID=" & username & ";PWD=" & password & ";"
        End If

        Dim cli = CreateProfileClient()

        Dim profilesLoader As New LoginHandler
        ' The profile token needed by the service is looked up by id in the login handler's stored
        ' profile list.
        Dim loadedProfile = profilesLoader.LoadProfiles.Profiles.Find(Function(x) x.Id = profileId)

        Dim stunnelPorts As Profiles.ProfileStunnelData
        Dim connStr As String
        Try
            stunnelPorts = cli.GetProfileStunnelData(loadedProfile.Token)

            connStr = cli.GetConnectionString(profileId, "consolidated", True, False, connectionType)
        Finally
            ' The channel is closed in Finally so it is released even when either remote call
            ' throws.
            CloseProfileClient(cli)
        End Try
        connStr = connStr.Replace("{CREDENTIALS}", userpass)

        Dim stunnelIni = New INIFile(_stunnelLocation)

        If connStr.Contains("{stunnelhost}") Then
            Dim stunnelHost1 = stunnelIni.Read(stunnelPorts.ServiceName1 & If(useProxy, "-PROXY", ""), "accept")
            Dim stunnelHost2 = stunnelIni.Read(stunnelPorts.ServiceName2 & If(useProxy, "-PROXY", ""), "accept")

            Return connStr.Replace("{stunnelhost}", stunnelHost1 & "," & stunnelHost2)
        Else
            Return connStr
        End If
    End Function

    ''' <summary>
    ''' A missing file yields an empty ProfileData. An unreadable or corrupt file is logged and also
    ''' yields an empty object; the file itself is left alone until the next SaveProfileConfig
    ''' overwrites it.
    ''' </summary>
    Friend Shared Function LoadProfileDataFromDisk() As ProfileData
        Dim profileXmlLocation As String = GetProfileXmlLocation()
        If File.Exists(profileXmlLocation) Then
            Try
                Dim xml = File.ReadAllText(profileXmlLocation)
                Return XmlDeserialize(Of ProfileData)(xml)
            Catch ex As Exception
                EventLog.WriteEntry(My.Application.Info.AssemblyName, "Unable to load profile data, resetting file. " & ex.ToString, EventLogEntryType.Warning)
                Return New ProfileData
            End Try
        Else
            Return New ProfileData
        End If
    End Function

    ''' <summary>
    ''' Sends custom control code 129 to the stunnel Windows service so it rereads its
    ''' configuration; failures, such as the service not being installed, are logged, not thrown.
    ''' </summary>
    Private Sub RequestStunnelReload()
        Try
            Dim serv As New ServiceController("stunnel")
            serv.ExecuteCommand(129)
        Catch ex As Exception
            EventLog.WriteEntry(My.Application.Info.AssemblyName, "Unable to reload stunnel." & vbNewLine & ex.ToString, EventLogEntryType.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the stunnelSection resource template and claims a port. For example, with startport
    ''' 41999 free, "{port}" becomes 41999 and startport leaves as 42000, which is why callers
    ''' record startport - 1 as the port just used.
    ''' </summary>
    Private Function GetConfigElement(service As String, host1 As String, host2 As String, ByRef startport As Integer) As String
        Dim elem = My.Resources.stunnelSection
        elem = elem.Replace("{servicename}", service)
        elem = elem.Replace("{environment}", WeldaVan.App.SharedInstance.GetInstallation.Get365Domain())
        elem = elem.Replace("{host1}", host1)
        elem = elem.Replace("{host2}", host2)
        If Not FreeTcpPort(startport) Then
            Return ""
        End If
        elem = elem.Replace("{port}", startport)
        startport += 1
        Return elem
    End Function

    ''' <summary>
    ''' Same as GetConfigElement, but with the stunnelProxySection template and the proxy address
    ''' ("host:port") substituted for {proxy}.
    ''' </summary>
    Private Function GetConfigProxyElement(service As String, proxy As String, host1 As String, host2 As String, ByRef startport As Integer) As String
        Dim elem = My.Resources.stunnelProxySection
        elem = elem.Replace("{servicename}", service)
        elem = elem.Replace("{proxy}", proxy)
        elem = elem.Replace("{environment}", WeldaVan.App.SharedInstance.GetInstallation.Get365Domain())
        elem = elem.Replace("{host1}", host1)
        elem = elem.Replace("{host2}", host2)
        If Not FreeTcpPort(startport) Then
            Return ""
        End If
        elem = elem.Replace("{port}", startport)
        startport += 1
        Return elem
    End Function

    ''' <summary>
    ''' Returns the first usable loopback port at or above startat, storing it back through startat.
    ''' A port counts as usable if it can be bound, or if it is in use by a TCP listener owned by a
    ''' process named stunnel, so ports already served by the running stunnel are reused. Binding
    ''' errors other than "address in use" are remembered and the scan continues. If the range up to
    ''' 42999 is exhausted, or startat is already past it, the method throws rather than returning
    ''' False.
    ''' </summary>
    Private Shared Function FreeTcpPort(ByRef startat As Integer) As Boolean
        Dim tcpListen As Integer = -1
        Dim lastException As System.Exception = Nothing
        For port = startat To STUNNEL_STARTPORT + 999
            Try
                Dim listener = New TcpListener(Net.IPAddress.Loopback, port)
                listener.Start()
                ' The listener is stopped right away; it is only a probe, so another process could
                ' still take the port before stunnel binds it.
                tcpListen = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
                listener.Stop()
                startat = tcpListen
                Return True
            Catch ex As SocketException When ex.SocketErrorCode = Net.Sockets.SocketError.AddressAlreadyInUse
                Dim port_ = port
                Dim tcpRows = TcpTable.GetTcpConnections()

                Dim connection = tcpRows.FirstOrDefault(Function(c) c.localAddr = &H100007F AndAlso c.LocalPortNumber = port_)

                If connection.LocalPortNumber = port_ Then
                    Using proc = Process.GetProcessById(connection.owningPid)
                        If proc.ProcessName = "stunnel" Then
                            startat = port
                            Return True
                        End If
                    End Using
                End If
            Catch ex As Exception
                lastException = ex
            End Try
        Next

        If lastException Is Nothing Then
            Throw New Exception("Failed to obtain free tcp port. No free ports available.")
        Else
            Throw New Exception("Failed to obtain free tcp port. Last exception: " & lastException.Message, lastException)
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the set of services already in the current stunnel file, then regenerates the file
    ''' from it. A "[name]" header marks whether the following section is a proxy section (ending
    ''' "-PROXY]"). An "sni = " line whose value contains this installation's domain then yields the
    ''' service name by stripping ".secureproxy.&lt;domain&gt;". So "sni =
    ''' X.secureproxy.&lt;domain&gt;" under "[X-PROXY]" records "X-PROXY". SNI lines for other
    ''' domains are ignored, and their sections are not carried over.
    ''' </summary>
    Public Sub UpdateStunnelConfig() Implements IProfileHandler.UpdateStunnelConfig
        Dim knownServices As New HashSet(Of String)
        Dim originalFileContent As String = ""
        If File.Exists(_stunnelLocation) Then
            originalFileContent = File.ReadAllText(_stunnelLocation)
            Dim isWeldaVanSNI As Boolean
            Dim isCurrentSectionProxy As Boolean = False
            ' Lines are split on CR LF only, so a file with bare LF endings is read as one line.
            For Each line In originalFileContent.Split({vbNewLine}, StringSplitOptions.RemoveEmptyEntries)
                If line.StartsWith("sni = ") Then
                    If line.Contains(WeldaVan.App.SharedInstance.GetInstallation.Get365Domain()) Then
                        isWeldaVanSNI = True
                    Else
                        isWeldaVanSNI = False
                    End If
                    Dim knownService = line.Substring(6).Replace(".secureproxy." & WeldaVan.App.SharedInstance.GetInstallation.Get365Domain(), "")
                    If isWeldaVanSNI Then
                        If isCurrentSectionProxy Then
                            knownServices.Add(knownService & "-PROXY")
                        Else
                            knownServices.Add(knownService)
                        End If
                    End If
                ElseIf line.StartsWith("[") Then
                    isCurrentSectionProxy = line.EndsWith("-PROXY]")
                End If
            Next
        End If

        WriteStunnelSections(Nothing, knownServices)
    End Sub


    ''' <summary>
    ''' Registers an ODBC data source in HKLM under the given registry view (32- or 64-bit). The
    ''' driver must already be registered under ODBCINST.INI with a Driver value, or this throws.
    ''' The DSN name is then mapped to the driver name under "ODBC Data Sources", and every option
    ''' becomes a value of the new DSN key.
    ''' </summary>
    Private Shared Sub CreateDSN(name As String, driverName As String, options As Dictionary(Of String, String), view As RegistryView)
        Dim hklm As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, view)
        Dim testODBC As RegistryKey = hklm.OpenSubKey("SOFTWARE\ODBC\ODBCINST.INI\" & driverName)
        If (testODBC Is Nothing) Then
            Throw New Exception($"ODBC Registry key for driver '{driverName}' does not exist")
        End If
        Dim driver As String = testODBC.GetValue("Driver").ToString()

        Dim odbcKey As RegistryKey = hklm.OpenSubKey("SOFTWARE\ODBC\ODBC.INI\ODBC Data Sources", True)
        If (odbcKey Is Nothing) Then Throw New Exception("ODBC Registry key for datasources does not exist")
        odbcKey.SetValue(name, driverName)

        Dim dsnKey As RegistryKey = hklm.CreateSubKey("SOFTWARE\ODBC\ODBC.INI\" & name)
        If dsnKey Is Nothing Then Throw New Exception("ODBC Registry key for DSN was not created")

        ' Write each option to the DSN
        For Each p In options
            dsnKey.SetValue(p.Key, p.Value)
        Next
    End Sub

    Private Function ShouldEnableHAFtp() As Boolean
        ' HA FTP tunnelling is tied to whether any process named tlswrap is running at the moment
        ' the config is written.
        Dim procs = Process.GetProcessesByName("tlswrap")
        Return procs.Any
    End Function

    ''' <summary>
    ''' Builds the whole stunnel file in memory, in this order: the _default section, sections for
    ''' services already known from the old file, sections for services reported by each stored
    ''' profile, then the FTP sections. Ports start at 41999 and advance by one per section. The
    ''' profile list is saved again without profiles whose token failed authentication. The text
    ''' then goes to the stunnel config, or to its ".readonly" sibling, in which case stunnel is not
    ''' asked to reload.
    ''' </summary>
    Private Sub WriteStunnelSections(profileConfig As ProfileData, knownServices As HashSet(Of String))
        Dim enableOdbcProfiles As Boolean
        Dim createOdbcProfilesSetting As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "CreateOdbcProfiles", "0")
        If String.IsNullOrWhiteSpace(createOdbcProfilesSetting) OrElse Trim(createOdbcProfilesSetting) = "0" Then
            enableOdbcProfiles = False
        Else
            enableOdbcProfiles = True
        End If
        Dim odbcStartport As Integer = 41999
        If createOdbcProfilesSetting = "1" Then
            createOdbcProfilesSetting = "P365 {ID} {PUBLISHER} {BITAGE}"
        End If

        Dim systemProxy As String = If(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "SystemProxy", ""), "")
        Dim hasProxy As Boolean

        Dim stunnelConfig As String = ""

        ' Use the 'name' from config for the section name service
        If Not knownServices.Contains("_default") Then
            stunnelConfig &= GetConfigElement("_default", HOST_DB_1, HOST_DB_2, odbcStartport)
        End If

        If String.IsNullOrWhiteSpace(systemProxy) Then
            hasProxy = False
        Else
            hasProxy = True
            Dim proxyUri As New Uri(systemProxy)
            systemProxy = (proxyUri.Authority & proxyUri.PathAndQuery).TrimEnd("/")
        End If

        ' Track the ports we use in stunnel config
        Dim usedPorts As New List(Of String)
        ' Process single entry stunnel configs
        For Each service In knownServices
            ' The HA FTP sections are added below, with their own hosts, while the FTP wrapper runs.
            If service = "FTPDATA" OrElse service = "FTPCONTROL" Then Continue For
            ' A known "-PROXY" entry gets its proxy section here only when its base service is not
            ' also known; otherwise the base service's own iteration adds it. With no proxy
            ' configured, old proxy sections are dropped.
            If service.EndsWith("-PROXY") Then
                Dim baseService = service.Substring(0, service.Length - "-PROXY".Length)
                If hasProxy AndAlso Not knownServices.Contains(baseService) Then
                    stunnelConfig &= GetConfigProxyElement(baseService, systemProxy, HOST_DB_1, HOST_DB_2, odbcStartport)
                    usedPorts.Add("127.0.0.1:" & odbcStartport - 1)
                End If
                Continue For
            End If
            stunnelConfig &= GetConfigElement(service, HOST_DB_1, HOST_DB_2, odbcStartport)
            usedPorts.Add("127.0.0.1:" & odbcStartport - 1)
            If hasProxy Then
                stunnelConfig &= GetConfigProxyElement(service, systemProxy, HOST_DB_1, HOST_DB_2, odbcStartport)
                usedPorts.Add("127.0.0.1:" & odbcStartport - 1)
            End If
        Next

        Dim cli = CreateProfileClient()
        Dim profileLoader = New LoginHandler
        Dim remainingProfiles As New LoginHandler.ProfilesList

        Dim retries As Integer = 60
        ' Waits up to 60 seconds, polling once a second, for a network interface; configuration
        ' then goes on even without one.
        While retries > 0 AndAlso Not NetworkInterface.GetIsNetworkAvailable
            Threading.Thread.Sleep(1000)
            retries -= 1
        End While

        If Not NetworkInterface.GetIsNetworkAvailable Then
            EventLog.WriteEntry(My.Application.Info.AssemblyName, "Waiting for network connection timed out, Stunnel configuration continuing anyway.", EventLogEntryType.Warning)
        End If

        ' Add profile entries to stunnel config
        For Each profile In profileLoader.LoadProfiles.Profiles
            Try
                Dim s As String

                Dim stunnelPorts As Profiles.ProfileStunnelData

                Try
                    ' One retry after a one-second pause absorbs a transient failure; a second
                    ' failure falls through to the outer handler.
                    stunnelPorts = cli.GetProfileStunnelData(profile.Token)
                Catch ex As Exception
                    Threading.Thread.Sleep(1000)
                    stunnelPorts = cli.GetProfileStunnelData(profile.Token)
                End Try

                ' Adding the name to knownServices stops a service shared by several profiles from
                ' getting duplicate sections and ports.
                If Not String.IsNullOrEmpty(stunnelPorts.ServiceName1) AndAlso Not knownServices.Contains(stunnelPorts.ServiceName1) Then
                    s = GetConfigElement(stunnelPorts.ServiceName1, HOST_DB_1, HOST_DB_2, odbcStartport)
                    stunnelConfig &= s
                    knownServices.Add(stunnelPorts.ServiceName1)
                    usedPorts.Add("127.0.0.1:" & odbcStartport - 1)
                    If hasProxy AndAlso Not knownServices.Contains(stunnelPorts.ServiceName1 & "-PROXY") Then
                        stunnelConfig &= GetConfigProxyElement(stunnelPorts.ServiceName1, systemProxy, HOST_DB_1, HOST_DB_2, odbcStartport)
                        usedPorts.Add("127.0.0.1:" & odbcStartport - 1)
                    End If
                End If
                If Not String.IsNullOrEmpty(stunnelPorts.ServiceName2) AndAlso Not knownServices.Contains(stunnelPorts.ServiceName2) Then
                    s = GetConfigElement(stunnelPorts.ServiceName2, HOST_DB_1, HOST_DB_2, odbcStartport)
                    stunnelConfig &= s
                    knownServices.Add(stunnelPorts.ServiceName2)
                    usedPorts.Add("127.0.0.1:" & odbcStartport - 1)
                    If hasProxy AndAlso Not knownServices.Contains(stunnelPorts.ServiceName2 & "-PROXY") Then
                        stunnelConfig &= GetConfigProxyElement(stunnelPorts.ServiceName2, systemProxy, HOST_DB_1, HOST_DB_2, odbcStartport)
                        usedPorts.Add("127.0.0.1:" & odbcStartport - 1)
                    End If
                End If

                remainingProfiles.Profiles.Add(profile)
            Catch ex As Exception
                ' Only an authentication failure of the token drops the profile from the saved
                ' list; any other error, such as no network, keeps it so it is retried next time.
                If ex.ToString.Contains("System.InvalidOperationException: Authentication failed") Then
                    EventLog.WriteEntry(My.Application.Info.AssemblyName, $"Profile {profile.Id} token threw Authentication Failed, skipping Stunnel config. Profile will be removed.", EventLogEntryType.Warning)
                Else
                    remainingProfiles.Profiles.Add(profile)
                    EventLog.WriteEntry(My.Application.Info.AssemblyName, $"Profile {profile.Id} token caused error, but was not removed [Network available: {NetworkInterface.GetIsNetworkAvailable}]: {ex}", EventLogEntryType.Warning)
                End If
            End Try
        Next

        CloseProfileClient(cli)

        ' Rewrites the stored login profiles with the survivors, so profiles with failed
        ' authentication disappear from the login list.
        profileLoader.SaveProfiles(remainingProfiles)

        ' Add any additional config shared entries
        If ShouldEnableHAFtp() Then
            stunnelConfig &= GetConfigElement("FTPDATA", HOST_FTP_1, HOST_FTP_2, odbcStartport)
            stunnelConfig &= GetConfigElement("FTPCONTROL", HOST_FTP_1, HOST_FTP_2, odbcStartport)
        End If

        Dim readOnlyStunnel As Boolean = ("1".Equals(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "ReadOnlyStunnel", "")))

        Dim stunnelLocation As String = _stunnelLocation
        If readOnlyStunnel Then
            stunnelLocation &= ".readonly"
        End If

        If File.Exists(stunnelLocation) Then
            Dim attr = File.GetAttributes(stunnelLocation)
            ' File.WriteAllText fails on a read-only file, so the attribute is cleared first.
            If attr.HasFlag(FileAttributes.ReadOnly) Then
                File.SetAttributes(stunnelLocation, attr And Not FileAttributes.ReadOnly)
            End If
        End If

        File.WriteAllText(stunnelLocation, stunnelConfig)

        If Not readOnlyStunnel Then
            RequestStunnelReload()
        End If

    End Sub

    ''' <summary>
    ''' Creates a WCF channel to the management service at "ws.&lt;domain&gt;", or at the
    ''' ManagementServiceAddress registry override. When SystemProxy is set, it first restores the
    ''' original default proxy and probes success.txt directly. A 200 answer from the same host (not
    ''' redirected) means no proxy is needed; otherwise the system proxy with default network
    ''' credentials becomes WebRequest.DefaultWebProxy. That setting is process-wide and also
    ''' applies to the other callers.
    ''' </summary>
    Friend Shared Function CreateProfileClient() As Profiles.IProfiles
        Dim profileHostname As String = "ws." & WeldaVan.App.SharedInstance.GetInstallation.Get365Domain
        Dim profileServiceAddress As String = "https://" & profileHostname & "/BraberexManagementService.Controller.svc"
        ' An installation may point the client at another address of the service (setting ManagementServiceAddress).
        Dim configuredAddress As String = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "ManagementServiceAddress", "")
        If Not String.IsNullOrEmpty(configuredAddress) Then profileServiceAddress = configuredAddress

        Dim systemProxy As String = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "SystemProxy", "")

        If Not String.IsNullOrEmpty(systemProxy) Then
            Dim useProxy As Boolean = True
            WebRequest.DefaultWebProxy = _defaultWebProxy

            Dim stupidTest As WebRequest = WebRequest.Create("https://" & profileHostname & "/Content/success.txt")
            stupidTest.Method = "HEAD"
            ' A 500 ms probe keeps the common case fast; the 10-second retry below runs only once
            ' until NetworkAddressChanged resets _longTimeout.
            stupidTest.Timeout = 500
            Try
                Using stupidResponse As HttpWebResponse = CType(stupidTest.GetResponse(), HttpWebResponse)
                    If stupidResponse.StatusCode = HttpStatusCode.OK AndAlso stupidResponse.ResponseUri.Host = profileHostname Then
                        useProxy = False
                    End If
                End Using
            Catch ex As Exception
                If Not _longTimeout Then
                    Try
                        stupidTest = WebRequest.Create("https://" & profileHostname & "/Content/success.txt")
                        stupidTest.Method = "HEAD"
                        stupidTest.Timeout = 10000
                        Using stupidResponse As HttpWebResponse = CType(stupidTest.GetResponse(), HttpWebResponse)
                            If stupidResponse.StatusCode = HttpStatusCode.OK AndAlso stupidResponse.ResponseUri.Host = profileHostname Then
                                useProxy = False
                            End If
                        End Using
                    Catch ex2 As Exception
                        EventLog.WriteEntry(My.Application.Info.AssemblyName, "Exception after waiting 10 seconds: " & vbNewLine & ex2.ToString, EventLogEntryType.Warning)
                    Finally
                        _longTimeout = True
                    End Try
                End If
            End Try
            If useProxy Then
                Dim proxy As New WebProxy
                proxy.Address = New Uri(systemProxy)
                proxy.Credentials = CredentialCache.DefaultNetworkCredentials
                WebRequest.DefaultWebProxy = proxy
            End If
        End If

        ' A plain http: address needs BasicHttpBinding; every other address gets transport
        ' security via BasicHttpsBinding.
        Dim httpsBinding As HttpBindingBase = If(profileServiceAddress.StartsWith("http:", StringComparison.OrdinalIgnoreCase), CType(New BasicHttpBinding, HttpBindingBase), New BasicHttpsBinding)

        ' Raises the message size limit to 6553600 bytes; MaxBufferSize is kept equal because
        ' buffered transfer requires both to match.
        If httpsBinding.MaxReceivedMessageSize < 6553600 Then
            httpsBinding.MaxReceivedMessageSize = 6553600
            httpsBinding.MaxBufferSize = 6553600
        End If

        Dim profileClient = New ChannelFactory(Of Profiles.IProfiles)(httpsBinding, New EndpointAddress(profileServiceAddress))
        Dim channel = profileClient.CreateChannel
        Dim commObj = CType(channel, ICommunicationObject)
        ' Closing the channel also aborts its factory, so callers only have to dispose the channel
        ' through CloseProfileClient.
        AddHandler commObj.Closed, Sub(sender, e) profileClient.Abort()
        Return channel
    End Function

    ''' <summary>
    ''' A faulted channel throws on Close, so it is aborted instead; a Close that throws for any
    ''' other reason also falls back to Abort. Passing Nothing returns at once.
    ''' </summary>
    Private Shared Sub CloseProfileClient(cli As Profiles.IProfiles)
        Dim channel = TryCast(cli, ICommunicationObject)
        If channel Is Nothing Then Return
        Try
            If channel.State = CommunicationState.Faulted Then
                channel.Abort()
            Else
                channel.Close()
            End If
        Catch ex As Exception
            channel.Abort()
        End Try
    End Sub

    Private Shared ReadOnly _profileWriteLock As New Object

    ''' <summary>
    ''' Serves the contact from the disk cache when it matches contno and, if profileid is given,
    ''' holds that profile. Otherwise it asks the service, passing this machine's hostname and the
    ''' support-elevation id, stores the result and rebuilds the stunnel config. Every error is
    ''' logged to the event log and rethrown.
    ''' </summary>
    Public Function GetContactProfiles(contno As Integer, cwskey As String, Optional profileid As Integer? = Nothing) As BraberexService.Profiles.ProfileConfiguration Implements IProfileHandler.GetContactProfiles
        Try
            Dim profile = LoadProfileDataFromDisk()
            For Each p In profile.Contacts
                If p.ContNo = contno Then
                    Dim hasProfile As Boolean
                    If profileid.HasValue Then
                        hasProfile = p.Profiles.Any(Function(x) x.Id = profileid)
                    Else
                        hasProfile = True
                    End If
                    If hasProfile Then
                        Return p
                    End If
                End If
            Next

            Dim hostname As String = Dns.GetHostName()
            Dim cli = CreateProfileClient()
            Dim contact As Profiles.ProfileConfiguration = Nothing

            Try
                contact = cli.GetProfileConfiguration(cwskey, contno, hostname, _currentlySupportElevating)
            Catch ex As Exception
                Throw New Exception("Error obtaining profiles for " & contno & ": " & ex.ToString, ex)
            Finally
                CloseProfileClient(cli)
            End Try

            If contact IsNot Nothing Then
                ' Under the lock the file is reread rather than reusing the earlier copy, so a
                ' contact saved by a concurrent call is not lost; the old entry for this contact
                ' is replaced, not duplicated.
                SyncLock _profileWriteLock
                    profile = LoadProfileDataFromDisk()
                    profile.Contacts.RemoveAll(Function(x) x.ContNo = contact.ContNo)
                    profile.Contacts.Add(contact)
                    SaveProfileConfig(profile)
                    UpdateStunnelConfig()
                End SyncLock

                Return contact
            Else
                Throw New Exception("Unable to obtain profile for " & contno)
            End If
        Catch ex As Exception
            EventLog.WriteEntry(My.Application.Info.AssemblyName, ex.ToString, EventLogEntryType.Error)
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Refetches every stored contact from the service. For a profile whose connection failed on
    ''' the server side, the locally known database list is kept. If any contact fails, nothing is
    ''' saved, so a temporary outage cannot drop contacts from the file. The stunnel config is
    ''' regenerated in every case.
    ''' </summary>
    Public Sub ReloadProfilesFromWeb() Implements IProfileHandler.ReloadProfilesFromWeb
        Dim firstPull = True

        Dim storedData = LoadProfileDataFromDisk()
        Dim newProfiles As New ProfileData
        Dim cli = CreateProfileClient()
        Dim hasError As Boolean = False

        Try
            For Each p In storedData.Contacts
                Try
                    Dim c = cli.GetProfileConfig(p.ContNo, _currentlySupportElevating, firstPull)
                    For Each pr In c.Profiles
                        If pr.ConnectionFailed Then
                            Dim localProfile = p.Profiles.FirstOrDefault(Function(x) x.Id = pr.Id)
                            If localProfile IsNot Nothing Then
                                pr.Databases = localProfile.Databases
                            End If
                        End If
                    Next
                    newProfiles.Contacts.Add(c)
                Catch ex As Exception
                    EventLog.WriteEntry(My.Application.Info.AssemblyName, "Error refreshing profile for " & p.ContNo & ": " & ex.ToString, EventLogEntryType.Error)
                    hasError = True
                End Try
            Next
        Catch ex As Exception
            EventLog.WriteEntry(My.Application.Info.AssemblyName, "Error refreshing profiles: " & ex.ToString, EventLogEntryType.Error)
        Finally
            CloseProfileClient(cli)
        End Try

        If Not hasError Then
            SaveProfileConfig(newProfiles)
        End If
        UpdateStunnelConfig()
    End Sub

    ''' <summary>
    ''' With ReadOnlyProfiles set to "1", output goes to a ".readonly" sibling, while
    ''' LoadProfileDataFromDisk keeps reading the original file.
    ''' </summary>
    Private Sub SaveProfileConfig(config As ProfileData)
        Dim readOnlyProfiles As Boolean = ("1".Equals(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "ReadOnlyProfiles", "")))

        Dim profileXmlLocation = GetProfileXmlLocation()
        If readOnlyProfiles Then
            profileXmlLocation &= ".readonly"
        End If

        If File.Exists(profileXmlLocation) Then
            Dim attr = File.GetAttributes(profileXmlLocation)
            If attr.HasFlag(FileAttributes.ReadOnly) Then
                File.SetAttributes(profileXmlLocation, attr And Not FileAttributes.ReadOnly)
            End If
        End If

        File.WriteAllText(profileXmlLocation, XmlSerialize(config))
    End Sub

    ''' <summary>
    ''' Creates the Profiles directory if needed, so callers can write the file without checking.
    ''' </summary>
    Private Shared Function GetProfileXmlLocation() As String
        Dim profileXmlLocation As String = Environment.ExpandEnvironmentVariables(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "BaseDataPath", PROFILES_DEFAULT_LOCATION) & PROFILES_XML_LOCATION)
        If Not Directory.Exists(Path.GetDirectoryName(profileXmlLocation)) Then
            Directory.CreateDirectory(Path.GetDirectoryName(profileXmlLocation))
        End If
        Return profileXmlLocation
    End Function

    Private Shared Function GetSystemDataLocation() As String
        Dim dataPath = Environment.ExpandEnvironmentVariables(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "BaseDataPath", PROFILES_DEFAULT_LOCATION) & SYSTEM_DATA_LOCATION)
        If Not Directory.Exists(dataPath) Then
            Directory.CreateDirectory(dataPath)
        End If
        Return dataPath
    End Function

    ''' <summary>
    ''' An empty prefix-to-empty-namespace mapping stops the serializer from adding the xsi and xsd
    ''' namespace declarations to the root element.
    ''' </summary>
    Private Function XmlSerialize(Of TData)(data As TData) As String
        Using writer As New StringWriter
            Dim ns As New XmlSerializerNamespaces
            ns.Add("", "")
            Dim serializer As New XmlSerializer(GetType(TData))
            serializer.Serialize(writer, data, ns)
            Return writer.ToString
        End Using
    End Function

    Private Shared Function XmlDeserialize(Of TData)(xml As String) As TData
        Using reader As New StringReader(xml)
            Dim ns As New XmlSerializerNamespaces
            ns.Add("", "")
            Dim serializer As New XmlSerializer(GetType(TData))
            Return CType(serializer.Deserialize(reader), TData)
        End Using
    End Function

    ''' <summary>
    ''' The JSON is encrypted with DPAPI in machine scope: any process on the same machine can
    ''' decrypt it, but a copy taken to another machine cannot.
    ''' </summary>
    Private Function SerializeEncrypted(Of TData)(data As TData) As Byte()
        Dim json As String = JsonConvert.SerializeObject(data)
        Return ProtectedData.Protect(Encoding.UTF8.GetBytes(json), Nothing, DataProtectionScope.LocalMachine)
    End Function

    Private Function DeserializeDecrypted(Of TData)(data As Byte()) As TData
        Dim json As String = Encoding.UTF8.GetString(ProtectedData.Unprotect(data, Nothing, DataProtectionScope.LocalMachine))
        Return JsonConvert.DeserializeObject(Of TData)(json)
    End Function

    Friend Shared Function GetHash(input As String) As String
        ' Create a new instance of the MD5 object.
        Using md5Hash = MD5.Create()
            ' Convert the input string to a byte array and compute the hash.
            Return GetMd5Hash(md5Hash, input)
        End Using
    End Function

    ''' <summary>
    ''' Each byte becomes two lowercase hex digits, so an MD5 hash always yields a 32-character
    ''' string.
    ''' </summary>
    Private Shared Function GetMd5Hash(md5Hash As MD5, input As String) As String
        ' Convert the input string to a byte array and compute the hash.
        Dim data As Byte() = md5Hash.ComputeHash(Encoding.UTF8.GetBytes(input))

        ' Create a new StringBuilder to collect the bytes
        ' and create a string.
        Dim sBuilder As New StringBuilder()

        ' Loop through each byte of the hashed data 
        ' and format each one as a hexadecimal string.
        Dim i As Integer
        For i = 0 To data.Length - 1
            sBuilder.Append(data(i).ToString("x2"))
        Next i

        ' Return the hexadecimal string.
        Return sBuilder.ToString()
    End Function

    ''' <summary>
    ''' throwOnMissingSubKey is False, so clearing an already empty cache is not an error.
    ''' </summary>
    Public Sub ClearPingCache() Implements IProfileHandler.ClearPingCache
        Dim key = Registry.LocalMachine.OpenSubKey("SOFTWARE\WeldaVan", True)
        key.DeleteSubKeyTree("Database Pings", False)
        key.Close()
    End Sub

    Public Sub InstallPlugins() Implements BraberexService.IProfileHandler.InstallPlugins
        ' Handlers run synchronously on the calling thread, and the call returns only after all of
        ' them finish.
        RaiseEvent InstallPluginsTriggered(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Prefers fresh data from the service and refreshes the encrypted features.dat cache with it;
    ''' a failed cache write is only logged. If the service call fails, the cached copy is returned,
    ''' and only when that also fails does the caller get an ApplicationException.
    ''' </summary>
    Public Function GetInsiderFeatures() As Dictionary(Of String, String) Implements BraberexService.IProfileHandler.GetInsiderFeatures
        Dim cachedFile As String = GetSystemDataLocation() & "\features.dat"
        Dim cli As Profiles.IProfiles = Nothing
        Try
            cli = CreateProfileClient()
            Dim features = cli.GetInsiderFeatures()
            Try
                File.WriteAllBytes(cachedFile, SerializeEncrypted(features))
            Catch ex As Exception
                EventLog.WriteEntry(My.Application.Info.AssemblyName, "Error saving insider features: " & ex.ToString, EventLogEntryType.Error)
            End Try
            Return features
        Catch ex As Exception
            EventLog.WriteEntry(My.Application.Info.AssemblyName, "Unable to load insider features from web service, using local copy: " & ex.ToString, EventLogEntryType.Warning)
            Try
                Return DeserializeDecrypted(Of Dictionary(Of String, String))(File.ReadAllBytes(cachedFile))
            Catch ex2 As Exception
                Throw New ApplicationException("Unable to load insider features list", ex2)
            End Try
        Finally
            ' cli is still Nothing if CreateProfileClient threw, which CloseProfileClient accepts.
            CloseProfileClient(cli)
        End Try

    End Function
End Class
