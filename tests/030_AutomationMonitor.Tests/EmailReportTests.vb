' Tests the monitor's scheduled e-mail report end to end, from database rows to a mail file. The
' test starts the stub management service with a mail pickup folder, seeds one schedule with a
' finished run that has an error and a run that is still open, and runs the profile's
' SendEmailReport on its own thread. It then waits for a single mail file, decodes it, and checks
' the report lines. Its Finally block stops the stub, deletes the seeded rows and removes the work
' folder whatever the outcome.
Imports System.Data.Odbc
Imports System.IO
Imports System.Net.Sockets
Imports AutomationMonitor

''' <summary>
''' The monitor's e-mail report for a profile: its own report thread gathers the schedules' runs from the
''' CRM database (connection through the profile service) and sends them through the management service's
''' SendEmail, here its stand-in (stubs/BraberexManagementService), which drops the mail into a folder.
''' </summary>
Public Class EmailReportTests
    Private Const ManagementAddress As String = "http://127.0.0.1:8734/BraberexManagementService.Controller.svc"

    <Fact>
    Public Sub SendEmailReport_SendsTheRunsOfTheProfileThroughTheManagementService()
        Dim workDir = Path.Combine(Path.GetTempPath(), "weldavan-030-" & Guid.NewGuid().ToString("N"))
        Dim mailDir = Path.Combine(workDir, "mail")
        Directory.CreateDirectory(mailDir)
        ' MailPickupDirectory makes the stub write each mail it is sent as a file in mailDir,
        ' which is the only place the test reads the mail from.
        File.WriteAllText(Path.Combine(workDir, "profiles.json"), "{""Address"":""" & ManagementAddress & """,""MailPickupDirectory"":""" & mailDir & """}")
        ' The profile service comes up before the stub starts. ProfileService.ConnectionString is
        ' used below for the seed rows.
        ProfileService.EnsureStarted()
        ' Port 8734 may still be held by another test's stub.
        WaitForPortFree(8734)
        Dim standIn = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(RepoRoot(), "stubs", "BraberexManagementService", "bin", "Debug", "BraberexManagementService.exe") & """ """ & Path.Combine(workDir, "profiles.json") & """") With {.UseShellExecute = False})
        Try
            WaitForPort(8734)
            SeedRuns()

            ' Profile "1" on the consolidated publisher, with a six-hour interval. As the
            ' GetSubject test shows, thresholds this high put a memory suffix on the subject only
            ' at that much memory use.
            Dim profile As New MonitorProfile("1", New MonitorConfig With {.MemoryWarning = New Threshold("99%"), .MemoryCritical = New Threshold("100%")}) With {
                .Publisher = "consolidated", .SendEmails = True, .EmailAddresses = {"ops@example.com"}, .EmailInterval = TimeSpan.FromHours(6)}
            ' A background thread cannot keep the test host alive if SendEmailReport does not
            ' return.
            Dim worker As New Threading.Thread(AddressOf profile.SendEmailReport) With {.IsBackground = True}
            worker.Start()

            Dim until = Date.Now.AddSeconds(60)
            ' The loop ends at the first file or after 60 seconds. Assert.Single then fails on no
            ' mail or on more than one.
            While Date.Now < until AndAlso Directory.GetFiles(mailDir).Length = 0
                Threading.Thread.Sleep(200)
            End While
            Dim mail = Assert.Single(Directory.GetFiles(mailDir))
            ' This undoes quoted-printable soft line breaks ("=" at a line end) and the "=3D"
            ' encoding of "=", so the asserted phrases are not split or escaped.
            Dim text = File.ReadAllText(mail).Replace("=" & vbCrLf, "").Replace("=3D", "=")

            Assert.Contains("To: ops@example.com", text)
            Assert.Contains("<span>Machine: ", text)
            Assert.Contains("Automation Monitor Run Report", text)
            ' This is the display name, the schedule id in brackets, and the extension
            ' description, all as seeded by SeedRuns.
            Assert.Contains("Schedule Monitor Test (9301) Monitor Test Extension", text)
            ' This comes from run 930102: status 'A' with no end, started five hours ago, on a
            ' schedule whose interval is 60.
            Assert.Contains("Current run is taking longer than expected", text)
            ' This comes from run 930101: status 'C', with one message of type 'E'.
            Assert.Contains("Completed with errors", text)
            Assert.Contains("Test Company (T30)", text)
        Finally
            ' The stub is stopped before the rows and the folder are removed.
            If Not standIn.HasExited Then standIn.Kill()
            standIn.WaitForExit(5000)
            DeleteRuns()
            Directory.Delete(workDir, True)
        End Try
    End Sub

    ''' <summary>
    ''' Rows naming schedule 9301 are deleted before the schedule itself, and the schedule before
    ''' the company and the extension it names. All five statements go in one command.
    ''' </summary>
    Private Shared Sub DeleteRuns()
        Using conn As New OdbcConnection(ProfileService.ConnectionString)
            conn.Open()
            Execute(conn, "delete from dba.int_message where scheduleid = 9301; delete from dba.int_schedulerun where scheduleid = 9301; " &
                    "delete from dba.int_schedule where scheduleid = 9301; delete from dba.homecurrency where opco_code = 'T30'; " &
                    "delete from dba.system_extensions where extensionid = 'monitor.test.extension'")
        End Using
    End Sub

    ''' <summary>One schedule: a run completed an hour ago with an error, and a run going on for five hours.</summary>
    Private Shared Sub SeedRuns()
        ' Rows left over from an interrupted run are cleared first, so the fixed ids below cannot
        ' collide.
        DeleteRuns()
        Using conn As New OdbcConnection(ProfileService.ConnectionString)
            conn.Open()
            Execute(conn, "insert into dba.homecurrency (opco_code, opco_desc) values ('T30', 'Test Company')")
            Execute(conn, "insert into dba.system_extensions (extensionid, applicationname, initialisationobject, description) values ('monitor.test.extension', 'Integration:ScheduleExtension', 'Monitor.Test.ScheduleExtension', 'Monitor Test Extension')")
            Execute(conn, "insert into dba.int_schedule (scheduleid, displayname, extensionid, opco_code, interval) values (9301, 'Monitor Test', 'monitor.test.extension', 'T30', 60)")
            ' "end" is quoted as an identifier. The run started 90 minutes ago and ended 60
            ' minutes ago, so it is complete and 30 minutes long.
            Execute(conn, "insert into dba.int_schedulerun (runid, scheduleid, start, ""end"", status) values (930101, 9301, current_timestamp - interval '90 minutes', current_timestamp - interval '60 minutes', 'C')")
            Execute(conn, "insert into dba.int_message (messageid, scheduleid, runid, messagetype, messagetext) values (930101, 9301, 930101, 'E', 'failed')")
            ' No end time is given, so this run is still open after five hours.
            Execute(conn, "insert into dba.int_schedulerun (runid, scheduleid, start, status) values (930102, 9301, current_timestamp - interval '5 hours', 'A')")
        End Using
    End Sub

    Private Shared Sub Execute(conn As OdbcConnection, sql As String)
        Using cmd As New OdbcCommand(sql, conn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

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

    Private Shared Function RepoRoot() As String
        Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not Directory.Exists(Path.Combine(dir.FullName, "stubs"))
            dir = dir.Parent
        End While
        Return dir.FullName
    End Function
End Class
