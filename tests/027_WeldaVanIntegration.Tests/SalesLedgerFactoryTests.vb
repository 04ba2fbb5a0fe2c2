Imports WeldaVan.Database

''' <summary>
''' The credit standing of a sales ledger and the rule that decides whether a quote may be confirmed as a sales
''' order for it (SalesLedgerFactory, CreditCheckResult), over dba.sledger and dba.quotehdr.
''' </summary>
Public Class SalesLedgerFactoryTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        Dispose()
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, closed, onstop, balance, creditlimit) values ('UK', 'T27STOP', 'On stop', '0', '1', 90000, 100000), ('UK', 'T27SHUT', 'Closed', '1', '0', 12550, null)")
        _manager.ExecuteNonQuery("insert into dba.quotehdr (quoteno, opco_code, value) values (92701, 'UK', 20000)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.sledger where sledgerid like 'T27%'")
        _manager.ExecuteNonQuery("delete from dba.quotehdr where quoteno = 92701")
    End Sub

    <Fact>
    Public Sub CreditCheck_ReadsTheLedgersStandingAndRefusesConfirmationOnlyForAnAccountOnStop()
        Using extension As New TestIntegrationExtension(_app), factory As SalesLedgerFactory = extension.GetSalesLedgerFactory()
            Dim result As CreditCheckResult = factory.GetCheckCredit("UK", "T27STOP", 200D)
            Assert.Equal({900D, 1000D, 200D}, {result.Balance, result.CreditLimit, result.RequestedValue})
            Assert.True(result.OnStop)

            Dim refused = Assert.Throws(Of ApplicationException)(Sub() factory.EnsureSalesOrderConfirmationAllowed("UK", "T27STOP", 92701))
            Assert.Contains("is on stop", refused.Message)
            factory.EnsureSalesOrderConfirmationAllowed("UK", "T27SHUT", 92701)
            Assert.Throws(Of ArgumentException)(Sub() factory.EnsureSalesOrderConfirmationAllowed("UK", "T27NONE", 92701))
        End Using
    End Sub
End Class
