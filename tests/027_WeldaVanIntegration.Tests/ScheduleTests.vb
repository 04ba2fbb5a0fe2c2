' Registers the test schedule plug-in as a dba.system_extensions row under the upper-cased
' TestScheduleExtension.Id, with that Id as the initialisation object. It copies the test assembly
' into the extensions folder so that ScheduleExtensionFactory can load the plug-in by name. Each
' fact calls Initialise on a factory before asking it for the extension, then works on schedules
' through it. Dispose removes the registration and then every row tied to a schedule of the
' extension, in the five schedule tables.
Imports WeldaVan.Database
Imports WeldaVan.Extensibility

''' <summary>
''' Schedules of an integration plug-in registered as a SystemExtensions row and loaded by name from the
''' extensions folder: created, listed, loaded, saved and removed through the OData API, and run once.
''' </summary>
Public Class ScheduleTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager
    Private ReadOnly _extensionId As String = UCase(TestScheduleExtension.Id)

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ' Deleting before inserting lets a run that follows an aborted one register the extension
        ' again without a duplicate row.
        _manager.ExecuteNonQuery("delete from dba.system_extensions where extensionid = ?", _extensionId)
        _manager.ExecuteNonQuery("insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values (?, ?, ?, 0)",
                                 _extensionId, "Integration:ScheduleExtension", TestScheduleExtension.Id)
        Dim folder As String = StandardRetrievalEngine.GetExtensionsFolderLocation()
        IO.Directory.CreateDirectory(folder)
        ' Overwriting allows the copy when an earlier test has already placed the file.
        ' ValidationTests copies the same assembly to the same name.
        IO.File.Copy(GetType(TestScheduleExtension).Assembly.Location, IO.Path.Combine(folder, "WeldaVan.Integration.Tests.dll"), True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.system_extensions where extensionid = ?", _extensionId)
        ' The subquery picks schedules from int_schedule, so that table comes last in the loop.
        ' Deleting it first would leave the other tables' rows unmatched and undeleted.
        Const Ours As String = " where scheduleid in (select scheduleid from dba.int_schedule where extensionid = ?)"
        For Each table In {"automationschedulesettings", "int_excludedbatchitem", "int_message", "int_schedulerun", "int_schedule"}
            _manager.ExecuteNonQuery("delete from dba." & table & Ours, TestScheduleExtension.Id)
        Next
    End Sub

    ''' <summary>
    ''' The factory must be initialised before GetExtension can find the registered extension by id.
    ''' </summary>
    Private Function LoadExtension(factory As ScheduleExtensionFactory) As ScheduleExtension
        factory.Initialise()
        Return DirectCast(factory.GetExtension(_extensionId), ScheduleExtension)
    End Function

    <Fact>
    Public Sub Schedules_AreCreatedListedLoadedSavedAndRemoved()
        Using factory As New ScheduleExtensionFactory(_app)
            Dim extension As ScheduleExtension = LoadExtension(factory)
            Dim id As String = extension.CreateNewSchedule("Nightly import", "UK").ScheduleItemID
            Assert.Contains(id, extension.GetAllSchedules().Select(Function(s) s.ScheduleItemID))

            Dim schedule As ScheduleItem = extension.GetSchedule(id)
            Assert.Equal("Nightly import", schedule.DisplayName)
            ' Without times or days yet, the range check reads the default times and answers no.
            Assert.False(schedule.IsWithinDateTimeRange())
            schedule.StartTime = New Date(2026, 1, 1, 7, 30, 0)
            schedule.EndTime = New Date(2026, 1, 1, 19, 0, 0)
            ' "Stock" is the third of the five items, which is why the reloaded flags read True,
            ' True, False, True, True.
            schedule.BatchIntegrationItems.Single(Function(i) i.GetTitle() = "Stock").GetIntegrationItemSettings().Active = False
            schedule.SaveSettings()

            Dim reloaded As ScheduleItem = extension.GetSchedule(id)
            Assert.Equal(New TimeSpan(7, 30, 0), reloaded.StartTime.TimeOfDay)
            Assert.Equal(New TimeSpan(19, 0, 0), reloaded.EndTime.TimeOfDay)
            Assert.Equal({True, True, False, True, True}, reloaded.BatchIntegrationItems.Select(Function(i) i.GetIntegrationItemSettings().Active))

            extension.RemoveSchedule(id)
            ' A second, newly initialised factory lists the schedules again, so the check does not
            ' rest on the first factory's list.
            Using fresh As New ScheduleExtensionFactory(_app)
                Assert.DoesNotContain(id, LoadExtension(fresh).GetAllSchedules().Select(Function(s) s.ScheduleItemID))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RunOnce_RunsTheActiveItemsInOrderAndLogsTheRunAndItsMessages()
        Dim id As Integer
        Using factory As New ScheduleExtensionFactory(_app)
            Dim schedule As ScheduleItem = LoadExtension(factory).CreateNewSchedule("Run once", "UK")
            ' Schedule ids are numeric strings; the run and the SQL below use the integer.
            id = CInt(schedule.ScheduleItemID)
            schedule.BatchIntegrationItems.Single(Function(i) i.GetTitle() = "Stock").GetIntegrationItemSettings().Active = False
            ' Here the item's own settings are saved, without the schedule's SaveSettings, so the
            ' run must read the item's Active flag from what that call stored.
            schedule.BatchIntegrationItems.Single(Function(i) i.GetTitle() = "Stock").GetIntegrationItemSettings().SaveSettings()
        End Using
        _manager.ExecuteNonQuery("insert into dba.int_excludedbatchitem (scheduleid, name) values (?, ?)", id, "WeldaVan.Integration.Tests.Discounts")
        ' Quote 92702 is the one the "Orders" item reports as refused. The delete clears a row
        ' left by an aborted run so the insert cannot collide.
        _manager.ExecuteNonQuery("delete from dba.quotehdr where quoteno = 92702")
        _manager.ExecuteNonQuery("insert into dba.quotehdr (quoteno, opco_code, value) values (92702, 'UK', 5000)")

        ' The run loads the schedule anew from the database, so it sees the saved Stock flag and
        ' the exclusion row.
        Dim run As ScheduleItem = ScheduleExtensionFactory.GetScheduleItem(id, _app)
        ' The run finishes asynchronously. The completion event releases the wait, and the
        ' 60-second bound turns a hang into a failed assertion.
        Dim completed As New Threading.ManualResetEventSlim()
        AddHandler run.ScheduleCompleted, Sub() completed.Set()
        run.StartOneOffSchedule()
        Assert.True(completed.Wait(TimeSpan.FromSeconds(60)), "The run did not complete")

        Assert.Equal("C", CStr(_manager.ExecuteScalar("select status from dba.int_schedulerun where scheduleid = ?", id)))
        Dim messages As New List(Of String)
        ' Ordering by messageid gives the messages in the order they were logged; only information
        ' and error types are read.
        Using reader = _manager.ExecuteReader("select messagetype, messagetext from dba.int_message where scheduleid = ? and messagetype in ('I', 'E') order by messageid", id)
            While reader.Read()
                messages.Add(reader.GetString(0) & ": " & reader.GetString(1))
            End While
        End Using
        Dim imported As Integer = messages.IndexOf("I: Currencies imported")
        Dim failed As Integer = messages.FindIndex(Function(m) m.StartsWith("E: ") AndAlso m.Contains("The price list could not be read"))
        ' The range holds only if the Currencies message exists and comes before the Prices error.
        ' For example, imported 0 and failed 1 pass, but imported -1 (missing) fails.
        Assert.InRange(imported, 0, failed - 1)
        Assert.DoesNotContain(messages, Function(m) m.Contains("Stock") OrElse m.Contains("Discounts"))
        ' The quote whose confirmation the core refused is put on hold under the logged error's id.
        Dim refused = _manager.ExecuteScalar("select messageid from dba.int_message where scheduleid = ? and messagetext = 'The order could not be confirmed'", id)
        ' The hold text is "COREFAILURE: " followed by the id of the message the Orders item
        ' logged.
        Assert.Equal("COREFAILURE: " & CStr(refused), CStr(_manager.ExecuteScalar("select pluginonhold from dba.quotehdr where quoteno = 92702")))
        ' Dispose does not touch dba.quotehdr, so the fact removes its own quote.
        _manager.ExecuteNonQuery("delete from dba.quotehdr where quoteno = 92702")
    End Sub
End Class
