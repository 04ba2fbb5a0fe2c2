' Tests that the Access Dimensions integration's product and sales ledger factories turn CRM rows
' in dba into new stock records and customer accounts in the dbo tables. The constructor starts
' the OData API, registers the data system, clears the T24-prefixed rows and then seeds the rows
' the push reads: a template stock record, a CRM product, a model account, a home country, an EC
' country, a currency and a CRM customer. Dispose clears the same rows again. Each test builds its
' own extension and factory, pushes one record, then reads the written rows back through the same
' ConnectionManager.
Imports WeldaVan.Database

''' <summary>
''' What 024 writes into Access Dimensions (the stand-in's schema dbo, through an operating company's Access
''' connection, whose SQL Server syntax AccessConnection rewrites): products through the stock record procedures.
''' The connection rows are made once and kept (006 caches them per process).
''' </summary>
Public Class PushTests
    Implements IDisposable

    ''' <summary>
    ''' ReceiptTests uses this company too, so the module connections registered for it in
    ''' EnsureAccessConnection serve both classes.
    ''' </summary>
    Friend Const Opco As String = "T24P"
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        EnsureAccessConnection(_app)
        ' Cleanup runs before seeding so that rows left by an aborted earlier run do not clash
        ' with the inserts below.
        Cleanup()
        ' Template stock record: the pushed product is expected to take sort keys 1 to 3 (T1, T2,
        ' T3) from it, while its main sort key comes from the product's altref1, so T0 never
        ' reaches the product.
        _manager.ExecuteNonQuery("insert into dbo.stk_stock (stkcode, stk_description, stk_sort_key, stk_sort_key1, stk_sort_key2, stk_sort_key3) values ('T24TMPL', 'Template', 'T0', 'T1', 'T2', 'T3')")
        ' The CRM product names the template through templateprodref; its description, altref1 and
        ' barcode reappear as stk_description, stk_sort_key and stk_barcode.
        _manager.ExecuteNonQuery("insert into dba.proditem (opco_code, prodref, proddesc, templateprodref, altref1, barcode) values (?, 'T24PROD', 'Pushed product', 'T24TMPL', 'A1', '5012345')", Opco)
        ' Model account whose sort key, user fields, contact, salutation, tax code and credit
        ' limit (2500) the pushed customer is expected to inherit, since the CRM customer's own
        ' credit limit is 0.
        _manager.ExecuteNonQuery("insert into dbo.sl_accounts (cucode, cuname, cusort, cuuser1, cuuser2, cuuser3, cucontact, cusalute, cu_tax_code, cu_credit_limit) values ('T24MODEL', 'Model', 'MS', 'M1', 'M2', 'M3', 'Model contact', 'Dear', 'T1', 2500)")
        ' Home country GB makes the customer's country T4F foreign, so its EC flag decides the
        ' export code.
        _manager.ExecuteNonQuery("insert into dbo.sys_datainfo (home_country) values ('GB')")
        ' EC flag 1 gives export code E, and the delivery terms, transaction nature and transport
        ' mode are copied into the account's EC fields.
        _manager.ExecuteNonQuery("insert into dbo.sys_country (co_code, co_name, co_ec_flag, co_del_terms, co_trn_nature, co_trnsprt_mode) values ('T4F', 'France', 1, 'EXW', '11', '3')")
        _manager.ExecuteNonQuery("insert into dbo.sys_currency_rec (currec_symbol, currec_iso_code, currec_name, currec_decimals) values ('T24R', 'T4R', 'Euro', 2)")
        ' The customer points at the model through modelaccountused and starts with
        ' modifiedoffline 1 and tempaccount '1', which a successful push resets to 0.
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, address1, address2, postcode, country, countrycode, currencycode, telephone, email, modelaccountused, creditlimit, balance, ismodelaccount, settlementdays1, settlementdays2, compoundoveralldiscount, closed, modifiedoffline, tempaccount) values (?, 'T24C02', 'Pushed customer', '1 Rue', 'Lyon', '69001', 'France', 'T4F', 'T4R', '0400', 'a@b.fr', 'T24MODEL', 0, 0, '0', 0, 0, 0, '0', 1, '1')", Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        ' The product push also writes a price record for the product, so these go along with the
        ' stock rows.
        _manager.ExecuteNonQuery("delete from dbo.prc_price_recs where prcode like 'T24%'")
        _manager.ExecuteNonQuery("delete from dbo.stk_stock where stkcode like 'T24%'")
        _manager.ExecuteNonQuery("delete from dba.proditem where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dbo.sl_accounts where cucode like 'T24%'")
        ' Deletes every sys_datainfo row, not only this class's, so the single home country
        ' inserted above is the only one present.
        _manager.ExecuteNonQuery("delete from dbo.sys_datainfo")
        ' T4N is removed here as well because the EC-flag test inserts it.
        _manager.ExecuteNonQuery("delete from dbo.sys_country where co_code in ('T4F', 'T4N')")
        _manager.ExecuteNonQuery("delete from dbo.sys_currency_rec where currec_symbol = 'T24R'")
        _manager.ExecuteNonQuery("delete from dba.sledger where opco = ?", Opco)
    End Sub

    ''' <summary>The Access Dimensions data system of operating companies T24P and T24M, registered as the loader finds it.</summary>
    Friend Shared Sub EnsureAccessConnection(app As App)
        ' Every insert below ends in "on conflict do nothing", so several test classes and
        ' repeated runs share one registration, and no Cleanup in these tests deletes it.
        Dim manager As ConnectionManager = app.GetConnectionFactory().GetConnectionManager()
        manager.ExecuteNonQuery("insert into dba.system_dbsystem (systemcode, description, extensionid) values ('T24DIM', 'Access Dimensions', 'WeldaVan.Integration.AccessDimensions.IntegrationExtension') on conflict do nothing")
        ' ConnSettings sets the search path to dbo, dba and public, which is how unqualified names
        ' on this connection resolve to the dbo tables.
        manager.ExecuteNonQuery("insert into dba.system_dbconnections (connection_name, parameters, dbsystem) values ('T24DIM', 'DSN=WeldaVanCRM;UID=dba;PWD=sql;ConnSettings={set search_path to dbo,dba,public}', 'T24DIM') on conflict do nothing")
        ' The four placeholders are bound in order, each to Opco. The fifth row registers the
        ' sales ledger module for company T24M by literal.
        manager.ExecuteNonQuery("insert into dba.system_moduleconnections (module, opco, connection_name) values ('proditem', ?, 'T24DIM'), ('sledger', ?, 'T24DIM'), ('quotation_sop', ?, 'T24DIM'), ('pledger', ?, 'T24DIM'), ('sledger', 'T24M', 'T24DIM') on conflict do nothing", Opco, Opco, Opco, Opco)
        ' The extension id is stored upper-cased, while the initialisation object keeps the
        ' mixed-case type name used in system_dbsystem.
        manager.ExecuteNonQuery("insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values ('WELDAVAN.INTEGRATION.ACCESSDIMENSIONS.INTEGRATIONEXTENSION', 'Integration:IntegrationExtension', 'WeldaVan.Integration.AccessDimensions.IntegrationExtension', 0) on conflict do nothing")
        Dim assembly As Reflection.Assembly = GetType(AccessDimensions.IntegrationExtension).Assembly
        Dim folder As String = Extensibility.StandardRetrievalEngine.GetExtensionsFolderLocation()
        IO.Directory.CreateDirectory(folder)
        ' The extension assembly is copied, with overwrite, into the folder the retrieval engine
        ' loads extensions from. CreateDirectory above has no effect when the folder already
        ' exists.
        IO.File.Copy(assembly.Location, IO.Path.Combine(folder, assembly.GetName().Name & ".dll"), True)
    End Sub

    <Fact>
    Public Sub ProductPush_CreatesTheStockRecordWithTheTemplatesKeysAndRefusesACodeThatExists()
        ' The factory reports failures through its IntegrationError event rather than by throwing,
        ' so the test collects the messages and asserts on them.
        Dim errors As New List(Of String)
        Using factory As ProductFactory = New AccessDimensions.IntegrationExtension(_app).GetProductFactory()
            AddHandler factory.IntegrationError, Sub(s, e) errors.Add(e.ErrorObject.ToString())
            Assert.False(factory.DoesProductExist(Opco, "T24PROD"))
            ' CreateProduct returns 1 when it creates the record; the second call below returns 0
            ' because the code already exists.
            Assert.Equal(1, factory.CreateProduct(Opco, "T24PROD"))
            ' On failure the collected error messages become the assertion message.
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
            Assert.True(factory.DoesProductExist(Opco, "T24PROD"))

            Assert.Equal(0, factory.CreateProduct(Opco, "T24PROD"))
            Assert.Contains(errors, Function(e) e.Contains("Stock code T24PROD already exists"))
        End Using
        Using reader = _manager.ExecuteReader("select stk_description, stk_sort_key, stk_sort_key1, stk_sort_key2, stk_sort_key3, stk_barcode, stk_user_created from dbo.stk_stock where stkcode = 'T24PROD'")
            Assert.True(reader.Read())
            ' Expected: description from proddesc, sort key A1 from altref1, keys 1 to 3 from the
            ' template, and the product's barcode.
            Assert.Equal({"Pushed product", "A1", "T1", "T2", "T3", "5012345", "dba"}, Enumerable.Range(0, 7).Select(Function(i) reader.GetString(i)).ToArray())
        End Using
        ' Exactly one price line numbered 1 is written for the new stock code.
        Assert.Equal(1, CInt(_manager.ExecuteScalar("select count(*) from dbo.prc_price_recs where prcode = 'T24PROD' and prc_price_line = 1")))
        ' The push also stamps the CRM product's cataloguecode with SYSTEM.
        Assert.Equal("SYSTEM", _manager.ExecuteScalar("select cataloguecode from dba.proditem where opco_code = ? and prodref = 'T24PROD'", Opco))
    End Sub

    <Fact>
    Public Sub ProductPush_ATemplateKeyThatIsNullLeavesTheProductsBlankKey()
        ' Nulls out the template's second key, so the product's stk_sort_key1 should stay blank.
        _manager.ExecuteNonQuery("update dbo.stk_stock set stk_sort_key1 = null where stkcode = 'T24TMPL'")
        Using factory As ProductFactory = New AccessDimensions.IntegrationExtension(_app).GetProductFactory()
            Assert.Equal(1, factory.CreateProduct(Opco, "T24PROD"))
        End Using
        ' coalesce turns a null key into '', so both a null and an empty key1 give the middle
        ' field empty, as in "A1||T2".
        Assert.Equal("A1||T2", _manager.ExecuteScalar("select concat_ws('|', stk_sort_key, coalesce(stk_sort_key1, ''), stk_sort_key2) from dbo.stk_stock where stkcode = 'T24PROD'"))
    End Sub

    <Fact>
    Public Sub SalesLedgerPush_CreatesTheAccountWithTheModelsDefaultsAndEcTermsAndClearsTheOfflineFlags()
        Dim errors As New List(Of String)
        Using factory As SalesLedgerFactory = New AccessDimensions.IntegrationExtension(_app).GetSalesLedgerFactory()
            AddHandler factory.IntegrationError, Sub(s, e) errors.Add(e.ErrorObject.ToString())
            Assert.False(factory.DoesSalesLedgerExist(Opco, "T24C02"))
            Assert.Equal(1, factory.CreateSalesLedger(Opco, "T24C02"))
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
            Assert.True(factory.DoesSalesLedgerExist(Opco, "T24C02"))

            ' The second call's return value is not checked; only the duplicate-account message is
            ' asserted.
            factory.CreateSalesLedger(Opco, "T24C02")
            Assert.Contains(errors, Function(e) e.Contains("Account T24C02 already exists"))
        End Using
        ' Carriage returns are stripped from cuaddress so that the address lines compare as "1
        ' Rue", a line feed, then "Lyon". The credit limit is cast to text to compare as "2500".
        Using reader = _manager.ExecuteReader("select cuname, replace(cuaddress, chr(13), ''), cupostcode, cu_country, cuphone, cuemail, cu_currency_code, cu_export_code, cu_country_code, cu_ec_delivery, cu_ec_trn_nature, cu_ec_trn_mode, cusort, cuuser1, cuuser2, cuuser3, cucontact, cusalute, cu_tax_code, cu_credit_limit::text, cu_user_created from dbo.sl_accounts where cucode = 'T24C02'")
            Assert.True(reader.Read())
            Assert.Equal({"Pushed customer", "1 Rue" & vbLf & "Lyon", "69001", "France", "0400", "a@b.fr", "T24R", "E", "T4F", "EXW", "11", "3", "MS", "M1", "M2", "M3", "Model contact", "Dear", "T1", "2500", "dba"},
                         Enumerable.Range(0, 21).Select(Function(i) reader.GetString(i)).ToArray())
        End Using
        ' modifiedoffline is cast to text so both flags read back as strings; both are expected to
        ' be "0" after the push.
        Using reader = _manager.ExecuteReader("select modifiedoffline::text, tempaccount from dba.sledger where opco = ? and sledgerid = 'T24C02'", Opco)
            Assert.True(reader.Read())
            Assert.Equal({"0", "0"}, {reader.GetString(0), reader.GetString(1)})
        End Using
    End Sub

    <Fact>
    Public Sub SalesLedgerPush_AForeignCountryWithoutAnEcFlagGivesExportCodeO()
        ' A country whose EC flag is null, unlike the flag of 1 on T4F.
        _manager.ExecuteNonQuery("insert into dbo.sys_country (co_code, co_name, co_ec_flag) values ('T4N', 'Norway', null)")
        _manager.ExecuteNonQuery("update dba.sledger set countrycode = 'T4N' where opco = ? and sledgerid = 'T24C02'", Opco)
        Using factory As SalesLedgerFactory = New AccessDimensions.IntegrationExtension(_app).GetSalesLedgerFactory()
            Assert.Equal(1, factory.CreateSalesLedger(Opco, "T24C02"))
        End Using
        ' With no EC flag on a foreign country the export code is O, and the country code is still
        ' copied.
        Assert.Equal("O T4N", _manager.ExecuteScalar("select cu_export_code || ' ' || cu_country_code from dbo.sl_accounts where cucode = 'T24C02'"))
    End Sub
End Class
