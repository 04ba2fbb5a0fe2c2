' Checks 011's master-data import items (warehouses, stock levels, products, categories, VAT
' countries, currencies and both ledgers) against company T11. It also checks the sales ledger's
' push of new CRM accounts back to Exchequer, and which items the extension offers under the
' current licence. Each fact writes JSON files into the data directory, sometimes seeds CRM rows,
' then runs an item through RunImport and reads the target table back. Several facts run the item
' twice, to show that a later run renames, updates, closes or marks obsolete the rows the first
' run wrote. The constructor and Dispose clear every table these facts touch.
Imports WeldaVan.Database

''' <summary>
''' 011's import items on 015's engine: records read through the Exchequer toolkit of the operating company's data
''' directory, compared by key with the CRM's rows.
''' </summary>
<Collection("Exchequer company")>
Public Class ImportTests
    Implements IDisposable

    ''' <summary>
    ''' A new App for each fact. The import items and the connection manager below are built on it.
    ''' </summary>
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    ''' <summary>
    ''' Rebuilds the data directory and registrations, then clears the company's rows, so seeded
    ''' rows and results from another fact cannot leak into this one.
    ''' </summary>
    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        EnsureCompany(_manager)
        Dispose()
    End Sub

    ''' <summary>
    ''' Removes the company's rows from each table a fact writes or seeds. Each _xtra table is
    ''' cleared before its main table.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.warehouse where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.stockbywarehouse where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.proditem where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.prodcatg_xtra where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.prodcatg where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.vatcountry where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.pledger where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.fcurrency where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.sledger_xtra where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.sledger where opco = ?", Opco)
    End Sub

    ''' <summary>
    ''' Returns each warehouse as its code, name and obsolete value joined by spaces, ordered by
    ''' code so that the expected lists can be compared in order.
    ''' </summary>
    Private Function Warehouses() As List(Of String)
        Dim result As New List(Of String)
        Using reader = _manager.ExecuteReader("select warehousecode, warehousename, obsolete from dba.warehouse where opco = ? order by warehousecode", Opco)
            While reader.Read()
                result.Add(reader.GetString(0) & " " & reader.GetString(1) & " " & reader.GetValue(2).ToString())
            End While
        End Using
        Return result
    End Function

    <Fact>
    Public Sub Warehouses_ComeFromTheToolkitsLocationsAndALaterRunRenamesAndRetiresThem()
        ' ssUseLocations is switched on, so the locations file is read.
        WriteFile("system", "{'ssUseLocations': true}")
        WriteFile("locations", "[{'loCode': 'MAIN', 'loName': 'Main Store'}, {'loCode': 'VAN1', 'loName': ''}]")
        Using item As New WarehouseImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' The "not set" warehouse is always there; a location without a name is named by its code.
        Assert.Equal({"*NOTSET* Not Set 0", "MAIN Main Store 0", "VAN1 VAN1 0"}, Warehouses())

        ' Second run: MAIN is renamed, and VAN1 no longer appears in Exchequer.
        WriteFile("locations", "[{'loCode': 'MAIN', 'loName': 'Main Warehouse'}]")
        Using item As New WarehouseImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' A warehouse gone from Exchequer is kept, marked obsolete.
        Assert.Equal({"*NOTSET* Not Set 0", "MAIN Main Warehouse 0", "VAN1 VAN1 1"}, Warehouses())
    End Sub

    <Fact>
    Public Sub StockLevels_ComeFromTheToolkitsStockItemsPerLocationAndALaterRunUpdatesThem()
        ' ssQtyDecimals 2 scales stored quantities by 100.
        WriteFile("system", "{'ssUseLocations': true, 'ssQtyDecimals': 2}")
        ' BOILERS, of stType 0, is a group and gets no levels. T11PUMP holds stock in three
        ' locations.
        WriteFile("stock", "[{'stCode': 'BOILERS', 'stType': 0}, " &
                  "{'stCode': 'T11PUMP', 'stType': 1, 'Locations': [{'slLocationCode': 'MAIN', 'slQtyInStock': 12.5, 'slQtyAllocated': 2}, {'slLocationCode': 'VAN1', 'slQtyInStock': 1}, {'slLocationCode': 'VAN2', 'slQtyInStock': 7}]}]")
        ' The company's warehouses whose stock levels are imported (d_admin_warehouse); VAN2's are not.
        _manager.ExecuteNonQuery("insert into dba.warehouse (opco, warehousecode, warehousename, importstocklevels) values (?, 'MAIN', 'Main', 1), (?, 'VAN1', 'Van 1', 1), (?, 'VAN2', 'Van 2', 0)", Opco, Opco, Opco)
        ' Formats both quantities with "0.##" in the invariant culture, so a stored 1250.00 reads
        ' as 1250 whatever the column's scale or the machine's culture.
        Dim levels = Function() As List(Of String)
                         Dim result As New List(Of String)
                         Using reader = _manager.ExecuteReader("select stockref, warehousecode, physicalstock, salesorders from dba.stockbywarehouse where opco = ? order by stockref, warehousecode", Opco)
                             While reader.Read()
                                 result.Add(reader.GetString(0) & " " & reader.GetString(1) & " " & CDec(reader.GetValue(2)).ToString("0.##", Globalization.CultureInfo.InvariantCulture) & " " & CDec(reader.GetValue(3)).ToString("0.##", Globalization.CultureInfo.InvariantCulture))
                             End While
                         End Using
                         Return result
                     End Function
        ' MAIN has 12.5 in stock, stored as 1250, and 2 allocated, stored as 200. VAN1 has 1 in
        ' stock, stored as 100, and no allocation, so 0. VAN2's warehouse has importstocklevels 0,
        ' so it gets no row.
        Using item As New StockByWarehouseImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' A group is no stock item; quantities are kept scaled by the quantity decimals.
        Assert.Equal({"T11PUMP MAIN 1250 200", "T11PUMP VAN1 100 0"}, levels())

        ' Second run: only MAIN is listed, with 10 in stock and no allocation. The expected result
        ' is a single MAIN row of 1000 and 0, so VAN1's row is gone and the old allocation is
        ' cleared.
        WriteFile("stock", "[{'stCode': 'T11PUMP', 'stType': 1, 'Locations': [{'slLocationCode': 'MAIN', 'slQtyInStock': 10}]}]")
        Using item As New StockByWarehouseImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"T11PUMP MAIN 1000 0"}, levels())
    End Sub

    <Fact>
    Public Sub ProductItems_ComeFromTheToolkitsStockRecordsAndALaterRunUpdatesThem()
        ' Sales and cost decimals of 2 scale prices and costs by 100.
        WriteFile("system", "{'ssSalesDecimals': 2, 'ssCostDecimals': 2}")
        ' The price comes from sales band A: 99.5, stored as 9950. The cost 60.25 is stored as
        ' 6025. The category comes from stParentCode. PUMPS, a type 0 group, does not become a
        ' product item, and the item writes catalogue SYSTEM.
        WriteFile("stock", "[{'stCode': 'PUMPS', 'stType': 0, 'stDesc': ['', 'Pumps']}, " &
                  "{'stCode': 'T11PUMP', 'stType': 1, 'stDesc': ['', 'Circulating pump'], 'stParentCode': 'PUMPS', 'SalesBands': {'A': {'stPrice': 99.5}}, 'stCostPrice': 60.25, 'stVATCode': 'S', 'stBarCode': '5012345'}]")
        ' Reads the eight product columns as a pipe-joined string per product, ordered by
        ' reference.
        Dim products = Function() As List(Of String)
                           Dim result As New List(Of String)
                           Using reader = _manager.ExecuteReader("select prodref, proddesc, prodcateg, prodsell, selldecimals, prodcost, barcode, cataloguecode from dba.proditem where opco_code = ? order by prodref", Opco)
                               While reader.Read()
                                   result.Add(String.Join("|", Enumerable.Range(0, 8).Select(Function(i) reader.GetValue(i).ToString())))
                               End While
                           End Using
                           Return result
                       End Function
        Using item As New ProductItemsImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"T11PUMP|Circulating pump|PUMPS|9950|2|6025|5012345|SYSTEM"}, products())

        ' Second run: the description changes and the price rises to 105, stored as 10500. The
        ' PUMPS group is missing from this file, yet the product still keeps PUMPS as its
        ' category.
        WriteFile("stock", "[{'stCode': 'T11PUMP', 'stType': 1, 'stDesc': ['', 'Circulating pump A2'], 'stParentCode': 'PUMPS', 'SalesBands': {'A': {'stPrice': 105}}, 'stCostPrice': 60.25, 'stVATCode': 'S', 'stBarCode': '5012345'}]")
        Using item As New ProductItemsImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"T11PUMP|Circulating pump A2|PUMPS|10500|2|6025|5012345|SYSTEM"}, products())
    End Sub

    <Fact>
    Public Sub ProductCategories_ComeFromTheToolkitsStockGroupsAndOnesGoneAreMarkedObsolete()
        ' HEATING has no parent. PUMPS has an empty description and HEATING as its parent.
        ' T11PUMP, of stType 1, is a stock item, not a category.
        WriteFile("stock", "[{'stCode': 'HEATING', 'stType': 0, 'stDesc': ['', 'Heating']}, {'stCode': 'PUMPS', 'stType': 0, 'stDesc': ['', ''], 'stParentCode': 'HEATING'}, " &
                  "{'stCode': 'T11PUMP', 'stType': 1, 'stDesc': ['', 'Circulating pump'], 'stParentCode': 'PUMPS'}]")
        ' OLD is seeded with catalogue SYSTEM and is absent from Exchequer, so the run should mark
        ' it obsolete rather than delete it.
        _manager.ExecuteNonQuery("insert into dba.prodcatg (opco_code, prodcateg, categdesc, obsolete, cataloguecode) values (?, 'OLD', 'Old group', 0, 'SYSTEM')", Opco)
        Using item As New ProductCategoriesImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim categories As New List(Of String)
        ' coalesce turns a missing parent into an empty string, so top-level categories show an
        ' empty third field.
        Using reader = _manager.ExecuteReader("select prodcateg, categdesc, coalesce(parentcateg, ''), obsolete from dba.prodcatg where opco_code = ? order by prodcateg", Opco)
            While reader.Read()
                categories.Add(String.Join("|", Enumerable.Range(0, 4).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        ' Exchequer's stock groups are the categories (a group without a description is named by its code); one that came
        ' from Exchequer (catalogue SYSTEM) and is gone there is kept, obsolete.
        Assert.Equal({"HEATING|Heating||0", "OLD|Old group||1", "PUMPS|PUMPS|HEATING|0"}, categories)
    End Sub

    <Fact>
    Public Sub VatCountries_AreTheEuCountriesWithTheCompanysCountryAsVatHome()
        ' Only the company's country code is supplied; the list of EU countries does not come from
        ' the file.
        WriteFile("system", "{'ssCompanyCountryCode': '353'}")
        Using item As New VATCountryImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' 25 of the company's rows are expected to be flagged as EU members.
        Assert.Equal(25, CInt(_manager.ExecuteScalar("select count(*) from dba.vatcountry where opco = ? and ecmember = '1'", Opco)))
        ' Exchequer's company country (353: Ireland) is the VAT home.
        Assert.Equal("IE", CStr(_manager.ExecuteScalar("select countrycode from dba.vatcountry where opco = ? and vathome = '1'", Opco)))
    End Sub

    <Fact>
    Public Sub Currencies_ComeFromTheToolkitsSetupAndOnesGoneAreMarkedObsolete()
        ' Currencies[0] is empty. GBP, first after it, has no daily rate and is expected as the
        ' home currency with rate 10000. EUR's 1.15 is stored as 11500.
        WriteFile("system", "{'ssCurrencyVersion': 1, 'Currencies': [{}, {'scSymbol': 'GBP', 'scDesc': 'Sterling'}, {'scSymbol': 'EUR', 'scDesc': 'Euro', 'scDailyRate': 1.15}]}")
        ' USD exists only in the CRM, so the run should keep it with its rate of 12500 and mark it
        ' obsolete.
        _manager.ExecuteNonQuery("insert into dba.fcurrency (opco_code, fcurrcode, fcurrdesc, fcurrrate, fcurrdec, homecurrency, obsolete) values (?, 'USD', 'Dollar', 12500, 2, 0, 0)", Opco)
        Using item As New FCurrencyImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim currencies As New List(Of String)
        Using reader = _manager.ExecuteReader("select fcurrcode, fcurrdesc, fcurrrate, homecurrency, obsolete from dba.fcurrency where opco_code = ? order by fcurrcode", Opco)
            While reader.Read()
                currencies.Add(String.Join(" ", Enumerable.Range(0, 5).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        ' Rates are scaled by 10000; Exchequer's first currency is the home currency.
        Assert.Equal({"EUR Euro 11500 0 0", "GBP Sterling 10000 1 0", "USD Dollar 12500 0 1"}, currencies)
    End Sub

    <Fact>
    Public Sub SalesLedgers_ComeFromTheToolkitsCustomersAndOnesGoneAreClosed()
        ' The current year and period are set in the system file alongside the customers and
        ' transactions the ledger import reads.
        WriteFile("system", "{'ssCurrentYear': 2026, 'ssCurrentPeriod': 6}")
        WriteFile("customers", "[{'acCode': 'ACME01', 'acCompany': 'Acme Ltd', 'acPostCode': 'LS1 1AA', 'acCreditLimit': 5000, 'acAddress': {'Lines': ['', '1 High St', '', 'Leeds']}}, " &
                  "{'acCode': 'STOP01', 'acCompany': 'Stopped Ltd', 'acAccStatus': 2}]")
        ' One invoice of 2 × 250 = 500 net plus 100 VAT gives a balance of 600, stored as 60000.
        ' The credit limit of 5000 is stored unscaled.
        WriteFile("transactions", "[{'thOurRef': 'SIN0000001', 'thDocType': 0, 'thAcCode': 'ACME01', 'thTransDate': '20260320', 'Lines': [{'tlQty': 2, 'tlNetValue': 250, 'tlVATAmount': 100}]}]")
        Dim ledgers = Function() As List(Of String)
                          Dim result As New List(Of String)
                          Using reader = _manager.ExecuteReader("select sledgerid, name, address1, address3, postcode, balance, creditlimit, onstop, closed from dba.sledger where opco = ? order by sledgerid", Opco)
                              While reader.Read()
                                  result.Add(String.Join("|", Enumerable.Range(0, 9).Select(Function(i) reader.GetValue(i).ToString())))
                              End While
                          End Using
                          Return result
                      End Function
        ' The same extension instance is passed to the item in both runs.
        Dim extension As New ExchequerIntegrationExtension(_app)
        Using item As New SalesLedgerImportItem(_app, extension) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' The balance (invoiced, VAT included) in pence; an account on stop is marked so.
        Assert.Equal({"ACME01|Acme Ltd|1 High St|Leeds|LS1 1AA|60000|5000|0|0", "STOP01|Stopped Ltd||||0|0|1|0"}, ledgers())

        ' Second run: ACME01 is renamed, and STOP01 no longer appears. STOP01 should become closed
        ' while keeping its onstop flag and its other values.
        WriteFile("customers", "[{'acCode': 'ACME01', 'acCompany': 'Acme Holdings Ltd', 'acPostCode': 'LS1 1AA', 'acCreditLimit': 5000, 'acAddress': {'Lines': ['', '1 High St', '', 'Leeds']}}]")
        Using item As New SalesLedgerImportItem(_app, extension) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' A ledger gone from Exchequer is kept, closed.
        Assert.Equal({"ACME01|Acme Holdings Ltd|1 High St|Leeds|LS1 1AA|60000|5000|0|0", "STOP01|Stopped Ltd||||0|0|1|1"}, ledgers())
    End Sub

    <Fact>
    Public Sub SalesLedgers_RunWithoutAScheduleFirstPushTheCrmsNewLedgersToExchequer()
        WriteFile("system", "{'ssCurrentYear': 2026, 'ssCurrentPeriod': 6}")
        WriteFile("customers", "[]")
        WriteFile("transactions", "[]")
        ' T11NEW exists only in the CRM, with tempaccount '1' and modifiedoffline 1, while
        ' Exchequer's customers file is empty.
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, creditlimit, balance, ismodelaccount, closed, settlementdays1, settlementdays2, compoundoveralldiscount, tempaccount, modifiedoffline) values (?, 'T11NEW', 'Newco Ltd', 2500, 0, '0', '0', 0, 0, 0, '1', 1)", Opco)
        Using item As New SalesLedgerImportItem(_app, New ExchequerIntegrationExtension(_app)) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' Single fails unless the customers file now holds exactly one account, the one the run
        ' wrote back.
        Dim account = Newtonsoft.Json.Linq.JArray.Parse(IO.File.ReadAllText(IO.Path.Combine(DataDirectory, "customers.json"))).Single()
        Assert.Equal("T11NEW", CStr(account("acCode")))
        Assert.Equal("Newco Ltd", CStr(account("acCompany")))
    End Sub

    <Fact>
    Public Sub PurchaseLedgers_ComeFromTheToolkitsSuppliersAndOnesGoneAreClosed()
        WriteFile("system", "{'ssCurrentYear': 2026, 'ssCurrentPeriod': 6}")
        ' SHUT01's acAccStatus of 3 is expected to close its ledger.
        WriteFile("suppliers", "[{'acCode': 'PARTS1', 'acCompany': 'Parts Ltd', 'acPostCode': 'M1 1AA'}, {'acCode': 'SHUT01', 'acCompany': 'Shut Ltd', 'acAccStatus': 3}]")
        ' One purchase invoice of 100 + 20 gives PARTS1 a balance of 120, stored as 12000.
        WriteFile("transactions", "[{'thOurRef': 'PIN0000001', 'thDocType': 10, 'thAcCode': 'PARTS1', 'thTransDate': '20260410', 'Lines': [{'tlQty': 1, 'tlNetValue': 100, 'tlVATAmount': 20}]}]")
        ' GONE01 exists only in the CRM, so the run should close it.
        _manager.ExecuteNonQuery("insert into dba.pledger (opco, pledgerid, name, closed) values (?, 'GONE01', 'Gone Ltd', '0')", Opco)
        Using item As New PurchaseLedgerImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim ledgers As New List(Of String)
        ' coalesce turns a missing postcode or balance into an empty string or 0, matching the
        ' expected text for the closed accounts.
        Using reader = _manager.ExecuteReader("select pledgerid, name, coalesce(postcode, ''), coalesce(balance, 0), closed from dba.pledger where opco = ? order by pledgerid", Opco)
            While reader.Read()
                ledgers.Add(String.Join("|", Enumerable.Range(0, 5).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        ' A supplier's balance is what the company owes it, in pence; closed accounts and ones gone are closed.
        Assert.Equal({"GONE01|Gone Ltd||0|1", "PARTS1|Parts Ltd|M1 1AA|12000|0", "SHUT01|Shut Ltd||0|1"}, ledgers)
    End Sub

    <Fact>
    Public Sub Extension_LoadedByNameOffersTheItemsOfLicensedModulesOnly()
        ' Deletes the extension's registration row before OfferedItems is called with its id, type
        ' name and assembly. EnsureCompany inserts the row again for the next fact.
        _manager.ExecuteNonQuery("delete from dba.system_extensions where extensionid = ?", ExtensionId)
        Dim offered As List(Of BatchIntegrationItem) = OfferedItems(_app, ExtensionId, "WeldaVan.Integration.Exchequer.ExchequerIntegrationExtension", GetType(ExchequerIntegrationExtension).Assembly)
        Dim system As PsSystem = _app.GetPsSystem()
        ' Each expected value is computed from the licence, so the fact holds whichever modules
        ' are licensed. Warehouses need products and pricing or sales ledger integration. Sales
        ' ledgers need sales ledger integration. Purchase orders need purchase history.
        Assert.Equal(system.IsModuleLicensed(PscrmModules.ProductsAndPricing) OrElse system.IsModuleLicensed(PscrmModules.SalesLedgerIntegration), offered.Any(Function(i) TypeOf i Is WarehouseImportItem))
        Assert.Equal(system.IsModuleLicensed(PscrmModules.SalesLedgerIntegration), offered.Any(Function(i) TypeOf i Is SalesLedgerImportItem))
        Assert.Equal(system.IsModuleLicensed(PscrmModules.PurchaseHistory), offered.Any(Function(i) TypeOf i Is PurchaseOrdersImportItem))
        ' Offline orders are confirmed whatever is licensed.
        Assert.Contains(offered, Function(i) TypeOf i Is ConfirmOfflineOrdersItem)
    End Sub
End Class
