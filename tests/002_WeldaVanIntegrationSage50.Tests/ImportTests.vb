Imports WeldaVan.Database

''' <summary>
''' 002's import items on 015's import engine: rows of the Sage 50 stand-in (schema sage, reached through the
''' operating company's module connection as Sage's ODBC data source was) compared by key with the CRM's rows.
''' </summary>
Public Class ImportTests
    Implements IDisposable

    Private Const Opco As String = "T02"
    Private Const ExtensionId As String = "WELDAVAN.INTEGRATION.SAGE50.INTEGRATIONEXTENSION"
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        Cleanup()
        EnsureSageConnection(_manager)
        _manager.ExecuteNonQuery("insert into sage.currency (number, code, name, symbol, exchange_rate) values (9001, 'T2E', 'Euro', 'E', 1.1500), (9002, 'T2U', 'US Dollar', '$', 1.2500), (9003, 'T2Y', 'Yen', 'Y', 0)")
        _manager.ExecuteNonQuery("insert into dba.fcurrency (opco_code, fcurrcode, fcurrdesc, fcurrrate, fcurrdec, obsolete) values (?, 'T2U', 'Dollar', 12500, 2, 0), (?, 'T2X', 'Gone', 10000, 2, 0)", Opco, Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from dba.system_extensions where extensionid = ?", ExtensionId)
        _manager.ExecuteNonQuery("delete from sage.currency where number between 9001 and 9003")
        _manager.ExecuteNonQuery("delete from dba.fcurrency where opco_code = ?", Opco)
    End Sub

    ''' <summary>The rows of a query on an operating company (its one parameter), each row's values joined by a space
    ''' and decimals without trailing zeros.</summary>
    Friend Shared Function Rows(manager As ConnectionManager, opco As String, sql As String) As List(Of String)
        Dim result As New List(Of String)
        Using reader = manager.ExecuteReader(sql, opco)
            While reader.Read()
                result.Add(String.Join(" ", Enumerable.Range(0, reader.FieldCount).Select(Function(i) If(TypeOf reader.GetValue(i) Is Decimal, CDec(reader.GetValue(i)).ToString("0.##"), reader.GetValue(i).ToString()))))
            End While
        End Using
        Return result
    End Function

    ''' <summary>
    ''' The tests' Sage connection and the modules mapped to it, made once and kept: 006 caches the connection rows for
    ''' the process (PsSystem.GetConnectionName), so rows made after the first lookup are not seen.
    ''' </summary>
    Friend Shared Sub EnsureSageConnection(manager As ConnectionManager)
        manager.ExecuteNonQuery("insert into dba.system_dbconnections (connection_name, parameters) values ('T02SAGE', 'ConnectString=''DSN=WeldaVanCRM;UID=dba;PWD=sql''') on conflict do nothing")
        manager.ExecuteNonQuery("insert into dba.system_moduleconnections (module, opco, connection_name) values ('proditem', 'T02', 'T02SAGE'), ('sledger', 'T2M', 'T02SAGE') on conflict do nothing")
        ' Sage Data Objects and the order connector take the company's data path, user and password from it.
        manager.ExecuteNonQuery("insert into dba.system_dbconnections (connection_name, parameters) values ('T02SDO', 'ConnectString=''DSN=WeldaVanCRM;datapath=WeldaVanCRM;uid=dba;pwd=sql;''') on conflict do nothing")
        manager.ExecuteNonQuery("insert into dba.system_moduleconnections (module, opco, connection_name) values ('sledger', 'T2A', 'T02SDO'), ('proditem', 'T2A', 'T02SDO'), ('quotation_sop', 'T2A', 'T02SDO'), ('pledger', 'T2A', 'T02SDO') on conflict do nothing")
        ' The purchase order items' module (ConnectionModule.VisualCRMERP) is the CRM's own, whose module name is ''.
        manager.ExecuteNonQuery("insert into dba.system_moduleconnections (module, opco, connection_name) values ('', 'T2A', 'T02SDO') on conflict do nothing")
        ' The company's options (read once per process as the connection rows are): its products' cost is Sage's last
        ' purchase price.
        manager.ExecuteNonQuery("insert into dba.options_homecurrency (option, opco_code, value) select 'Use Default Cost on Product Items', 'T2A', '2' where not exists (select 1 from dba.options_homecurrency where option = 'Use Default Cost on Product Items' and opco_code = 'T2A')")
        ' The Sage ODBC data source as Sage 50 v27's installation registers it: SdoHelper takes the SDO version from it.
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\WeldaVanCRM", "Driver", "C:\Windows\SysWOW64\S27DBC32.DLL")
    End Sub

    Private Function Currencies() As List(Of String)
        Dim result As New List(Of String)
        Using reader = _manager.ExecuteReader("select fcurrcode, fcurrdesc, fcurrrate, obsolete from dba.fcurrency where opco_code = ? order by fcurrcode", Opco)
            While reader.Read()
                result.Add(reader.GetString(0) & " " & reader.GetString(1) & " " & reader.GetValue(2).ToString() & " " & reader.GetValue(3).ToString())
            End While
        End Using
        Return result
    End Function

    <Fact>
    Public Sub Currencies_InsertsNewUpdatesChangedAndMarksRemovedObsolete()
        Using item As New Sage50.CurrenciesImportItem(ConnectionModule.Products, _app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' A rate of 0 in Sage is taken as 1 (10000 in the CRM's scaled rate).
        Assert.Equal({"T2E Euro 11500 0", "T2U US Dollar 12500 0", "T2X Gone 10000 1", "T2Y Yen 10000 0"}, Currencies())
    End Sub

    <Fact>
    Public Sub Extension_LoadedByNameOffersTheItemsOfLicensedModulesOnly()
        Dim offered As List(Of BatchIntegrationItem) = OfferedItems(_app, ExtensionId, "WeldaVan.Integration.Sage50.IntegrationExtension", GetType(WeldaVan.Integration.Sage50.IntegrationExtension).Assembly)
        Assert.Equal(_app.GetPsSystem().IsModuleLicensed(PscrmModules.ProductsAndPricing), offered.Any(Function(i) TypeOf i Is Sage50.ProductItemsImportItem))
        Assert.Equal(_app.GetPsSystem().IsModuleLicensed(PscrmModules.SalesLedgerIntegration), offered.Any(Function(i) TypeOf i Is Sage50.SalesLedgerImportItem))
    End Sub
End Class
