' Tests the monitor service and its helpers. Two tests run AutomationMonitor.exe under
' mono-service, with the registry and config file set per run by ServiceRun. The others call
' EmailBuilder.GetSubject, ConfigReader and Threshold directly. ServiceRun saves every registry
' value before changing it, starts the stub management service when mail is needed, and exposes
' the log and the mail folder for polling. Dispose kills the processes, puts the saved values back
' in reverse order and deletes the folder. The assembly attribute turns off test parallelisation,
' so these registry values, port 8734 and the shared static flags are used by one test at a time.
Imports System.IO
Imports Microsoft.Win32
Imports AutomationMonitor

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The monitor as a Windows service, started the way it runs here (mono-service), with its configuration file
''' (registry AutomationMonitorConfigLocation), log folder and log sections set as an installation sets them.
''' </summary>
Public Class MonitorServiceTests
    ''' <summary>
    ''' Shared keys: ServiceRun changes values under both of them and restores them on Dispose.
    ''' </summary>
    Private Const IntegrationKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration"
    Private Const FrameworkKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\WeldaVanFramework"

    <Fact>
    Public Sub OnStart_LogsSetsTheRunningFlagAndTheServiceScanFailsCleanly()
        ' The flag starts at "0", so the first start must not report an earlier unclean stop.
        Using run As New ServiceRun("[settings]" & vbLf & "memwarning=80%" & vbLf & "memcritical=95%", runningFlag:="0")
            ' The scan's failure message is the last step awaited. Once it appears, the start
            ' messages before it are already in the log.
            run.WaitFor(Function() run.Log.Contains("Service robustness checks failed"))

            Assert.Contains("Monitor service running", run.Log)
            ' The scan needs a service control manager (none here): logged, and the service runs on.
            Assert.Contains("NotImplementedException", run.Log)
            Assert.False(run.Service.HasExited)
            Assert.DoesNotContain("Running flag already set", run.Log)

            ' Ended without OnStop (killed): the running flag it set tells the next start. (Mono writes a registry
            ' change out to its files a few seconds after it is made.)
            Threading.Thread.Sleep(5000)
            ' The service is killed without OnStop, so the flag set by the first start stays "1"
            ' for the second start.
            run.Restart()
            run.WaitFor(Function() run.Log.Contains("Running flag already set"))
            Assert.Contains("Running flag already set, service did not shut down correctly previously", run.Log)
        End Using
    End Sub

    <Fact>
    Public Sub OnStart_AfterAnUnexpectedShutdown_SendsTheCrashEmailToTheProfile()
        ' The profile service comes up before the monitor starts, which is needed for profile 1's
        ' crash mail.
        ProfileService.EnsureStarted()
        Dim config = "[settings]" & vbLf & "memwarning=99%" & vbLf & "memcritical=100%" & vbLf &
                     "[1-settings]" & vbLf & "publisher=consolidated" & vbLf & "username=dba" & vbLf & "password=sql" & vbLf & "sendemails=1" & vbLf &
                     "[1-emails]" & vbLf & "ops@example.com"
        ' A preset flag of "1" stands for a previous start that never reached OnStop. The stub
        ' collects the mail in WorkDir\mail.
        Using run As New ServiceRun(config, runningFlag:="1", withManagementService:=True)
            run.WaitFor(Function() run.Mails.Any(Function(m) m.Contains("Unexpected Shutdown")))

            Dim mail = run.Mails.First(Function(m) m.Contains("Unexpected Shutdown"))
            Assert.Contains("To: ops@example.com", mail)
            Assert.Contains("was not reset on last stop", mail)
            Assert.Contains("Running flag already set", run.Log)
        End Using
    End Sub

    <Fact>
    Public Sub GetSubject_MemoryThresholdsDecideWarningAndCritical()
        ' Each call builds a new config, but GetSubject also sets ServiceRobustness's shared
        ' flags, so every flag assert checks the call just before it.
        Dim subject = Function(warning As String, critical As String) EmailBuilder.GetSubject("Report", New MonitorConfig With {.MemoryWarning = New Threshold(warning), .MemoryCritical = New Threshold(critical)})

        ' At 0% both limits are reached, and critical wins over warning.
        Assert.Equal("Report - Memory CRITICAL", subject("0%", "0%"))
        Assert.True(ServiceRobustness.IsCritical)
        ' Any process uses more than 1KB, so the warning applies, while 101% of memory can never
        ' be reached.
        Assert.Equal("Report - Memory Warning", subject("1KB", "101%"))
        Assert.False(ServiceRobustness.IsCritical)
        Assert.Equal("Report", subject("101%", "101%"))
        Assert.False(ServiceRobustness.IsWarning)
    End Sub

    <Fact>
    Public Sub ConfigReader_ReadsPaddedHeadersRepeatedSectionsAndRepeatedKeys()
        Dim file = Path.GetTempFileName()
        ' The header is padded and capitalised, "publisher" is given twice in different case, and
        ' "[1-settings]" appears twice.
        IO.File.WriteAllText(file, " [1-Settings] " & vbLf & "publisher=one" & vbLf & "Publisher=two" & vbLf & "[1-emails]" & vbLf & "ops@example.com" & vbLf & "[1-settings]" & vbLf & "username=dba")
        Try
            Dim config As New ConfigReader(file)
            config.Read()

            ' A later duplicate key, whatever its case, overwrites the earlier one, and the
            ' section name matches without case or padding.
            Assert.Equal("two", config.GetValue("1-settings", "publisher", ""))
            Assert.Equal("dba", config.GetValue("1-settings", "username", ""))
            ' A line without "=" in a section is stored under its index, here "0".
            Assert.Equal("ops@example.com", config.GetValue("1-emails", "0", ""))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub Threshold_ReadsAUnitAfterASpaceTerabytesAndLargeByteCounts()
        ' 1L << 30 is 1 GiB and 16L << 30 is 16 GiB. "8 GB", with a space, is not passed at 1 GiB
        ' but is passed at 9 GiB.
        Assert.False(New Threshold("8 GB").IsOverThreshold(1L << 30, 16L << 30))
        Assert.True(New Threshold("8 GB").IsOverThreshold(9L << 30, 16L << 30))
        Assert.False(New Threshold("1TB").IsOverThreshold(9L << 30, 16L << 30))
        ' 3000000000 is above Int32.MaxValue (2147483647), so it only works if the count is read
        ' as a Long. One byte under it is not over.
        Assert.False(New Threshold("3000000000").IsOverThreshold(2999999999L, 16L << 30))
    End Sub

    ''' <summary>One run of the service under mono-service; puts the registry values it changed back.</summary>
    Private Class ServiceRun
        Implements IDisposable

        Public ReadOnly WorkDir As String = Path.Combine(Path.GetTempPath(), "weldavan-030-" & Guid.NewGuid().ToString("N"))
        Public Service As Process
        Private ReadOnly _standIn As Process
        ''' <summary>
        ''' Each entry holds a key, a value name and the value it had before, with Nothing when
        ''' there was none, for restoring in Dispose.
        ''' </summary>
        Private ReadOnly _saved As New List(Of Tuple(Of String, String, Object))

        Public Sub New(config As String, runningFlag As String, Optional withManagementService As Boolean = False)
            Directory.CreateDirectory(WorkDir)
            File.WriteAllText(Path.Combine(WorkDir, "monitorconfig.ini"), config)
            ' The log folder is also WorkDir, which is where the Log property reads from.
            SetValue(IntegrationKey, "AutomationMonitorConfigLocation", Path.Combine(WorkDir, "monitorconfig.ini"))
            SetValue(IntegrationKey, "LogFileLocation", WorkDir)
            SetValue(IntegrationKey, "AutomationMonitorRunning", runningFlag)
            ' A value of Nothing deletes the value, so profile 1 on "consolidated" starts with no
            ' last-email value from an earlier run.
            SetValue(IntegrationKey, "AutomationMonitorLastEmail {Profile='1';Publisher='consolidated'}", Nothing)
            SetValue(FrameworkKey, "SystemEnabledLogSections", "automationmonitor")

            If withManagementService Then
                ' The stub writes mails into WorkDir\mail, the folder the Mails property reads.
                File.WriteAllText(Path.Combine(WorkDir, "profiles.json"), "{""Address"":""http://127.0.0.1:8734/BraberexManagementService.Controller.svc"",""MailPickupDirectory"":""" & Path.Combine(WorkDir, "mail") & """}")
                _standIn = Start(Path.Combine(RepoRoot(), "stubs", "BraberexManagementService", "bin", "Debug", "BraberexManagementService.exe"), """" & Path.Combine(WorkDir, "profiles.json") & """")
                WaitForPort(8734)
            End If
            ' The service starts only after every registry value is flushed and, when needed, the
            ' stub is listening.
            Service = StartService()
        End Sub

        Public ReadOnly Property Log As String
            Get
                ' The log name is fixed. An empty string before the file exists lets the WaitFor
                ' conditions call Contains safely.
                Dim file = Path.Combine(WorkDir, "Service (-1001).log")
                Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
            End Get
        End Property

        Public ReadOnly Property Mails As IEnumerable(Of String)
            Get
                Dim dir = Path.Combine(WorkDir, "mail")
                If Not Directory.Exists(dir) Then Return {}
                ' Every file is read again on each call and decoded the same way as in
                ' EmailReportTests (soft line breaks and "=3D").
                Return Directory.GetFiles(dir).Select(Function(f) File.ReadAllText(f).Replace("=" & vbCrLf, "").Replace("=3D", "=")).ToList()
            End Get
        End Property

        Public Sub WaitFor(condition As Func(Of Boolean))
            ' It returns quietly after 60 seconds, so the assert that follows reports what was
            ' missing.
            Dim until = Date.Now.AddSeconds(60)
            While Date.Now < until AndAlso Not condition()
                Threading.Thread.Sleep(200)
            End While
        End Sub

        ''' <summary>Kills the service (no OnStop, as in a crash) and starts it again.</summary>
        Public Sub Restart()
            Service.Kill()
            Service.WaitForExit(5000)
            ' The lock file passed with -l is left behind by the killed process and is removed
            ' before the next start.
            File.Delete(Path.Combine(WorkDir, "monitor.lock"))
            Service = StartService()
        End Sub

        Private Function StartService() As Process
            Dim bin = Path.Combine(RepoRoot(), "030_AutomationMonitor", "src", "bin", "Debug")
            ' -l gives the lock file and -d the folder that AutomationMonitor.exe is loaded from.
            Return Start("/usr/lib/mono/4.5/mono-service.exe", "-l:""" & Path.Combine(WorkDir, "monitor.lock") & """ -d:""" & bin & """ AutomationMonitor.exe")
        End Function

        Private Sub SetValue(key As String, name As String, value As String)
            ' The old value is recorded before the first write, so Dispose can restore it.
            _saved.Add(Tuple.Create(key, name, Registry.GetValue(key, name, Nothing)))
            Put(key, name, value)
        End Sub

        ''' <summary>Written through at once: Mono keeps the registry in files, which the service reads at its start.</summary>
        Private Shared Sub Put(key As String, name As String, value As Object)
            ' The "HKEY_LOCAL_MACHINE\" prefix is cut off to get the subkey path, which is then
            ' created if it is missing.
            Using k = Registry.LocalMachine.CreateSubKey(key.Substring("HKEY_LOCAL_MACHINE\".Length))
                ' Nothing means delete. With False, deleting a value that does not exist raises no
                ' error, so restoring an absent value also works.
                If value Is Nothing Then k.DeleteValue(name, False) Else k.SetValue(name, value)
                k.Flush()
            End Using
        End Sub

        Private Function Start(exe As String, args As String) As Process
            Dim info As New ProcessStartInfo("mono", """" & exe & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .WorkingDirectory = WorkDir}
            info.EnvironmentVariables("MONO_IOMAP") = "all"
            Dim p = Process.Start(info)
            ' Its output is read off (a full pipe would stop it).
            p.BeginOutputReadLine()
            p.BeginErrorReadLine()
            Return p
        End Function

        Private Shared Sub WaitForPort(port As Integer)
            Dim until = Date.Now.AddSeconds(30)
            Do
                Try
                    Using c As New Net.Sockets.TcpClient("127.0.0.1", port)
                        Return
                    End Using
                Catch ex As Net.Sockets.SocketException When Date.Now < until
                    Threading.Thread.Sleep(200)
                End Try
            Loop
        End Sub

        Private Shared Function RepoRoot() As String
            Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            While Not Directory.Exists(Path.Combine(dir.FullName, "stubs"))
                dir = dir.Parent
            End While
            Return dir.FullName
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The service is killed before the stub, and errors are swallowed, so the registry is
            ' still restored.
            For Each p In {Service, _standIn}
                Try
                    If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill()
                    p?.WaitForExit(5000)
                Catch
                End Try
            Next
            ' Reverse order means that if one value was set twice, the value saved first, the
            ' original one, is written last.
            For Each saved In Enumerable.Reverse(_saved)
                Put(saved.Item1, saved.Item2, saved.Item3)
            Next
            Try
                Directory.Delete(WorkDir, True)
            Catch
            End Try
        End Sub
    End Class
End Class
