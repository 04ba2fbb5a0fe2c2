' Tests SalesLedgerFactory against rows it seeds itself in dba.sledger and dba.quotehdr. The
' constructor starts the OData API, then calls Dispose first to clear rows left by an aborted run,
' then inserts two ledgers and one quote. Each fact builds a TestIntegrationExtension over the
' shared App to get the factory it checks. Dispose deletes every ledger whose id starts with T27
' or whose company is T27, which also removes the rows the second fact inserts for itself.
Imports WeldaVan.Database

''' <summary>
''' The credit standing of a sales ledger and the rule that decides whether a quote may be confirmed as a sales
''' order for it (SalesLedgerFactory, CreditCheckResult), over dba.sledger and dba.quotehdr; the ledgers made or changed offline, read through the OData API.
''' </summary>
Public Class SalesLedgerFactoryTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        Dispose()
        ' T27STOP is on stop but open; T27SHUT is closed, not on stop, and has no credit limit.
        ' The figures here are in the units the columns store, not the units the factory reports.
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, closed, onstop, balance, creditlimit) values ('UK', 'T27STOP', 'On stop', '0', '1', 90000, 100000), ('UK', 'T27SHUT', 'Closed', '1', '0', 12550, null)")
        _manager.ExecuteNonQuery("insert into dba.quotehdr (quoteno, opco_code, value) values (92701, 'UK', 20000)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.sledger where sledgerid like 'T27%' or opco = 'T27'")
        _manager.ExecuteNonQuery("delete from dba.quotehdr where quoteno = 92701")
    End Sub

    <Fact>
    Public Sub CreditCheck_ReadsTheLedgersStandingAndRefusesConfirmationOnlyForAnAccountOnStop()
        Using extension As New TestIntegrationExtension(_app), factory As SalesLedgerFactory = extension.GetSalesLedgerFactory()
            ' The test expects the stored 90000 and 100000 back as 900 and 1000, so the factory
            ' scales them by a factor of 100. The requested 200 comes back unchanged.
            Dim result As CreditCheckResult = factory.GetCheckCredit("UK", "T27STOP", 200D)
            Assert.Equal({900D, 1000D, 200D}, {result.Balance, result.CreditLimit, result.RequestedValue})
            Assert.True(result.OnStop)

            Dim refused = Assert.Throws(Of ApplicationException)(Sub() factory.EnsureSalesOrderConfirmationAllowed("UK", "T27STOP", 92701))
            Assert.Contains("is on stop", refused.Message)
            ' A closed account that is not on stop passes without an exception, so being closed
            ' alone does not block confirmation.
            factory.EnsureSalesOrderConfirmationAllowed("UK", "T27SHUT", 92701)
            ' Both an unknown ledger (T27NONE) and an unknown quote (92799) are rejected with
            ' ArgumentException, not the on-stop ApplicationException.
            Assert.Throws(Of ArgumentException)(Sub() factory.EnsureSalesOrderConfirmationAllowed("UK", "T27NONE", 92701))
            Assert.Throws(Of ArgumentException)(Sub() factory.EnsureSalesOrderConfirmationAllowed("UK", "T27SHUT", 92799))
        End Using
    End Sub

    <Fact>
    Public Sub NewOrModifiedLedgers_AreTheCompanysTemporaryOrOfflineChangedAccounts()
        ' T27ELSE is temporary and changed offline but belongs to company T27, so the UK listing
        ' must leave it out.
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, tempaccount, modifiedoffline) values ('UK', 'T27TEMP', 'New', '1', 0), ('UK', 'T27EDIT', 'Changed', '0', 1), ('T27', 'T27ELSE', 'Other company', '1', 1)")
        Using extension As New TestIntegrationExtension(_app), factory As SalesLedgerFactory = extension.GetSalesLedgerFactory()
            ' The prefix filter ignores other UK ledgers already in the shared database. Sorting
            ' makes the check independent of the order in which the factory lists them.
            Dim listed = factory.GetListOfNewOrModifiedLedgers("UK").Where(Function(l) l.SalesLedgerId.StartsWith("T27"))
            Assert.Equal({"T27EDIT", "T27TEMP"}, listed.Select(Function(l) l.SalesLedgerId).OrderBy(Function(id) id))
        End Using
    End Sub
End Class
