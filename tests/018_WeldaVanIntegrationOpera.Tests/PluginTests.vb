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
End Class
