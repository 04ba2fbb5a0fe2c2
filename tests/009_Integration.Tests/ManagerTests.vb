Imports System.Data.Odbc
Imports System.IO
Imports WeldaVan.Extensibility

''' <summary>
''' The Automation Manager's screens as its main form opens them, logged in (as the manager's login leaves the App) and
''' with a schedule plug-in registered as a SystemExtensions row in the extensions folder.
''' </summary>
Public Class ManagerTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _scheduleIds As New List(Of Integer)

    Public Sub New()
        ODataApi.EnsureStarted()
        Execute("delete from dba.system_extensions where extensionid = '" & UCase(TestScheduleExtension.Id) & "'")
        Execute("insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values ('" & UCase(TestScheduleExtension.Id) & "', 'Integration:ScheduleExtension', '" & TestScheduleExtension.Id & "', 0)")
        Dim folder = StandardRetrievalEngine.GetExtensionsFolderLocation()
        Directory.CreateDirectory(folder)
        ' Under the name the extension loader asks for (the assembly name lower-cased, ".DLL").
        File.Copy(GetType(TestScheduleExtension).Assembly.Location, Path.Combine(folder, "integration.tests.DLL"), True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each id In _scheduleIds
            For Each table In {"int_message", "int_schedulerun", "automationschedulesettings", "int_schedule"}
                Execute("delete from dba." & table & " where scheduleid = " & id)
            Next
        Next
        Execute("delete from dba.system_extensions where extensionid = '" & UCase(TestScheduleExtension.Id) & "'")
    End Sub

    ''' <summary>The main form with its extensions loaded, as after the manager's login.</summary>
    Private Function LoadedMainForm() As MainForm
        Dim form As New MainForm()
        form.LoadExtensions().Wait()
        Return form
    End Function

    Private Function Extension(form As MainForm) As ScheduleExtension
        Return DirectCast(GlobalSettings.ScheduleExtensionFactory.Extensions(UCase(TestScheduleExtension.Id)), ScheduleExtension)
    End Function

    <Fact>
    Public Sub NewSchedule_IsCreatedForTheSelectedExtensionAndListed()
        Using form = LoadedMainForm()
            Dim extensions = DirectCast(form.Controls.Find("lstExtensions", True).Single(), ListBox)
            extensions.SelectedItem = Extension(form)

            Using dialog As New NewScheduleForm()
                dialog.SetSchedule(Extension(form))
                dialog.Show()
                dialog.Controls.Find("txtDisplayName", True).Single().Text = "Manager schedule"
                dialog.Controls.Find("txtOperatingCompany", True).Single().Text = "UK"
                DirectCast(dialog.Controls.Find("cbOK", True).Single(), Button).PerformClick()
                Assert.Equal(DialogResult.OK, dialog.DialogResult)
            End Using
            Dim id = CInt(Scalar("select max(scheduleid) from dba.int_schedule where displayname = 'Manager schedule' and extensionid = '" & TestScheduleExtension.Id & "'"))
            _scheduleIds.Add(id)

            ' The schedules list of the selected extension (as the main form reloads it after "Add").
            extensions.SelectedIndex = -1
            extensions.SelectedItem = Extension(form)
            Dim list = DirectCast(form.Controls.Find("rvSchedules", True).Single(), WeldaVan.UI.DataWindow.ReportViewer)
            Assert.Contains("Manager schedule", Enumerable.Range(1, list.RowCount).Select(Function(r) CStr(list.GetItem(r, "int_schedule_displayname"))))
        End Using
    End Sub

    <Fact>
    Public Sub ScheduleScreen_RunOnce_RunsTheScheduleAndLogsTheRun()
        Using form = LoadedMainForm()
            Dim schedule = Extension(form).CreateNewSchedule("Manager run", "UK")
            Dim id = CInt(schedule.ScheduleItemID)
            _scheduleIds.Add(id)

            Using screen As New ScheduleForm()
                screen.SetScheduleItem(Extension(form).GetSchedule(CStr(id)))
                screen.Show()
                Application.DoEvents()
                DirectCast(screen.Controls.Find("cbRunOnce", True).Single(), Button).PerformClick()

                Dim until = Date.Now.AddSeconds(60)
                While Date.Now < until AndAlso Not "C".Equals(Scalar("select status from dba.int_schedulerun where scheduleid = " & id))
                    Application.DoEvents()
                    Threading.Thread.Sleep(100)
                End While
            End Using
            Assert.Equal("C", CStr(Scalar("select status from dba.int_schedulerun where scheduleid = " & id)))
            Assert.Equal("Service batch item ran", CStr(Scalar("select min(messagetext) from dba.int_message where scheduleid = " & id & " and messagetext = 'Service batch item ran'")))
        End Using
    End Sub

    Private Shared Function Scalar(sql As String) As Object
        Using conn As New OdbcConnection(ProfileService.ConnectionString)
            conn.Open()
            Using cmd As New OdbcCommand(sql, conn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Shared Sub Execute(sql As String)
        Scalar(sql)
    End Sub
End Class
