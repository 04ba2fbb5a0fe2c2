Imports System.Data.Odbc
Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' The schedule service as it runs here: mono-service with the schedule id, profile and publisher (mono-service hands the
''' process its own arguments, so the exe's path stands where the service's image path has -sid). It logs in as the
''' profile's saved login says (management service stand-in: accounts import login; profile service: the database),
''' loads the schedule's plug-in, runs the schedule on its timer and stops when its restart interval has passed.
''' </summary>
Public Class ScheduleServiceTests
    Private Const ScheduleId As Integer = 940401
    Private Const Token As String = "automation-004-token"
    Private Shared ReadOnly LockFile As String = Path.Combine(Path.GetTempPath(), "ZalbeZa.exe.lock")

    <Fact>
    Public Sub StartedForASchedule_RunsItLogsTheRunAndStopsForRestart()
        Dim workDir = Path.Combine(Path.GetTempPath(), "weldavan-004-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(workDir)
        Dim savedFramework = SetValues("SOFTWARE\WeldaVan\WeldaVanFramework", {{"LogFileLocation", Path.Combine(workDir, "automation.log")}, {"LogFileEnabled", "1"},
                                                                              {"LogFileExpiry", Date.Now.AddDays(1).ToString()}, {"SystemEnabledLogSections", "*"}, {"LogForSchedules", Nothing}})
        ' A restart interval of none: the service stops for restart after its first cycle.
        Dim savedIntegration = SetValues("SOFTWARE\WeldaVan\Integration", {{"Restart Interval", "00:00"}})
        Dim handler As New LoginHandler()
        Dim cacheFile = handler.GetCacheFileName()
        Dim cache = File.ReadAllBytes(cacheFile)
        Dim standIn As Process = Nothing, service As Process = Nothing
        Try
            Dim logins = handler.LoadProfiles()
            logins.Profiles.RemoveAll(Function(p) p.Id = 1)
            logins.Profiles.Add(New LoginHandler.Profile With {.Id = 1, .Name = "Automation", .Token = Token})
            handler.SaveProfiles(logins)
            ProfileService.EnsureStarted()
            ODataApi.EnsureStarted()
            SeedSchedule()
            Dim extensions = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WeldaVan Shared", "XML API", "Extensions")
            Directory.CreateDirectory(extensions)
            ' Under the name the extension loader asks for (the assembly name lower-cased, ".DLL").
            File.Copy(GetType(TestScheduleExtension).Assembly.Location, Path.Combine(extensions, "zalbeza.tests.DLL"), True)

            File.WriteAllText(Path.Combine(workDir, "profiles.json"), "{""Address"":""http://127.0.0.1:8734/BraberexManagementService.Controller.svc"",""Contacts"":[{""ContNo"":1,""CompNo"":""1"",""Profiles"":[{""Id"":1,""Name"":""Automation"",""Token"":""" & Token & """,""AccountsImportLogin"":{""username"":""dba"",""password"":""sql""},""Databases"":[{""Publisher"":""consolidated"",""Type"":""C"",""Connections"":{""odbc"":""DSN=WeldaVanCRM;{CREDENTIALS}""}}]}]}]}")
            standIn = Start(Path.Combine(RepoRoot(), "stubs", "BraberexManagementService", "bin", "Debug", "BraberexManagementService.exe"), """" & Path.Combine(workDir, "profiles.json") & """")
            WaitForPort(8734)

            ' The service ends itself with Process.Kill (OnStop), so mono-service leaves its lock file behind.
            File.Delete(LockFile)
            service = Start("/usr/lib/mono/4.5/mono-service.exe", """" & Path.Combine(RepoRoot(), "004_ZalbeZa", "src", "bin", "Debug", "ZalbeZa.exe") & """ " & ScheduleId & " -profile 1 -publisher consolidated")

            Assert.True(service.WaitForExit(120000), "the service did not stop")
            Using conn As New OdbcConnection(ProfileService.ConnectionString)
                conn.Open()
                Assert.Equal("C", CStr(Scalar(conn, "select status from dba.int_schedulerun where scheduleid = " & ScheduleId)))
                Dim messages = CStr(Scalar(conn, "select string_agg(messagetext, '|' order by messageid) from dba.int_message where scheduleid = " & ScheduleId))
                Assert.Contains("Service batch item ran", messages)
                Assert.Contains("due for a restart (interval)", messages)
            End Using
        Finally
            For Each p In {service, standIn}
                If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill()
            Next
            File.Delete(LockFile)
            File.WriteAllBytes(cacheFile, cache)
            SetValues("SOFTWARE\WeldaVan\WeldaVanFramework", savedFramework)
            SetValues("SOFTWARE\WeldaVan\Integration", savedIntegration)
            DeleteSchedule()
            Directory.Delete(workDir, True)
        End Try
    End Sub

    ''' <summary>A recurring schedule of the test plug-in, every minute all day, every day.</summary>
    Private Shared Sub SeedSchedule()
        DeleteSchedule()
        Using conn As New OdbcConnection(ProfileService.ConnectionString)
            conn.Open()
            Scalar(conn, "insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values ('" & UCase(TestScheduleExtension.Id) & "', 'Integration:ScheduleExtension', '" & TestScheduleExtension.Id & "', 0)")
            Scalar(conn, "insert into dba.int_schedule (scheduleid, displayname, extensionid, opco_code, runtype, interval, starttime, endtime, obsolete, runonmonday, runontuesday, runonwednesday, runonthursday, runonfriday, runonsaturday, runonsunday) " &
                         "values (" & ScheduleId & ", 'Service run', '" & TestScheduleExtension.Id & "', 'UK', '3', 1, '00:00', '23:59', 0, 1, 1, 1, 1, 1, 1, 1)")
        End Using
    End Sub

    Private Shared Sub DeleteSchedule()
        Using conn As New OdbcConnection(ProfileService.ConnectionString)
            conn.Open()
            For Each table In {"int_message", "int_schedulerun", "automationschedulesettings", "int_schedule"}
                Scalar(conn, "delete from dba." & table & " where scheduleid = " & ScheduleId)
            Next
            Scalar(conn, "delete from dba.system_extensions where extensionid = '" & UCase(TestScheduleExtension.Id) & "'")
        End Using
    End Sub

    Private Shared Function Scalar(conn As OdbcConnection, sql As String) As Object
        Using cmd As New OdbcCommand(sql, conn)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Sets the values (Nothing deletes one) and writes them through at once; returns the ones they replaced.</summary>
    Private Shared Function SetValues(key As String, values As String(,)) As String(,)
        Dim old(values.GetUpperBound(0), 1) As String
        Using k = Registry.LocalMachine.CreateSubKey(key)
            For i = 0 To values.GetUpperBound(0)
                old(i, 0) = values(i, 0)
                old(i, 1) = CStr(k.GetValue(values(i, 0)))
                If values(i, 1) Is Nothing Then k.DeleteValue(values(i, 0), False) Else k.SetValue(values(i, 0), values(i, 1))
            Next
            k.Flush()
        End Using
        Return old
    End Function

    ''' <summary>Starts a program in the test output folder, where the API's version-specific part and the extensions folder are.</summary>
    Private Shared Function Start(exe As String, args As String) As Process
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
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
End Class
