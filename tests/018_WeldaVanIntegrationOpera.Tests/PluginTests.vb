Imports WeldaVan.Database
Imports WeldaVan.Extensibility

''' <summary>
''' 018 as the CRM loads it: its schedule extension registered by name (rows/103_opera.sql) gives schedules whose items
''' are the Opera extension's (the licensed modules' imports, and always the stock lists, nominal and order
''' confirmation), and the validation wizard's "Opera Connections" item checks each Opera connection.
''' </summary>
Public Class OperaPluginTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        EnsureOperaConnection(_manager)
        Cleanup()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from opera.iparm where ip_key = 'O95'")
    End Sub

    <Fact>
    Public Sub ScheduleExtension_LoadedByNameOffersTheOperaItemsOfLicensedModules()
        Dim items As List(Of BatchIntegrationItem)
        Using factory As New ExtensionFactory("Integration:ScheduleExtension", _app)
            factory.Initialise()
            Dim extension = DirectCast(factory.GetExtension("WeldaVan.Integration.Opera.OperaScheduleExtension"), ScheduleExtension)
            items = extension.GetNewScheduleItemInstance().GetAvailableBatchItems()
        End Using
        Assert.Contains(items, Function(i) TypeOf i Is Opera.OperaNominal)
        Assert.Contains(items, Function(i) TypeOf i Is Opera.OperaOrderConfirmationItem)
        Assert.Equal(_app.GetPsSystem().IsModuleLicensed(ImportModules.MultipleCurrencies), items.Any(Function(i) TypeOf i Is Opera.OperaFCurrency))
        Assert.Equal(_app.GetPsSystem().IsModuleLicensed(ImportModules.SalesLedgerManagement), items.Any(Function(i) TypeOf i Is Opera.OperaSalesLedger))
    End Sub

    <Fact>
    Public Sub ConnectionValidation_ReadsEachConnectionsParametersAndReportsOneThatCannotConnect()
        _manager.ExecuteNonQuery("insert into opera.iparm (ip_key, ip_invno, ip_credno) values ('O95', 'O9I002', 'O9C002')")
        ' O95OPERA reaches the stand-in's data; O95NODATA's data path names no data source (OperaData).
        Dim validation As New Opera.ConnectionValidationItem(_app)
        validation.Run()
        Assert.Equal({"Unable to connect to Pegasus Opera"}, validation.ErrorList.Select(Function(e) e.ErrorTitle))
    End Sub

    <Fact>
    Public Sub ConnectionFactory_GivesAnOperaConnectionTheLibraryTheAutomationManagerRegistered()
        ' As 009's Register Extension leaves it: the library under <extensions>\WeldaVan\<assembly>\ (none in the folder
        ' itself, where the shipped row looks) and a row of its own, id in the class's case; the validation item casts
        ' the connection factory's manager to its OperaDBConnection.
        Const id As String = "WeldaVan.Integration.Opera.OperaIntegrationExtension"
        Dim plugin As Reflection.Assembly = GetType(Opera.OperaIntegrationExtension).Assembly
        Dim folder As String = StandardRetrievalEngine.GetExtensionsFolderLocation()
        Dim registered As String = IO.Path.Combine(folder, "WeldaVan", plugin.GetName().Name)
        IO.File.Delete(IO.Path.Combine(folder, plugin.GetName().Name & ".dll"))
        IO.Directory.CreateDirectory(registered)
        IO.File.Copy(plugin.Location, IO.Path.Combine(registered, plugin.GetName().Name & ".dll"), True)
        Dim added As Integer = _manager.ExecuteNonQuery("insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values (?, 'Integration:IntegrationExtension', ?, 0) on conflict do nothing", id, "WeldaVan\WeldaVan.Integration.Opera\" & id)
        Try
            Using factory As New ConnectionFactory(_app)
                Assert.IsType(Of Opera.OperaDBConnection)(factory.GetConnectionManager("O95OPERA"))
            End Using
        Finally
            If added = 1 Then _manager.ExecuteNonQuery("delete from dba.system_extensions where extensionid = ?", id)
            IO.Directory.Delete(registered, True)
        End Try
    End Sub
End Class
