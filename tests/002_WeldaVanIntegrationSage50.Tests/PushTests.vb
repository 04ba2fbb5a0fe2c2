' Seeds a Sage template stock record and a model account, plus matching CRM product and customer
' rows. It then pushes them through the integration extension's product and sales-ledger factories
' and reads back what lands in the Sage schema. The pushed product takes its tax, department and
' nominal codes from the template named in templateprodref. The pushed account takes its credit
' limit, currency, tax, department and analysis fields from the account named in modelaccountused.
' Each test also expects a second create of the same code to throw.
Imports WeldaVan.Database

''' <summary>
''' What 002 writes into Sage 50 through the order connector (the AcsSop stand-in over schema sage): products, with the
''' template product's settings, and customer accounts with a model account's defaults.
''' </summary>
Public Class PushTests
    Implements IDisposable

    Private Const Opco As String = "T2A"
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ImportTests.EnsureSageConnection(_manager)
        Cleanup()
        ' The template's tax code 1, department 2 and nominals 4000 and 5000 are the values the
        ' pushed product is expected to carry.
        _manager.ExecuteNonQuery("insert into sage.stock (stock_code, description, tax_code, dept_number, nominal_code, purchase_nominal_code) values ('T2ATMPL', 'Template', 1, 2, '4000', '5000')")
        ' Prices are stored as whole numbers with a decimal count, so 1250 with 2 decimals reads
        ' as 12.5 and 800 reads as 8.
        _manager.ExecuteNonQuery("insert into dba.proditem (opco_code, prodref, proddesc, templateprodref, prodcateg, prodsell, selldecimals, prodcost, costdecimals, barcode) values (?, 'T2APROD', 'Sage product', 'T2ATMPL', '3', 1250, 2, 800, 2, '5099')", Opco)
        ' The model account supplies what the CRM row lacks: credit limit 3000, currency 2, tax
        ' code 1, department 4 and analysis1 Trade.
        _manager.ExecuteNonQuery("insert into sage.sales_ledger (account_ref, name, credit_limit, currency, def_tax_code, dept_number, analysis1) values ('T2AMODEL', 'Model', 3000, 2, 1, 4, 'Trade')")
        ' Creditlimit is 0 here, yet the pushed account is expected to carry the model's 3000. The
        ' modifiedoffline 1 and tempaccount '1' flags are what the push must clear.
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, address1, address2, address3, address4, postcode, countrycode, telephone, email, modelaccountused, creditlimit, balance, ismodelaccount, settlementdays1, settlementdays2, compoundoveralldiscount, closed, modifiedoffline, tempaccount) values (?, 'T2AC01', 'Sage customer', '1 Rue', 'Quartier', 'Lyon', 'Rhone', '69001', 'FR', '0400', 'c@d.fr', 'T2AMODEL', 0, 0, '0', 0, 0, 0, '0', 1, '1')", Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        ' The T2A% pattern removes the template and the pushed product together.
        _manager.ExecuteNonQuery("delete from sage.stock where stock_code like 'T2A%'")
        _manager.ExecuteNonQuery("delete from dba.proditem where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from sage.sales_ledger where account_ref in ('T2AMODEL', 'T2AC01')")
        _manager.ExecuteNonQuery("delete from dba.sledger where opco = ?", Opco)
    End Sub

    Private Function SageProduct() As String
        ' The nine columns come in a fixed order, so the expected strings in the product test read
        ' field by field.
        Using reader = _manager.ExecuteReader("select description, stock_cat, sales_price, last_purchase_price, tax_code, dept_number, nominal_code, purchase_nominal_code, barcode from sage.stock where stock_code = 'T2APROD'")
            If Not reader.Read() Then Return Nothing
            ' Nulls print as - and decimals use 0.##, so 12.50 prints as 12.5 and 8.00 as 8. The
            ' function returns Nothing when the product is absent.
            Return String.Join(" ", Enumerable.Range(0, 9).Select(Function(i) If(reader.IsDBNull(i), "-", If(TypeOf reader.GetValue(i) Is Decimal, CDec(reader.GetValue(i)).ToString("0.##"), reader.GetValue(i).ToString()))))
        End Using
    End Function

    <Fact>
    Public Sub ProductPush_AddsTheProductWithTheTemplatesSettingsUpdatesItAndRefusesACodeThatExists()
        Using factory As ProductFactory = New Sage50.IntegrationExtension(_app).GetProductFactory()
            Assert.False(factory.DoesProductExist(Opco, "T2APROD"))
            factory.CreateProduct(Opco, "T2APROD")
            ' Expected fields: description, category 3, price 12.5, cost 8, then the template's
            ' tax, department and nominals. The barcode is still null (-) after the create.
            Assert.Equal("Sage product 3 12.5 8 1 2 4000 5000 -", SageProduct())
            Assert.True(factory.DoesProductExist(Opco, "T2APROD"))
            ' The create also writes SYSTEM into the CRM row's cataloguecode.
            Assert.Equal("SYSTEM", _manager.ExecuteScalar("select cataloguecode from dba.proditem where opco_code = ? and prodref = 'T2APROD'", Opco))

            _manager.ExecuteNonQuery("update dba.proditem set proddesc = 'Renamed', prodsell = 1400 where opco_code = ? and prodref = 'T2APROD'", Opco)
            factory.UpdateProduct(Opco, "T2APROD")
            ' The update carries the new name and 1400 (read as 14), and the barcode 5099 now
            ' appears as well.
            Assert.Equal("Renamed 3 14 8 1 2 4000 5000 5099", SageProduct())

            ' A create for a code already in Sage is expected to throw a plain Exception whose
            ' message contains the text below.
            Dim refused = Assert.Throws(Of Exception)(Sub() factory.CreateProduct(Opco, "T2APROD"))
            Assert.Contains("could not be processed", refused.Message)
        End Using
    End Sub

    <Fact>
    Public Sub CustomerPush_AddsTheAccountWithTheModelAccountsDefaultsAndClearsTheOfflineFlags()
        Using factory As SalesLedgerFactory = New Sage50.IntegrationExtension(_app).GetSalesLedgerFactory()
            Assert.False(factory.DoesSalesLedgerExist(Opco, "T2AC01"))
            factory.CreateSalesLedger(Opco, "T2AC01")
            Assert.True(factory.DoesSalesLedgerExist(Opco, "T2AC01"))
            Dim refused = Assert.Throws(Of Exception)(Sub() factory.CreateSalesLedger(Opco, "T2AC01"))
            Assert.Contains("could not be processed", refused.Message)
        End Using
        ' Every column is text or is cast to text, so GetString can read all 14 by index.
        Using reader = _manager.ExecuteReader("select name, address_1, address_2, address_3, address_4, address_5, country_code, e_mail, telephone, credit_limit::text, currency::text, def_tax_code::text, dept_number::text, analysis1 from sage.sales_ledger where account_ref = 'T2AC01'")
            Assert.True(reader.Read())
            ' Address1 to address4 and the postcode fill address_1 to address_5. The last six
            ' values come from the model account, not the CRM row.
            Assert.Equal({"Sage customer", "1 Rue", "Quartier", "Lyon", "Rhone", "69001", "FR", "c@d.fr", "0400", "3000.00", "2", "1", "4", "Trade"}, Enumerable.Range(0, 14).Select(Function(i) reader.GetString(i)).ToArray())
        End Using
        Using reader = _manager.ExecuteReader("select modifiedoffline::text, tempaccount from dba.sledger where opco = ? and sledgerid = 'T2AC01'", Opco)
            Assert.True(reader.Read())
            ' Both offline flags are expected to read back as 0 once the account has been created.
            Assert.Equal({"0", "0"}, {reader.GetString(0), reader.GetString(1)})
        End Using
    End Sub
End Class
