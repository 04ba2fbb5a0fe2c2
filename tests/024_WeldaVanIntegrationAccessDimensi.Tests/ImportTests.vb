Imports WeldaVan.Database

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
        _manager.ExecuteNonQuery("insert into dbo.sys_vat_codes (vat_code, vat_description, vat_rate) values ('T4S', 'Standard', 20), ('T4Z', 'Zero', 0)")
        _manager.ExecuteNonQuery("insert into dba.vatrate (opco_code, taxcode, description, rate) values (?, 'T4S', 'Std', 17.5), (?, 'T4X', 'Old', 5)", Opco, Opco)
        _manager.ExecuteNonQuery("insert into dba.fcurrency (opco_code, fcurrcode, fcurrdesc, fcurrdec, obsolete) values (?, 'T24U', 'Dollar', 2, 0), (?, 'T24X', 'Gone', 2, 0), (?, 'T24Y', 'Yen', 0, 1)", Opco, Opco, Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from dba.system_extensions where extensionid = ?", ExtensionId)
        _manager.ExecuteNonQuery("delete from dbo.sys_currency_rec where currec_symbol like 'T24%'")
        _manager.ExecuteNonQuery("delete from dba.fcurrency where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dbo.sys_vat_codes where vat_code like 'T4%'")
        _manager.ExecuteNonQuery("delete from dba.vatrate where opco_code = ?", Opco)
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
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"T24E Euro 0", "T24U US Dollar 0", "T24X Gone 1", "T24Y Yen 0"}, Currencies())
    End Sub

    <Fact>
    Public Sub VatRates_InsertsNewUpdatesChangedAndDeletesRemoved()
        Using item As New AccessDimensions.VatRatesImportItem(_app, ConnectionModule.CRM) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim rates As New List(Of String)
        Using reader = _manager.ExecuteReader("select taxcode, description, rate from dba.vatrate where opco_code = ? order by taxcode", Opco)
            While reader.Read()
                rates.Add(reader.GetString(0) & " " & reader.GetString(1) & " " & CDec(reader.GetValue(2)).ToString("0.##"))
            End While
        End Using
        Assert.Equal({"T4S Standard 20", "T4Z Zero 0"}, rates)
    End Sub

    <Fact>
    Public Sub Extension_LoadedByNameOffersTheItemsOfLicensedModulesOnly()
        Dim offered As List(Of BatchIntegrationItem) = OfferedItems(_app, ExtensionId, "WeldaVan.Integration.AccessDimensions.IntegrationExtension", GetType(WeldaVan.Integration.AccessDimensions.IntegrationExtension).Assembly)
        Assert.Equal(_app.GetPsSystem().IsModuleLicensed(PscrmModules.SalesLedgerIntegration), offered.Any(Function(i) TypeOf i Is AccessDimensions.SalesLedgerImportItem))
        Assert.Equal(_app.GetPsSystem().IsModuleLicensed(PscrmModules.ProductsAndPricing), offered.Any(Function(i) TypeOf i Is AccessDimensions.StockItemsImportItem))
    End Sub
End Class
