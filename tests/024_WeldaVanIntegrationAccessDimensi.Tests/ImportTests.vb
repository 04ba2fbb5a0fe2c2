' Runs the Access Dimensions import items one at a time against seeded source and target rows,
' then reads the target tables back as ordered strings and compares them with the expected rows.
' The constructor clears every test key and seeds currencies and VAT codes on both sides before
' each test, and Dispose clears them again, so tests do not depend on one another's data. Each
' test builds an item with the app, a connection module and an operating company, runs it through
' RunScheduled and asserts that no errors came back before it checks the data. The ledger and
' delivery address tests use PushTests.Opco and call PushTests.EnsureAccessConnection rather than
' using the Opco constant.
Imports WeldaVan.Database

''' <summary>
''' 024's import items on 015's import engine: rows of the Access Dimensions stand-in (schema dbo of the CRM database,
''' read through the CRM connection as the accounts database's proxy tables were) compared by key with the CRM's rows.
''' </summary>
Public Class ImportTests
    Implements IDisposable

    ''' <summary>
    ''' Operating company for the tests that do not use PushTests.Opco; Cleanup deletes target rows
    ''' by this value.
    ''' </summary>
    Private Const Opco As String = "T24"
    ''' <summary>
    ''' Cleanup deletes the dba.system_extensions row under this id, so the extension test always
    ''' starts without one.
    ''' </summary>
    Private Const ExtensionId As String = "WELDAVAN.INTEGRATION.ACCESSDIMENSIONS.INTEGRATIONEXTENSION"
    Private ReadOnly _app As App = TestApp.Create()
    ''' <summary>
    ''' Taken from the app's connection factory in the constructor; every seed, cleanup and
    ''' read-back query goes through it.
    ''' </summary>
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ' Cleanup runs before seeding so that rows left by an earlier, aborted run cannot clash
        ' with the inserts below or end up in the expected lists.
        Cleanup()
        ' Source currencies are keyed by symbol, not ISO code: T24E is new to the target, T24U has
        ' a changed name, and T24Y is obsolete in the target.
        _manager.ExecuteNonQuery("insert into dbo.sys_currency_rec (currec_symbol, currec_iso_code, currec_name, currec_decimals) values ('T24E', 'EUR', 'Euro', 2), ('T24U', 'USD', 'US Dollar', 2), ('T24Y', 'JPY', 'Yen', 0)")
        _manager.ExecuteNonQuery("insert into dbo.sys_vat_codes (vat_code, vat_description, vat_rate) values ('T4S', 'Standard', 20), ('T4Z', 'Zero', 0)")
        ' Target VAT rates: T4S differs from the source (17.5 against 20) and T4X has no source
        ' row, so the VAT test sees an update and a delete.
        _manager.ExecuteNonQuery("insert into dba.vatrate (opco_code, taxcode, description, rate) values (?, 'T4S', 'Std', 17.5), (?, 'T4X', 'Old', 5)", Opco, Opco)
        ' Target currencies: T24X has no source row and T24Y is marked obsolete, which sets up the
        ' "marks removed obsolete" and "restores returned" cases.
        _manager.ExecuteNonQuery("insert into dba.fcurrency (opco_code, fcurrcode, fcurrdesc, fcurrdec, obsolete) values (?, 'T24U', 'Dollar', 2, 0), (?, 'T24X', 'Gone', 2, 0), (?, 'T24Y', 'Yen', 0, 1)", Opco, Opco, Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    ''' <summary>
    ''' Deletes only rows carrying the test prefixes or operating company, except dbo.sys_datainfo,
    ''' which is emptied completely.
    ''' </summary>
    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from dba.system_extensions where extensionid = ?", ExtensionId)
        _manager.ExecuteNonQuery("delete from dbo.sys_currency_rec where currec_symbol like 'T24%'")
        _manager.ExecuteNonQuery("delete from dba.fcurrency where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dbo.sys_vat_codes where vat_code like 'T4%'")
        _manager.ExecuteNonQuery("delete from dba.vatrate where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.warehouse where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.stockbywarehouse where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dbo.stk_stock where stkcode like 'T24L%'")
        _manager.ExecuteNonQuery("delete from dbo.sl_accounts where cucode like 'T24S%'")
        _manager.ExecuteNonQuery("delete from dba.sledger where sledgerid like 'T24S%'")
        _manager.ExecuteNonQuery("delete from dba.sledger_xtra where sledgerid like 'T24S%'")
        _manager.ExecuteNonQuery("delete from dbo.pl_accounts where sucode like 'T24%'")
        _manager.ExecuteNonQuery("delete from dba.pledger where pledgerid like 'T24P%'")
        _manager.ExecuteNonQuery("delete from dba.pledger_xtra where pledgerid like 'T24P%'")
        _manager.ExecuteNonQuery("delete from dbo.stk_category where cat_code like 'T24%'")
        _manager.ExecuteNonQuery("delete from dba.prodcatg where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.prodcatg_xtra where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dbo.prc_price_recs where prcode like 'T24I%'")
        _manager.ExecuteNonQuery("delete from dbo.stk_stock where stkcode like 'T24I%'")
        _manager.ExecuteNonQuery("delete from dba.proditem where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.proditem_xtra where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dbo.sys_country where co_code like 'T4%'")
        ' Emptying the table makes the home_country row that the VAT countries test inserts the
        ' only row in it.
        _manager.ExecuteNonQuery("delete from dbo.sys_datainfo")
        _manager.ExecuteNonQuery("delete from dba.vatcountry where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dbo.sl_addresses where ad_acc_code like 'T24D%'")
        _manager.ExecuteNonQuery("delete from dba.deliverylocations where sledgerid like 'T24D%'")
    End Sub

    ''' <summary>
    ''' Reads this class's target currencies as "code description obsolete" strings in code order,
    ''' which is the form the currency assertion expects.
    ''' </summary>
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
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' T24E is inserted, T24U gets its source name "US Dollar", T24Y goes from obsolete 1 to 0,
        ' and T24X, absent from the source, stays but with obsolete 1.
        Assert.Equal({"T24E Euro 0", "T24U US Dollar 0", "T24X Gone 1", "T24Y Yen 0"}, Currencies())
    End Sub

    <Fact>
    Public Sub VatRates_InsertsNewUpdatesChangedAndDeletesRemoved()
        Using item As New AccessDimensions.VatRatesImportItem(_app, ConnectionModule.CRM) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim rates As New List(Of String)
        Using reader = _manager.ExecuteReader("select taxcode, description, rate from dba.vatrate where opco_code = ? order by taxcode", Opco)
            While reader.Read()
                ' The rate is formatted with "0.##" so that 20 reads "20" and 0 reads "0",
                ' whatever the column's scale.
                rates.Add(reader.GetString(0) & " " & reader.GetString(1) & " " & CDec(reader.GetValue(2)).ToString("0.##"))
            End While
        End Using
        ' T4X is gone because the source has no row for it, while T4S takes the source description
        ' and rate.
        Assert.Equal({"T4S Standard 20", "T4Z Zero 0"}, rates)
    End Sub

    <Fact>
    Public Sub Extension_LoadedByNameOffersTheItemsOfLicensedModulesOnly()
        ' The extension is loaded by its id, its type name and its assembly, and the list that
        ' comes back is the set of items it offers.
        Dim offered As List(Of BatchIntegrationItem) = OfferedItems(_app, ExtensionId, "WeldaVan.Integration.AccessDimensions.IntegrationExtension", GetType(WeldaVan.Integration.AccessDimensions.IntegrationExtension).Assembly)
        ' Holds under both license states: a Sales Ledger item must be offered exactly when that
        ' module is licensed.
        Assert.Equal(_app.GetPsSystem().IsModuleLicensed(PscrmModules.SalesLedgerIntegration), offered.Any(Function(i) TypeOf i Is AccessDimensions.SalesLedgerImportItem))
        Assert.Equal(_app.GetPsSystem().IsModuleLicensed(PscrmModules.ProductsAndPricing), offered.Any(Function(i) TypeOf i Is AccessDimensions.StockItemsImportItem))
    End Sub

    <Fact>
    Public Sub Warehouses_WithoutSubAnalysisTheCompanyIsTheMainWarehouseAndOthersBecomeObsolete()
        ' MAIN starts out with the name "Old" and T24W has no source, so after the run MAIN
        ' carries "Main Warehouse" and T24W is obsolete.
        _manager.ExecuteNonQuery("insert into dba.warehouse (opco, warehousecode, warehousename, obsolete) values (?, 'MAIN', 'Old', 0), (?, 'T24W', 'Gone', 0)", Opco, Opco)
        Using item As New AccessDimensions.WarehousesImportItem(_app, ConnectionModule.CRM) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim rows As New List(Of String)
        Using reader = _manager.ExecuteReader("select warehousecode, warehousename, obsolete from dba.warehouse where opco = ? order by warehousecode", Opco)
            While reader.Read()
                rows.Add(reader.GetString(0) & " " & reader.GetString(1) & " " & reader.GetValue(2).ToString())
            End While
        End Using
        Assert.Equal({"MAIN Main Warehouse 0", "T24W Gone 1"}, rows)
    End Sub

    <Fact>
    Public Sub StockLevels_TakesEachStockRecordsQuantitiesIntoTheMainWarehouse()
        ' The source quantities map as stk_physical to physicalstock and stk_allocated to
        ' salesorders: T24L1 9/3 and T24L2 4/0.
        _manager.ExecuteNonQuery("insert into dbo.stk_stock (stkcode, stk_description, stk_physical, stk_allocated) values ('T24L1', 'One', 9, 3), ('T24L2', 'Two', 4, 0)")
        ' T24L1 already has a row at 1/1, and T24L9 has no stock record.
        _manager.ExecuteNonQuery("insert into dba.stockbywarehouse (opco, stockref, warehousecode, physicalstock, salesorders, cataloguecode) values (?, 'T24L1', 'MAIN', 1, 1, 'SYSTEM'), (?, 'T24L9', 'MAIN', 2, 0, 'SYSTEM')", Opco, Opco)
        Using item As New AccessDimensions.StockLevelsImportItem(_app, ConnectionModule.CRM) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim rows As New List(Of String)
        Using reader = _manager.ExecuteReader("select stockref, warehousecode, physicalstock, salesorders from dba.stockbywarehouse where opco = ? order by stockref", Opco)
            While reader.Read()
                rows.Add(reader.GetString(0) & " " & reader.GetString(1) & " " & CDec(reader.GetValue(2)).ToString("0.##") & " " & CDec(reader.GetValue(3)).ToString("0.##"))
            End While
        End Using
        ' T24L1 is updated to 9 and 3, T24L2 is added in MAIN, and T24L9 no longer appears.
        Assert.Equal({"T24L1 MAIN 9 3", "T24L2 MAIN 4 0"}, rows)
    End Sub

    <Fact>
    Public Sub SalesLedger_ImportsTheAccountsAddressLinesAndMoneyAndClosesRemovedOnes()
        ' Run for the operating company whose ledger module is mapped to the Access connection (the item asks for it).
        Dim opco As String = PushTests.Opco
        ' The sales ledger item runs for PushTests.Opco after this call, not for this class's
        ' Opco, so its rows are read back under that company.
        PushTests.EnsureAccessConnection(_app)
        ' The address holds two lines joined by CR LF, so the import has to split it into address1
        ' "1 Rue" and address2 "Lyon".
        _manager.ExecuteNonQuery("insert into dbo.sl_accounts (cucode, cuname, cuaddress, cupostcode, cu_on_stop, cu_credit_limit, cu_balance) values ('T24S1', 'Customer One', '1 Rue' || chr(13) || chr(10) || 'Lyon', '69001', 1, 2500, 100.5)")
        ' T24S1 exists with stale values and T24S9 has no CRM account, so the run has one update
        ' and one account to close.
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, closed, onstop, creditlimit, balance, modifiedoffline, tempaccount) values (?, 'T24S1', 'Old', '0', '0', 0, 0, 0, '0'), (?, 'T24S9', 'Gone', '0', '0', 0, 0, 0, '0')", opco, opco)
        Using item As New AccessDimensions.SalesLedgerImportItem(_app, ConnectionModule.Invoicing, Nothing) With {.OperatingCompany = opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim rows As New List(Of String)
        ' The left join turns the presence of each account's sledger_xtra row into True or False
        ' in the last column.
        Using reader = _manager.ExecuteReader("select s.sledgerid, s.name, coalesce(s.address1, ''), coalesce(s.address2, ''), coalesce(s.postcode, ''), s.onstop, s.creditlimit, s.balance, s.closed, (x.sledgerid is not null) from dba.sledger s left join dba.sledger_xtra x on x.opco = s.opco and x.sledgerid = s.sledgerid where s.opco = ? and s.sledgerid like 'T24S%' order by s.sledgerid", opco)
            While reader.Read()
                ' Money arrives in hundredths: the credit limit 2500 becomes 250000 and the
                ' balance 100.5 becomes 10050, while T24S9 ends up with closed 1.
                rows.Add(String.Join("|", Enumerable.Range(0, 10).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        ' Every account gets its extra-fields row at the finish.
        Assert.Equal({"T24S1|Customer One|1 Rue|Lyon|69001|1|250000|10050|0|True", "T24S9|Gone||||0|0|0|1|True"}, rows)
    End Sub

    <Fact>
    Public Sub PurchaseLedger_ImportsTheSuppliersAndClosesRemovedOnes()
        Dim opco As String = PushTests.Opco
        PushTests.EnsureAccessConnection(_app)
        ' The supplier's currency, T24U, should come through as the target currencycode.
        _manager.ExecuteNonQuery("insert into dbo.pl_accounts (sucode, suname, suaddress, supostcode, su_currency_code) values ('T24P1', 'Supplier One', 'Dock 4', 'LS1', 'T24U')")
        ' T24P9 exists only in the target, so the run should close it by setting closed to 1, not
        ' delete it.
        _manager.ExecuteNonQuery("insert into dba.pledger (opco, pledgerid, name, closed) values (?, 'T24P9', 'Gone', '0')", opco)
        Using item As New AccessDimensions.PurchaseLedgerImportItem(_app, ConnectionModule.Purchase) With {.OperatingCompany = opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim rows As New List(Of String)
        Using reader = _manager.ExecuteReader("select p.pledgerid, p.name, coalesce(p.address1, ''), coalesce(p.postcode, ''), coalesce(p.currencycode, ''), p.closed, (x.pledgerid is not null) from dba.pledger p left join dba.pledger_xtra x on x.opco = p.opco and x.pledgerid = p.pledgerid where p.opco = ? and p.pledgerid like 'T24P%' order by p.pledgerid", opco)
            While reader.Read()
                rows.Add(String.Join("|", Enumerable.Range(0, 7).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        ' The new supplier T24P1 and the closed T24P9 both end up with a pledger_xtra row.
        Assert.Equal({"T24P1|Supplier One|Dock 4|LS1|T24U|0|True", "T24P9|Gone||||1|True"}, rows)
    End Sub

    <Fact>
    Public Sub ProductCategories_InsertsNewAndMarksRemovedObsolete()
        _manager.ExecuteNonQuery("insert into dbo.stk_category (cat_code, cat_description) values ('T24C1', 'Cables')")
        ' T24C9 is only in the target; T24C1 is only in the source.
        _manager.ExecuteNonQuery("insert into dba.prodcatg (opco_code, prodcateg, categdesc, obsolete, cataloguecode) values (?, 'T24C9', 'Gone', 0, 'SYSTEM')", Opco)
        Using item As New AccessDimensions.ProductCategoriesImportItem(_app, ConnectionModule.CRM) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim rows As New List(Of String)
        Using reader = _manager.ExecuteReader("select c.prodcateg, c.categdesc, c.obsolete, (x.prodcateg is not null) from dba.prodcatg c left join dba.prodcatg_xtra x on x.opco_code = c.opco_code and x.prodcateg = c.prodcateg where c.opco_code = ? order by c.prodcateg", Opco)
            While reader.Read()
                rows.Add(String.Join("|", Enumerable.Range(0, 4).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        ' Each category, new or obsolete, has its prodcatg_xtra row after the run.
        Assert.Equal({"T24C1|Cables|0|True", "T24C9|Gone|1|True"}, rows)
    End Sub

    <Fact>
    Public Sub StockItems_ImportsProductsWithTheirNotesAndMarksRemovedObsolete()
        ' The note's lines are separated by CR alone, and the prices 12.5 and 8 are expected back
        ' as 1250 and 800, in hundredths.
        _manager.ExecuteNonQuery("insert into dbo.stk_stock (stkcode, stk_description, stk_category, stk_sell_price, stk_cost_price, stk_notes) values ('T24I1', 'Item one', 'CAB', 12.5, 8, 'Line one' || chr(13) || 'Line two')")
        ' T24I1 has the stale description "Old", and T24I9 has no source record, so it should
        ' become obsolete with its prices unset.
        _manager.ExecuteNonQuery("insert into dba.proditem (opco_code, prodref, proddesc, prodcateg, prodtype, obsolete, cataloguecode) values (?, 'T24I1', 'Old', 'CAB', 'STOCK', 0, 'SYSTEM'), (?, 'T24I9', 'Gone', 'CAB', 'STOCK', 0, 'SYSTEM')", Opco, Opco)
        Using item As New AccessDimensions.StockItemsImportItem(_app, ConnectionModule.CRM) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim rows As New List(Of String)
        ' CR and LF in privatememo are written as the literal text \r and \n, so the line breaks
        ' can be compared inside one joined string.
        Using reader = _manager.ExecuteReader("select p.prodref, p.proddesc, coalesce(p.prodsell, 0), coalesce(p.prodcost, 0), replace(replace(coalesce(p.privatememo, ''), chr(13), '\r'), chr(10), '\n'), p.obsolete, (x.prodref is not null) from dba.proditem p left join dba.proditem_xtra x on x.opco_code = p.opco_code and x.prodref = p.prodref where p.opco_code = ? order by p.prodref", Opco)
            While reader.Read()
                rows.Add(String.Join("|", Enumerable.Range(0, 7).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        ' Access ends a note's lines with a carriage return; the CRM's memo with CR LF.
        Assert.Equal({"T24I1|Item one|1250|800|Line one\r\nLine two|0|True", "T24I9|Gone|0|0||1|True"}, rows)
    End Sub

    <Fact>
    Public Sub VatCountries_MarkTheHomeCountryAndTheEcMembersAndDeleteRemovedOnes()
        ' The home country is read from this table's row, so T4H is the country that should get
        ' vathome 1.
        _manager.ExecuteNonQuery("insert into dbo.sys_datainfo (home_country) values ('T4H')")
        ' co_ec_flag carries EC membership: T4H and T4E are members, T4O is not.
        _manager.ExecuteNonQuery("insert into dbo.sys_country (co_code, co_name, co_ec_flag) values ('T4H', 'Home', 1), ('T4E', 'Member', 1), ('T4O', 'Other', 0)")
        ' T4O starts out with wrong flags (1, 1) and T4X has no source country.
        _manager.ExecuteNonQuery("insert into dba.vatcountry (opco, countrycode, country, vathome, ecmember) values (?, 'T4O', 'Old', '1', '1'), (?, 'T4X', 'Gone', '0', '0')", Opco, Opco)
        Using item As New AccessDimensions.VatCountryImportItem(_app, ConnectionModule.CRM) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim rows As New List(Of String)
        Using reader = _manager.ExecuteReader("select countrycode, country, vathome, ecmember from dba.vatcountry where opco = ? order by countrycode", Opco)
            While reader.Read()
                rows.Add(String.Join(" ", Enumerable.Range(0, 4).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        ' T4E is inserted, T4H is inserted as home, T4O has its name and flags corrected to 0 0,
        ' and T4X is deleted outright rather than marked obsolete.
        Assert.Equal({"T4E Member 0 1", "T4H Home 1 1", "T4O Other 0 0"}, rows)
    End Sub

    <Fact>
    Public Sub DeliveryAddresses_AddNewUpdateChangedKeepTheirIdsAndMarkRemovedObsolete()
        Dim opco As String = PushTests.Opco
        PushTests.EnsureAccessConnection(_app)
        ' A1's address has two CR LF lines, while A3 has a single line and should leave
        ' locaddress2 empty.
        _manager.ExecuteNonQuery("insert into dbo.sl_addresses (ad_acc_code, ad_code, ad_name, ad_address, ad_postcode, ad_country) values ('T24D1', 'A1', 'Depot', 'Unit 2' || chr(13) || chr(10) || 'Park Rd', 'M1 1AA', 'UK'), ('T24D1', 'A3', 'Shop', 'High St', 'M2 2BB', 'UK')")
        ' The fixed location ids 92401 and 92402 let the read-back check whether existing rows
        ' kept their ids after the run.
        _manager.ExecuteNonQuery("insert into dba.deliverylocations (locationid, opco, sledgerid, accountsid, locationname, obsolete) values (92401, ?, 'T24D1', 'A1', 'Old depot', 0), (92402, ?, 'T24D1', 'A2', 'Closed', 0)", opco, opco)
        Using item As New AccessDimensions.DeliveryAddressUpdateImportItem(_app, ConnectionModule.Invoicing) With {.OperatingCompany = opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim rows As New List(Of String)
        ' The last column is True only for rows whose locationid is still one of the two seeded
        ' ids.
        Using reader = _manager.ExecuteReader("select accountsid, locationname, coalesce(locaddress1, ''), coalesce(locaddress2, ''), coalesce(postcode, ''), obsolete, locationid in (92401, 92402) from dba.deliverylocations where opco = ? and sledgerid = 'T24D1' order by accountsid", opco)
            While reader.Read()
                rows.Add(String.Join("|", Enumerable.Range(0, 7).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        ' A1 is updated in place with id 92401, A2 is kept and marked obsolete, and A3 is new, so
        ' its id is not one of the seeded ones.
        Assert.Equal({"A1|Depot|Unit 2|Park Rd|M1 1AA|0|True", "A2|Closed||||1|True", "A3|Shop|High St||M2 2BB|0|False"}, rows)
    End Sub

    <Fact>
    Public Sub StockLevels_AFromToRangeFromTheSettingsScreenTakesOnlyTheStockInIt()
        _manager.ExecuteNonQuery("insert into dbo.stk_stock (stkcode, stk_description, stk_physical, stk_allocated) values ('T24L1', 'One', 9, 3), ('T24L2', 'Two', 4, 0)")
        _manager.ExecuteNonQuery("insert into dba.stockbywarehouse (opco, stockref, warehousecode, physicalstock, salesorders, cataloguecode) values (?, 'T24L1', 'MAIN', 1, 1, 'SYSTEM'), (?, 'T24L9', 'MAIN', 2, 0, 'SYSTEM')", Opco, Opco)
        Using item As New AccessDimensions.StockLevelsImportItem(_app, ConnectionModule.CRM) With {.OperatingCompany = Opco}
            ' Initialise is called before the settings are read and changed, and RunScheduled
            ' comes after, so the run sees the range set here.
            item.Initialise()
            Dim settings = DirectCast(item.GetIntegrationItemSettings(), Import.FromToImportItemSettings)
            ' With From and To both T24L2, only that stock code falls within the range.
            settings.RangeType = Import.RangeType.UseRange
            settings.From = "T24L2"
            settings.To = "T24L2"
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim rows As New List(Of String)
        ' physicalstock::text shows the stored numeric with its scale, which is why the values
        ' read 1.0000 and not 1.
        Using reader = _manager.ExecuteReader("select stockref, physicalstock::text from dba.stockbywarehouse where opco = ? order by stockref", Opco)
            While reader.Read()
                rows.Add(reader.GetString(0) & " " & reader.GetString(1))
            End While
        End Using
        ' T24L1 and T24L9 lie outside the range: left as they were.
        Assert.Equal({"T24L1 1.0000", "T24L2 4.0000", "T24L9 2.0000"}, rows)
    End Sub

    <Fact>
    Public Sub PriceItems_UpdateThePricedProductsOnlyNeitherAddingNorRemovingAny()
        ' Both stock records exist, but only T24I1 already has a proditem row in the target.
        _manager.ExecuteNonQuery("insert into dbo.stk_stock (stkcode, stk_description, stk_category) values ('T24I1', 'Priced', 'CAB'), ('T24I2', 'New', 'CAB')")
        ' The prices are 19.99 and 5, and pr_text and pr_notes feed memo and privatememo; the
        ' notes use bare CR between lines.
        _manager.ExecuteNonQuery("insert into dbo.prc_price_recs (prcode, prc_price_line, prc_sell_price, pr_text, pr_notes) values ('T24I1', 1, 19.99, 'For sale', 'Cost' || chr(13) || 'plus'), ('T24I2', 1, 5, '', '')")
        ' T24I9 has no price record and prodsell is held in hundredths, as 1000 means 10.00.
        _manager.ExecuteNonQuery("insert into dba.proditem (opco_code, prodref, proddesc, prodcateg, prodtype, prodsell, selldecimals, obsolete, cataloguecode) values (?, 'T24I1', 'Priced', 'CAB', 'PRICE', 1000, 2, 0, 'SYSTEM'), (?, 'T24I9', 'Other', 'CAB', 'PRICE', 500, 2, 0, 'SYSTEM')", Opco, Opco)
        Using item As New AccessDimensions.PriceItemsImportItem(_app, ConnectionModule.CRM) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim rows As New List(Of String)
        Using reader = _manager.ExecuteReader("select prodref, prodsell, coalesce(memo, ''), replace(replace(coalesce(privatememo, ''), chr(13), '\r'), chr(10), '\n'), obsolete from dba.proditem where opco_code = ? order by prodref", Opco)
            While reader.Read()
                rows.Add(String.Join("|", Enumerable.Range(0, 5).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        ' T24I1 gets 1999 (19.99 times 100) along with its texts, T24I2 is not added, and T24I9
        ' stays unchanged and not obsolete.
        Assert.Equal({"T24I1|1999|For sale|Cost\r\nplus|0", "T24I9|500|||0"}, rows)
    End Sub
End Class
