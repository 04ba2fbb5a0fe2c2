' Starts the stub management service and then the profile service under Mono for the tests of the
' "profile service" collection, which share one instance. The constructor runs in a fixed order:
' it points the registry and the programfiles variable at this run, deletes earlier features and
' profile files, saves three logins, and writes the stub's settings to profiles.json. It then
' waits for both ports to be free, starts the stub and waits for its port, and only then starts
' the profile service and waits for its port. Both processes share one Output buffer, and Dispose
' kills them and removes WorkDir.
Imports System.IO
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports Newtonsoft.Json

''' <summary>
''' Starts the management service stand-in (stubs/BraberexManagementService) with this run's profiles and
''' the profile service 029 with its console switch, as the suite's start does. The installation setting
''' ManagementServiceAddress points 029 at the stand-in.
''' </summary>
Public Class ServiceFixture
    Implements IDisposable

    ''' <summary>
    ''' Used twice: written to the registry for the profile service and given to the stub as its
    ''' Address. Port 8734 in this address is the one the constructor waits on.
    ''' </summary>
    Public Const ManagementAddress As String = "http://127.0.0.1:8734/BraberexManagementService.Controller.svc"
    Public Const CwsKey As String = "c880e896ee31808007f7989385f1ccb6" ' MD5 of the salted company number "1", as 016 computes it
    Public Const Token As String = "test-profile-token"

    ''' <summary>
    ''' A new GUID-named folder for each fixture, so parallel or leftover runs never share
    ''' stunnel.conf, profiles.json or the event log files.
    ''' </summary>
    Public ReadOnly WorkDir As String = Path.Combine(Path.GetTempPath(), "weldavan-029-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly StunnelConf As String
    Public ReadOnly SystemDataDir As String
    Public ReadOnly ProfilesXml As String
    ''' <summary>features.dat written by the service's own poll before any client call.</summary>
    Public ReadOnly PolledFeatures As Boolean

    ''' <summary>What the two processes wrote, for the messages of failing tests.</summary>
    Public ReadOnly Output As New Text.StringBuilder
    ''' <summary>
    ''' Both processes are killed in Dispose, the profile service first.
    ''' </summary>
    Private ReadOnly _standIn As Process
    Private ReadOnly _service As Process

    Public Sub New()
        ' Set before either process starts, so the profile service finds the stub's address when
        ' it starts.
        Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "ManagementServiceAddress", ManagementAddress)
        ' When BaseDataPath is unset the default is "", and Path.Combine then yields paths
        ' relative to the current directory.
        Dim baseData = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "BaseDataPath", ""))
        SystemDataDir = Path.Combine(baseData, "WeldaVan", "WeldaVan CRM 7", "System Data")
        ProfilesXml = Path.Combine(baseData, "WeldaVan", "WeldaVan CRM 7", "Profiles", "Profiles.xml")
        Directory.CreateDirectory(Path.Combine(baseData, "WeldaVan", "WeldaVan CRM 7", "Profiles", "Cache"))
        Directory.CreateDirectory(Path.Combine(WorkDir, "stunnel"))
        StunnelConf = Path.Combine(WorkDir, "stunnel", "stunnel.conf")
        ' The service writes %programfiles%\stunnel\stunnel.conf; this process runs handlers too.
        Environment.SetEnvironmentVariable("programfiles", WorkDir)
        ' Both files are removed so the later check for features.dat can only succeed through this
        ' run's poll, and no profile list from an earlier run is left.
        File.Delete(Path.Combine(SystemDataDir, "features.dat"))
        File.Delete(ProfilesXml)

        ' Saved logins: the test profile and one whose token the management service refuses.
        Dim logins As New LoginHandler.ProfilesList
        logins.Profiles.Add(New LoginHandler.Profile With {.Id = 1, .Name = "Test", .Token = Token})
        logins.Profiles.Add(New LoginHandler.Profile With {.Id = 3, .Name = "Unreachable", .Token = "unreachable-token"})
        logins.Profiles.Add(New LoginHandler.Profile With {.Id = 9, .Name = "Revoked", .Token = "revoked-token"})
        Dim handler As New LoginHandler()
        ' The folder of the handler's new login files is cleared of *.automationmanager files, so
        ' after SaveProfiles it holds exactly the three logins above.
        For Each old In Directory.GetFiles(Path.GetDirectoryName(handler.GetNewFileName()), "*.automationmanager")
            File.Delete(old)
        Next
        handler.SaveProfiles(logins)

        ' Json.NET serialises this anonymous object to profiles.json for the stub. Placeholders
        ' such as {CREDENTIALS} and {stunnelhost} are written into the JSON as literal text.
        Dim settings = New With {
            .Address = ManagementAddress,
            .InsiderFeatures = New Dictionary(Of String, String) From {{"new-ribbon", "1"}},
            .Contacts = {
                New With {.ContNo = 1, .CompNo = "1", .Name = "Test Contact", .CwsKey = CwsKey,
                          .Profiles = {New With {.Id = 1, .Name = "Test Profile", .Token = Token, .ServiceName1 = "testsvc1", .ServiceName2 = "testsvc2",
                                                 .Databases = {New With {.Publisher = "consolidated", .Type = "C", .Service1 = "testsvc1", .Service2 = "testsvc2",
                                                                         .Connections = New Dictionary(Of String, String) From {
                                                                             {"odbc", "DSN=WeldaVanCRM;{CREDENTIALS}"},
                                                                             {"powerbuilder", "ConnectString='DSN=WeldaVanCRM;{CREDENTIALS}'"},
                                                                             {"stunnel", "DSN=WeldaVanCRM;Servername={stunnelhost};{CREDENTIALS}"}}},
                                                               New With {.Publisher = "remote", .Type = "R", .Service1 = "testsvc1", .Service2 = "testsvc2",
                                                                         .Connections = New Dictionary(Of String, String) From {{"odbc", "DSN=WeldaVanCRM;{CREDENTIALS}"}}}}}}},
                New With {.ContNo = 2, .CompNo = "2", .Name = "Other Contact", .CwsKey = "other",
                          .Profiles = {New With {.Id = 2, .Name = "Elevated Profile", .Token = "other-token",
                                                 .Databases = {New With {.Publisher = "consolidated", .Type = "C",
                                                                         .Connections = New Dictionary(Of String, String) From {{"odbc", "DSN=WeldaVanCRM;{CREDENTIALS}"}}}}},
                                       New With {.Id = 3, .Name = "Unreachable Profile", .Token = "unreachable-token",
                                                 .Databases = {New With {.Publisher = "consolidated", .Type = "C",
                                                                         .Connections = New Dictionary(Of String, String) From {{"odbc", "DSN=NoSuchDataSource;{CREDENTIALS}"}}}}}}}}}
        Dim settingsFile = Path.Combine(WorkDir, "profiles.json")
        File.WriteAllText(settingsFile, JsonConvert.SerializeObject(settings))

        ' Another test run's profile service may still hold the shared address for a while.
        WaitForPortFree(8733)
        WaitForPortFree(8734)
        ' The settings path is wrapped in quotes so a temp folder with spaces stays one argument.
        _standIn = Start(Path.Combine(RepoRoot(), "stubs", "BraberexManagementService", "bin", "Debug", "BraberexManagementService.exe"), """" & settingsFile & """")
        WaitForPort(8734)
        ' The profile service starts only after the stub accepts connections, so its first calls
        ' to ManagementAddress find a listener.
        _service = Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BraberexService.exe"), "--console")
        WaitForPort(8733)
        ' Setup reloads the profiles, then the first poll fetches the insider features.
        Dim until = Date.Now.AddSeconds(30)
        While Date.Now < until AndAlso Not File.Exists(Path.Combine(SystemDataDir, "features.dat"))
            Threading.Thread.Sleep(200)
        End While
        PolledFeatures = File.Exists(Path.Combine(SystemDataDir, "features.dat"))
    End Sub

    Public Function Client() As BraberexClientService.IProfileHandler
        Return WeldaVan.Database.Utility.CreateProfileClient()
    End Function

    Private Function Start(exe As String, args As String) As Process
        ' The exe path is quoted and passed to mono. Both output streams are redirected so they
        ' can be read into Output.
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & args) With {.UseShellExecute = False, .WorkingDirectory = WorkDir,
                                                                          .RedirectStandardOutput = True, .RedirectStandardError = True}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        ' This is set in the child's own environment as well, so the profile service writes
        ' stunnel.conf under WorkDir/stunnel, which is where StunnelConf looks.
        info.EnvironmentVariables("programfiles") = WorkDir
        ' A "local:" event log type keeps event log entries in files under WorkDir.
        info.EnvironmentVariables("MONO_EVENTLOG_TYPE") = "local:" & Path.Combine(WorkDir, "eventlog")
        Dim p = Process.Start(info)
        ' The handlers run on pool threads, stdout and stderr possibly at once. At the end of a
        ' stream e.Data is Nothing, which appends an empty line.
        AddHandler p.OutputDataReceived, Sub(s, e) SyncLockAppend(e.Data)
        AddHandler p.ErrorDataReceived, Sub(s, e) SyncLockAppend(e.Data)
        p.BeginOutputReadLine()
        p.BeginErrorReadLine()
        Return p
    End Function

    ''' <summary>
    ''' Output is the lock object because both streams of both processes append to the same
    ''' StringBuilder.
    ''' </summary>
    Private Sub SyncLockAppend(line As String)
        SyncLock Output
            Output.AppendLine(line)
        End SyncLock
    End Sub

    ''' <summary>
    ''' A successful connection means something still listens, so it waits a second and tries again.
    ''' A SocketException means the port is free and it returns. After three minutes it returns
    ''' anyway without failing.
    ''' </summary>
    Private Shared Sub WaitForPortFree(port As Integer)
        Dim until = Date.Now.AddMinutes(3)
        While Date.Now < until
            Try
                Using c As New TcpClient("127.0.0.1", port)
                End Using
                Threading.Thread.Sleep(1000)
            Catch ex As SocketException
                Return
            End Try
        End While
    End Sub

    ''' <summary>
    ''' It returns on the first connection that succeeds. Connection errors are retried every 200 ms
    ''' while the 30 seconds last, and after that the SocketException escapes the filter and fails
    ''' the caller.
    ''' </summary>
    Private Shared Sub WaitForPort(port As Integer)
        Dim until = Date.Now.AddSeconds(30)
        Do
            Try
                Using c As New TcpClient("127.0.0.1", port)
                    Return
                End Using
            Catch ex As SocketException When Date.Now < until
                Threading.Thread.Sleep(200)
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' It climbs from the test binaries' folder to the first ancestor that has a "stubs" folder.
    ''' </summary>
    Private Shared Function RepoRoot() As String
        Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not Directory.Exists(Path.Combine(dir.FullName, "stubs"))
            dir = dir.Parent
        End While
        Return dir.FullName
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Errors from a process that has already exited, or from the kill, are swallowed, so the
        ' other process and the cleanup still run.
        For Each p In {_service, _standIn}
            Try
                If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill()
                p?.WaitForExit(5000)
            Catch
            End Try
        Next
        ' This undoes the environment change the constructor made to the test process itself.
        Environment.SetEnvironmentVariable("programfiles", Nothing)
        Try
            Directory.Delete(WorkDir, True)
        Catch
        End Try
    End Sub
End Class

''' <summary>
''' xUnit creates one ServiceFixture for all test classes marked with this collection name and
''' disposes it after the last of them.
''' </summary>
<CollectionDefinition("profile service")>
Public Class ProfileServiceCollection
    Implements ICollectionFixture(Of ServiceFixture)
End Class
