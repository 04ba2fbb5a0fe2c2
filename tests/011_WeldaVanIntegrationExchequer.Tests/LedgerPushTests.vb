' Checks that SalesLedgerFactory, built on the Exchequer extension, turns a CRM sales ledger
' flagged as temporary and modified offline into a customer account in the company's
' customers.json. It then checks that both flags are cleared in dba.sledger. The constructor
' deletes any ledger rows left for the company before seeding the one to push, and Dispose removes
' it again.
Imports WeldaVan.Database

''' <summary>
''' A CRM sales ledger made offline becomes an Exchequer customer account through the operating company's toolkit;
''' the CRM ledger's offline flags are then cleared.
''' </summary>
<Collection("Exchequer company")>
Public Class LedgerPushTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        EnsureCompany(_manager)
        Dispose()
        ' tempaccount '1' and modifiedoffline 1 are the two flags the push must set back to 0.
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, address1, address3, postcode, telephone, email, creditlimit, balance, ismodelaccount, closed, settlementdays1, settlementdays2, compoundoveralldiscount, tempaccount, modifiedoffline) values (?, 'T11NEW', 'Newco Ltd', '1 High St', 'York', 'YO1 1AA', '01904 1', 'accounts@newco.example', 2500, 0, '0', '0', 0, 0, 0, '1', 1)", Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.sledger where opco = ?", Opco)
    End Sub

    <Fact>
    Public Sub SalesLedgerPush_CreatesTheCustomerAccountAndClearsTheOfflineFlags()
        ' An empty customers file makes the account absent beforehand, so Single() afterwards
        ' shows that exactly one account was written.
        WriteFile("customers", "[]")
        Using factory As New SalesLedgerFactory(New ExchequerIntegrationExtension(_app))
            Assert.False(factory.DoesSalesLedgerExist(Opco, "T11NEW"))
            factory.UpsertSalesLedger(Opco, "T11NEW")
            Assert.True(factory.DoesSalesLedgerExist(Opco, "T11NEW"))
        End Using
        Dim account = Newtonsoft.Json.Linq.JArray.Parse(IO.File.ReadAllText(IO.Path.Combine(DataDirectory, "customers.json"))).Single()
        Assert.Equal("Newco Ltd", CStr(account("acCompany")))
        ' The ledger's address3 lands at index 3 of acAddress Lines.
        Assert.Equal("York", CStr(account("acAddress")("Lines")(3)))
        Assert.Equal("YO1 1AA", CStr(account("acPostCode")))
        ' The 2500 credit limit is carried over as a number.
        Assert.Equal(2500.0, CDbl(account("acCreditLimit")))
        Using reader = _manager.ExecuteReader("select tempaccount, modifiedoffline from dba.sledger where opco = ? and sledgerid = 'T11NEW'", Opco)
            Assert.True(reader.Read())
            Assert.Equal("0", reader.GetValue(0).ToString())
            Assert.Equal("0", reader.GetValue(1).ToString())
        End Using
    End Sub
End Class
