Imports WeldaVan.Database
Imports WeldaVan.Extensibility

''' <summary>
''' 024's import items on 015's import engine: rows of the Access Dimensions stand-in (schema dbo of the CRM database,
''' read through the CRM connection as the accounts database's proxy tables were) compared by key with the CRM's rows.
''' </summary>
Public Class ImportTests
    Implements IDisposable

    Private Const Opco As String = "T24"
    Private Const ExtensionId As String = "WELDAVAN.INTEGRATION.ACCESSDIMENSIONS.INTEGRATIONEXTENSION"
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        Cleanup()
        _manager.ExecuteNonQuery("insert into dbo.sys_currency_rec (currec_symbol, currec_iso_code, currec_name, currec_decimals) values ('T24E', 'EUR', 'Euro', 2), ('T24U', 'USD', 'US Dollar', 2), ('T24Y', 'JPY', 'Yen', 0)")
        _manager.ExecuteNonQuery("insert into dba.fcurrency (opco_code, fcurrcode, fcurrdesc, fcurrdec, obsolete) values (?, 'T24U', 'Dollar', 2, 0), (?, 'T24X', 'Gone', 2, 0), (?, 'T24Y', 'Yen', 0, 1)", Opco, Opco, Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from dba.system_extensions where extensionid = ?", ExtensionId)
        _manager.ExecuteNonQuery("delete from dbo.sys_currency_rec where currec_symbol like 'T24%'")
        _manager.ExecuteNonQuery("delete from dba.fcurrency where opco_code = ?", Opco)
    End Sub

    Private Function Currencies() As List(Of String)
        Dim result As New List(Of String)
        Using reader = _manager.ExecuteReader("select fcurrcode, fcurrdesc, obsolete from dba.fcurrency where opco_code = ? order by fcurrcode", Opco)
            While reader.Read()
                result.Add(reader.GetString(0) & " " & reader.GetString(1) & " " & reader.GetValue(2).ToString())
            End While
        End Using
        Return result
    End Function

    <Fact>
    Public Sub Currencies_InsertsNewUpdatesChangedRestoresReturnedAndMarksRemovedObsolete()
        Using item As New AccessDimensions.CurrenciesImportItem(_app, ConnectionModule.CRM) With {.OperatingCompany = Opco}
            item.Initialise()
            Dim errors As New List(Of String)
            AddHandler item.IntegrationError, Sub(s, e) errors.Add(e.ErrorObject.ToString())
            item.Start()
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"T24E Euro 0", "T24U US Dollar 0", "T24X Gone 1", "T24Y Yen 0"}, Currencies())
    End Sub

    <Fact>
    Public Sub Extension_LoadedByNameOffersTheItemsOfLicensedModulesOnly()
        _manager.ExecuteNonQuery("insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values (?, 'Integration:IntegrationExtension', 'WeldaVan.Integration.AccessDimensions.IntegrationExtension', 0)", ExtensionId)
        Dim folder As String = StandardRetrievalEngine.GetExtensionsFolderLocation()
        IO.Directory.CreateDirectory(folder)
        IO.File.Copy(GetType(AccessDimensions.IntegrationExtension).Assembly.Location, IO.Path.Combine(folder, "WeldaVan.Integration.AccessDimensions.dll"), True)

        Using factory As New ExtensionFactory("Integration:IntegrationExtension", _app)
            factory.Initialise()
            Dim extension = DirectCast(factory.GetExtension(ExtensionId), Integration.IntegrationExtension)
            Dim offered As List(Of BatchIntegrationItem) = extension.GetAvailableBatchItems()
            Assert.Equal(_app.GetPsSystem().IsModuleLicensed(PscrmModules.SalesLedgerIntegration), offered.Any(Function(i) TypeOf i Is AccessDimensions.SalesLedgerImportItem))
            Assert.Equal(_app.GetPsSystem().IsModuleLicensed(PscrmModules.ProductsAndPricing), offered.Any(Function(i) TypeOf i Is AccessDimensions.StockItemsImportItem))
        End Using
    End Sub
End Class
