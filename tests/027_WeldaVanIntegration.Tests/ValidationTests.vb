' Runs the test integration extension's validation item against a registered extension row. The
' constructor clears leftovers through Dispose, registers TestIntegrationExtension under its
' upper-cased id, and copies the test assembly into the extensions folder for ExtensionFactory to
' load. The fact runs the item, applies only the prioritised solutions, and runs it again. Dispose
' also deletes the schedule extension row, because the Register solution inserts that row. The
' assembly disables parallel runs, so this does not collide with ScheduleTests, which registers
' the same row.
Imports WeldaVan.Database
Imports WeldaVan.Extensibility
Imports WeldaVan.Integration.Validation

''' <summary>
''' The validation items an integration extension offers, run as the Automation Manager's validation wizard runs
''' them (009 RunTestsPage): each item runs, its errors are listed, the solutions marked for automatic use are
''' applied in priority order and the item runs again.
''' </summary>
Public Class ValidationTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager
    Private ReadOnly _extensionId As String = UCase(TestIntegrationExtension.Id)

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ' Removes a schedule extension row left by ScheduleTests or an earlier run, so the first
        ' Run finds the error the fact expects.
        Dispose()
        _manager.ExecuteNonQuery("insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values (?, 'Integration:IntegrationExtension', ?, 0)",
                                 _extensionId, TestIntegrationExtension.Id)
        Dim folder As String = StandardRetrievalEngine.GetExtensionsFolderLocation()
        IO.Directory.CreateDirectory(folder)
        IO.File.Copy(GetType(TestIntegrationExtension).Assembly.Location, IO.Path.Combine(folder, "WeldaVan.Integration.Tests.dll"), True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.system_extensions where extensionid in (?, ?)", _extensionId, UCase(TestScheduleExtension.Id))
    End Sub

    <Fact>
    Public Sub ValidationItems_RunReportTheirErrorsAndTheAutomaticSolutionClearsThem()
        Using factory As New ExtensionFactory("Integration:IntegrationExtension", _app)
            factory.Initialise()
            Dim extension = DirectCast(factory.GetExtension(_extensionId), IntegrationExtension)
            ' GetValidationItems is declared as IEnumerable; the cast relies on the plug-in
            ' returning a List with exactly one item.
            Dim item As ValidationItem = CType(extension.GetValidationItems(), List(Of ValidationItem)).Single()

            item.Run()
            Dim found As ValidationErrorItem = item.ErrorList.Single()
            Assert.Equal(ErrorSeverity.CriticalError, found.Severity)
            ' Only solutions with a priority above zero run, lowest first, which here is
            ' "Register" alone. "Ask" sets no priority, and applying it would throw.
            For Each solution In found.AvailableSolutions.Where(Function(s) s.AutoApplyPriority > 0).OrderBy(Function(s) s.AutoApplyPriority)
                solution.ApplySolution()
            Next
            ' The second run finds the row that "Register" inserted, so ErrorList is empty.
            item.Run()
            Assert.Empty(item.ErrorList)
        End Using
    End Sub
End Class
