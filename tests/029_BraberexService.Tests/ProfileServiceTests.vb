' Calls the profile service mostly through the WCF clients that ServiceFixture hands out. The
' fixture is shared by the "profile service" collection, so all tests see one running service and
' the same files. Those are ProfilesXml, StunnelConf, SystemDataDir and WorkDir, plus the registry
' key that holds ping results. The tests cover cached contact profiles and their reload, a wrong
' key, connection strings, and the stunnel file writer, including which ports it passes over and
' its FTP sections. Insider features, ping caching and two ProfileHandler methods called
' in-process are covered too. Tests that read a file first call the service method that writes it.
Imports System.IO
Imports System.ServiceModel
Imports Microsoft.Win32

''' <summary>
''' The jobs of the profile service 029, called as its clients call them: over 006's profile client on
''' the shared address, against the service started with its console switch.
''' </summary>
<Collection("profile service")>
Public Class ProfileServiceTests
    Private ReadOnly _fx As ServiceFixture

    ''' <summary>
    ''' xUnit injects the collection's fixture instance, so every test here shares the same service
    ''' and files.
    ''' </summary>
    Public Sub New(fx As ServiceFixture)
        _fx = fx
    End Sub

    <Fact>
    Public Sub Start_PollsTheManagementServiceWithoutAnyClient()
        ' This reads only state the fixture recorded; no client call is made in this test.
        Assert.True(_fx.PolledFeatures, "the service's first poll did not cache the insider features")
    End Sub

    <Fact>
    Public Sub GetContactProfiles_FetchesTheContactAndCachesIt()
        ' Asks for profile 1 with the fixture's key. One profile must come back, with publishers
        ' consolidated then remote, and the contact with ContNo 1 must be written to ProfilesXml.
        Dim config = _fx.Client().GetContactProfiles(1, ServiceFixture.CwsKey, Nothing)

        Dim profile = Assert.Single(config.Profiles)
        Assert.Equal("Test Profile", profile.Name)
        Assert.Equal({"consolidated", "remote"}, profile.Databases.Select(Function(d) d.Publisher).ToArray())
        Assert.Contains("<ContNo>1</ContNo>", File.ReadAllText(_fx.ProfilesXml))
    End Sub

    <Fact>
    Public Sub Host_AnswersMoreClientsThanMonosDefaultTenSessions()
        ' Each client keeps its session open, as each App's profile client does.
        Dim clients As New List(Of BraberexClientService.IProfileHandler)
        ' The clients are opened one after another on a background task, so the Wait below can
        ' bound the whole run. If the host stops answering, the task blocks and Wait returns False
        ' after 40 seconds.
        Dim calls = Task.Run(Sub()
                                 For i = 1 To 15
                                     clients.Add(_fx.Client())
                                     clients.Last().GetInsiderFeatures()
                                 Next
                             End Sub)
        Try
            ' The client that blocked was added before its call, so Count - 1 is the number
            ' answered. For example, a hang on the eleventh client gives Count 11 and a message
            ' saying 10.
            Assert.True(calls.Wait(TimeSpan.FromSeconds(40)), "the service stopped answering after " & clients.Count - 1 & " open sessions")
        Finally
            For Each client In clients
                ' Abort tears each channel down immediately without a closing exchange, which
                ' still works if the service has stopped answering.
                CType(client, ICommunicationObject).Abort()
            Next
        End Try
    End Sub

    <Fact>
    Public Sub GetContactProfiles_WrongKeyIsRefused()
        File.Delete(_fx.ProfilesXml)
        ' ThrowsAny also accepts subclasses, such as a typed FaultException(Of T), that the
        ' refusal may use.
        Assert.ThrowsAny(Of FaultException)(Sub() _fx.Client().GetContactProfiles(1, "not-the-key", Nothing))
    End Sub

    <Fact>
    Public Sub GetConnectionString_FillsCredentialsAndStunnelHost()
        Dim client = _fx.Client()
        ' With an empty user and password, the UID and PWD parts are left out entirely:
        ' "DSN=WeldaVanCRM;" rather than "UID=;PWD=;".
        Assert.Equal("DSN=WeldaVanCRM;UID=dba;PWD=sql;", client.GetConnectionString(1, "consolidated", "dba", "sql", "odbc"))
        Assert.Equal("DSN=WeldaVanCRM;", client.GetConnectionString(1, "consolidated", "", "", "odbc"))

        ' The config is written first, so StunnelConf exists with its accept lines before the
        ' stunnel string is checked against them.
        client.UpdateStunnelConfig()
        Dim stunnel = client.GetConnectionString(1, "consolidated", "dba", "sql", "stunnel")
        Dim accepts = File.ReadAllLines(_fx.StunnelConf).Where(Function(l) l.StartsWith("accept = ")).Select(Function(l) l.Substring(9)).ToList()
        Dim host = stunnel.Substring(stunnel.IndexOf("Servername=") + 11).Split(";"c)(0)
        Assert.Equal(2, host.Split(","c).Length)
        Assert.All(host.Split(","c), Sub(h) Assert.Contains(h, accepts))
        Assert.EndsWith("UID=dba;PWD=sql;", stunnel)
    End Sub

    <Fact>
    Public Sub UpdateStunnelConfig_WritesSectionsAndDropsRefusedLogins()
        _fx.Client().UpdateStunnelConfig()

        Dim conf = File.ReadAllText(_fx.StunnelConf)
        For Each section In {"[_default]", "[testsvc1]", "[testsvc2]"}
            Assert.Contains(section, conf)
        Next
        Assert.Contains("sni = testsvc1.secureproxy." & WeldaVan.App.SharedInstance.GetInstallation.Get365Domain(), conf)
        ' The profiles loaded after the rewrite must hold ids 1 and 3, in that order.
        Assert.Equal({1, 3}, New LoginHandler().LoadProfiles().Profiles.Select(Function(p) p.Id).ToArray())

        ' A rewrite keeps the services it finds in the file.
        _fx.Client().UpdateStunnelConfig()
        ' Splitting on the header gives one more piece than there are occurrences, so Length - 1 =
        ' 1 means "[testsvc1]" appears exactly once after the second write.
        Assert.Equal(1, File.ReadAllText(_fx.StunnelConf).Split({"[testsvc1]"}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact>
    Public Sub UpdateStunnelConfig_PassesOverPortsThatOtherSocketsHold()
        ' The first free port of stunnel's range held by a listener of this process, the next by a closed connection
        ' (TIME_WAIT, which no process holds) of a client that does not reuse addresses, as a database client's are.
        Dim free = Enumerable.Range(41999, 1000).Where(Function(p) PortIsFree(p)).Take(2).ToArray()
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, free(0))
        listener.Start()
        Try
            ' Port 0 lets the operating system choose the server end of the throwaway connection.
            Dim server As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            server.Start()
            Using client As New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
                client.SetSocketOption(Net.Sockets.SocketOptionLevel.Socket, Net.Sockets.SocketOptionName.ReuseAddress, False)
                ' The client binds to free(1) with reuse off, connects, and is the first side to
                ' close. That leaves free(1) in TIME_WAIT on the client's side.
                client.Bind(New Net.IPEndPoint(Net.IPAddress.Loopback, free(1)))
                client.Connect(server.LocalEndpoint)
                Using accepted = server.AcceptSocket()
                    client.Close()
                End Using
            End Using
            server.Stop()
            ' The short pause gives the closed connection time to settle before the service looks
            ' at the ports.
            Threading.Thread.Sleep(200)

            _fx.Client().UpdateStunnelConfig()

            Dim conf = File.ReadAllText(_fx.StunnelConf)
            Assert.Contains("[testsvc1]", conf)
            Assert.Contains("[testsvc2]", conf)
            ' Neither held port may appear as an accept line, even though both sections were still
            ' written.
            Assert.DoesNotContain("accept = 127.0.0.1:" & free(0) & vbCrLf, conf)
            Assert.DoesNotContain("accept = 127.0.0.1:" & free(1) & vbCrLf, conf)
        Finally
            listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub UpdateStunnelConfig_WritesTheHaFtpSectionsOnceWhileTheFtpWrapperRuns()
        Dim wrapper = Path.Combine(_fx.WorkDir, "tlswrap")
        ' sh copies /bin/sleep to a file named tlswrap in the fixture's work directory and runs it
        ' for 60 seconds. While the test runs, a process of that name therefore exists.
        Using ftpWrapper = Process.Start(New ProcessStartInfo("/bin/sh", "-c ""cp /bin/sleep '" & wrapper & "' && exec '" & wrapper & "' 60""") With {.UseShellExecute = False})
            Try
                ' SpinUntil waits at most 5 seconds for the process to show up by name. Its result
                ' is not checked, so a slow start surfaces in the assertions below.
                Threading.SpinWait.SpinUntil(Function() Process.GetProcessesByName("tlswrap").Any(), 5000)
                _fx.Client().UpdateStunnelConfig()
                ' A second write follows at once. "[FTPDATA]" must still appear once, so the
                ' rewrite does not append the section again.
                _fx.Client().UpdateStunnelConfig()

                Dim conf = File.ReadAllText(_fx.StunnelConf)
                Assert.Equal(1, conf.Split({"[FTPDATA]"}, StringSplitOptions.None).Length - 1)
                Assert.Contains("connect = haftpproxy1.", conf)
            Finally
                ' Kill in Finally ends the 60-second process even when an assertion fails.
                ftpWrapper.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Binding with address reuse off throws a SocketException when another socket already holds
    ''' the port. The probe is released by Using right after a successful bind.
    ''' </summary>
    Private Shared Function PortIsFree(port As Integer) As Boolean
        Try
            Using probe As New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
                probe.SetSocketOption(Net.Sockets.SocketOptionLevel.Socket, Net.Sockets.SocketOptionName.ReuseAddress, False)
                probe.Bind(New Net.IPEndPoint(Net.IPAddress.Loopback, port))
            End Using
            Return True
        Catch ex As Net.Sockets.SocketException
            Return False
        End Try
    End Function

    <Fact>
    Public Sub ReloadProfilesFromWeb_ReplacesTheCachedContacts()
        ' The first call makes sure ProfilesXml exists. The edit then renames the profile, so the
        ' reload can be seen to overwrite it.
        _fx.Client().GetContactProfiles(1, ServiceFixture.CwsKey, Nothing)
        File.WriteAllText(_fx.ProfilesXml, File.ReadAllText(_fx.ProfilesXml).Replace("Test Profile", "Stale Profile"))

        _fx.Client().ReloadProfilesFromWeb()

        Dim xml = File.ReadAllText(_fx.ProfilesXml)
        Assert.Contains("Test Profile", xml)
        Assert.DoesNotContain("Stale Profile", xml)
    End Sub

    <Fact>
    Public Sub GetInsiderFeatures_ReturnsAndCachesTheFeatures()
        Dim features = _fx.Client().GetInsiderFeatures()
        ' Features come back as a string-keyed map with string values, e.g. "new-ribbon" to "1",
        ' and are also written to features.dat under SystemDataDir.
        Assert.Equal("1", features("new-ribbon"))
        Assert.True(File.Exists(Path.Combine(_fx.SystemDataDir, "features.dat")))
    End Sub

    <Fact>
    Public Sub Ping_OpensTheDatabaseCachesTheResultAndClearPingCacheForgetsIt()
        Dim client = _fx.Client()
        ' Clearing first drops results cached by earlier tests, so the first Ping here is run
        ' afresh.
        client.ClearPingCache()
        Dim consolidated = client.GetContactProfiles(1, ServiceFixture.CwsKey, Nothing).Profiles(0).Databases.First(Function(d) d.Publisher = "consolidated")
        Dim first = client.Ping(1, consolidated, False)
        Assert.Equal(BraberexClientService.PingStatus.OK, first.Status)
        ' An equal RunAt shows the second call returned the cached result. With True as the third
        ' argument, a new RunAt is expected.
        Assert.Equal(first.RunAt, client.Ping(1, consolidated, False).RunAt)
        Assert.NotEqual(first.RunAt, client.Ping(1, consolidated, True).RunAt)
        ' Profile 3's database cannot be opened.
        Assert.Equal(BraberexClientService.PingStatus.Unavailable, client.Ping(3, consolidated, False).Status)
        ' Results are kept in HKLM under SOFTWARE\WeldaVan\Database Pings, one subkey per profile
        ' and publisher, e.g. "1_consolidated".
        Assert.NotNull(Registry.LocalMachine.OpenSubKey("SOFTWARE\WeldaVan\Database Pings\1_consolidated"))

        client.ClearPingCache()
        ' ClearPingCache removes the whole Database Pings key, not only its subkeys.
        Assert.Null(Registry.LocalMachine.OpenSubKey("SOFTWARE\WeldaVan\Database Pings"))
    End Sub

    <Fact>
    Public Sub SetSupportElevator_AddsTheElevatedProfile()
        _fx.Client().GetContactProfiles(1, ServiceFixture.CwsKey, Nothing)
        ' The handler is constructed in-process, so SetSupportElevator and the profile list are
        ' checked on a local object rather than through the service host.
        Dim handler As New BraberexService.ProfileHandler()

        handler.SetSupportElevator(2)

        ' The in-process GetContactProfiles takes two arguments. After SetSupportElevator(2) it
        ' lists ids 1 then 2.
        Dim ids = handler.GetContactProfiles(1, ServiceFixture.CwsKey).Profiles.Select(Function(p) p.Id).ToArray()
        Assert.Equal({1, 2}, ids)
    End Sub

    <Fact>
    Public Sub InstallPlugins_RaisesInstallPluginsTriggered()
        Dim handler As New BraberexService.ProfileHandler()
        Dim raised = False
        AddHandler handler.InstallPluginsTriggered, Sub(s, e) raised = True
        handler.InstallPlugins()
        Assert.True(raised)
        ' The same call through the client must complete without a fault; its effect on the host
        ' is not checked.
        _fx.Client().InstallPlugins()
    End Sub
End Class
