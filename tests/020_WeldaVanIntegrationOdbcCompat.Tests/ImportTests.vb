' Each test seeds rows for operating company T20, runs a SalesLedgersImportItem and reads
' dba.sledger back. The seed is a module connection, three accounts rows in
' odbcaccounts.salesledger and two CRM rows in dba.sledger. The constructor calls Cleanup before
' seeding and Dispose calls it again, so rows left by an interrupted run are removed first. Run
' hooks IntegrationError before Start and returns the collected error texts. The last test does
' not build the item itself; it copies the extension assembly into the extensions folder and loads
' the extension by id through ExtensionFactory.
Imports WeldaVan.Database
Imports WeldaVan.Extensibility
Imports WeldaVan.Import

''' <summary>
''' 020's ODBC import items on 015's import engine: rows of the customer's accounts system (the odbcaccounts
''' stand-in, reached through the operating company's module connection) compared by key with the CRM's rows.
''' The items are the ones the extension offers once their modules are licensed; the tests start them as a
''' schedule does, behind that check.
''' </summary>
Public Class ImportTests
    Implements IDisposable

    ''' <summary>
    ''' Every row the tests add carries opco T20 or an account starting with T20, so Cleanup can
    ''' delete by these values alone.
    ''' </summary>
    Private Const Opco As String = "T20"
    Private Const ExtensionId As String = "WELDAVAN.INTEGRATION.ODBCCOMPAT.INTEGRATIONEXTENSION"
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        Cleanup()
        ' Points T20's sales ledger module at the ODBCACCOUNTS connection; the unreachable-source
        ' test later repoints this same row.
        _manager.ExecuteNonQuery("insert into dba.system_moduleconnections (module, opco, connection_name) values ('sledger', ?, 'ODBCACCOUNTS')", Opco)
        ' Source rows: T20A1 and T20A3 are new to the CRM, and T20A2 carries a different name from
        ' the CRM's row.
        For Each row In {({"T20A1", "Acme Ltd", "Leeds"}), ({"T20A2", "Bolt Ltd (renamed)", "York"}), ({"T20A3", "Crane Ltd", "Hull"})}
            _manager.ExecuteNonQuery("insert into odbcaccounts.salesledger (account, name, town, country) values (?, ?, ?, 'UK')", row(0), row(1), row(2))
        Next
        ' CRM rows: T20A2 with the old name and T20A9, which the source lacks. Against the source
        ' this gives 2 inserts (A1, A3), 1 update (A2) and 1 delete (A9).
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, address3) values (?, 'T20A2', 'Bolt Ltd', 'York'), (?, 'T20A9', 'Gone Ltd', 'Ely')", Opco, Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from dba.system_moduleconnections where opco = ?", Opco)
        ' T20BROKEN is only added by the unreachable-source test, but it is removed on every run.
        _manager.ExecuteNonQuery("delete from dba.system_dbconnections where connection_name = 'T20BROKEN'")
        _manager.ExecuteNonQuery("delete from dba.system_extensions where extensionid = ?", ExtensionId)
        _manager.ExecuteNonQuery("delete from odbcaccounts.salesledger where account like 'T20%'")
        _manager.ExecuteNonQuery("delete from dba.sledger where opco = ?", Opco)
    End Sub

    Private Function Ledgers() As List(Of String)
        Dim result As New List(Of String)
        ' Ordered by sledgerid so the asserts compare lists in a fixed order; each entry is "id
        ' name".
        Using reader = _manager.ExecuteReader("select sledgerid, name from dba.sledger where opco = ? order by sledgerid", Opco)
            While reader.Read()
                result.Add(reader.GetString(0) & " " & reader.GetString(1))
            End While
        End Using
        Return result
    End Function

    Private Function NewItem() As SalesLedgersImportItem
        Dim item As New SalesLedgersImportItem() With {.OperatingCompany = Opco}
        item.Initialise()
        Return item
    End Function

    Private Function Run(item As SalesLedgersImportItem) As List(Of String)
        Dim errors As New List(Of String)
        ' The handler is attached before Start so that errors raised during the run are captured.
        AddHandler item.IntegrationError, Sub(s, e) errors.Add(e.ErrorObject.ToString())
        item.Start()
        Return errors
    End Function

    <Fact>
    Public Sub SalesLedgers_InsertsMissingUpdatesChangedAndDeletesRemovedLedgers()
        Using item = NewItem()
            Dim errors As List(Of String) = Run(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
            Assert.Equal({2, 1, 1}, {item.RowsInserted, item.RowsUpdated, item.RowsDeleted})
        End Using
        Assert.Equal({"T20A1 Acme Ltd", "T20A2 Bolt Ltd (renamed)", "T20A3 Crane Ltd"}, Ledgers())
    End Sub

    <Fact>
    Public Sub SalesLedgers_FromToRangeImportsOnlyTheLedgersInTheRange()
        Using item = NewItem()
            Dim settings = DirectCast(item.GetIntegrationItemSettings(), FromToImportItemSettings)
            ' The range T20A1..T20A2 leaves T20A3 uninserted and keeps T20A9 even though the
            ' source lacks it, because A9 is outside the range.
            settings.RangeType = RangeType.UseRange
            settings.From = "T20A1"
            settings.To = "T20A2"
            Assert.Empty(Run(item))
        End Using
        Assert.Equal({"T20A1 Acme Ltd", "T20A2 Bolt Ltd (renamed)", "T20A9 Gone Ltd"}, Ledgers())
    End Sub

    <Fact>
    Public Sub SalesLedgers_ASourceThatCannotBeReachedReportsAnErrorAndLeavesTheLedgers()
        ' A connection whose DSN names no data source; the module connection is then switched to
        ' it, so the item cannot open the source.
        _manager.ExecuteNonQuery("insert into dba.system_dbconnections (connection_name, parameters) values ('T20BROKEN', 'DSN=NoSuchAccountsSystem;UID=dba;PWD=sql')")
        _manager.ExecuteNonQuery("update dba.system_moduleconnections set connection_name = 'T20BROKEN' where opco = ?", Opco)
        Using item = NewItem()
            Assert.NotEmpty(Run(item))
        End Using
        ' The CRM rows stay as seeded: nothing was inserted, updated or deleted.
        Assert.Equal({"T20A2 Bolt Ltd", "T20A9 Gone Ltd"}, Ledgers())
    End Sub

    <Fact>
    Public Sub Extension_LoadedByNameOffersTheItemsOfLicensedModulesOnly()
        ' A non-obsolete row with the application name the factory is asked for, so the factory
        ' can find the extension by its id.
        _manager.ExecuteNonQuery("insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values (?, 'Integration:IntegrationExtension', 'WeldaVan.Integration.OdbcCompat.IntegrationExtension', 0)", ExtensionId)
        Dim folder As String = StandardRetrievalEngine.GetExtensionsFolderLocation()
        IO.Directory.CreateDirectory(folder)
        ' Overwrite is True so reruns replace the copy already in the folder.
        IO.File.Copy(GetType(OdbcCompat.IntegrationExtension).Assembly.Location, IO.Path.Combine(folder, "WeldaVan.Integration.OdbcCompat.dll"), True)

        Using factory As New ExtensionFactory("Integration:IntegrationExtension", _app)
            factory.Initialise()
            Dim extension = DirectCast(factory.GetExtension(ExtensionId), Integration.IntegrationExtension)
            Dim offered As List(Of BatchIntegrationItem) = extension.GetAvailableBatchItems()
            ' Checked either way: the item is offered exactly when its module is licensed,
            ' whatever the licence currently says.
            Assert.Equal(_app.GetPsSystem().IsModuleLicensed(PscrmModules.SalesLedgerIntegration), offered.Any(Function(i) TypeOf i Is OdbcCompat.SalesLedgersImportItem))
            Assert.Equal(_app.GetPsSystem().IsModuleLicensed(PscrmModules.ProductsAndPricing), offered.Any(Function(i) TypeOf i Is OdbcCompat.WarehousesImportItem))
        End Using
    End Sub
End Class
