Imports WeldaVan.Database

''' <summary>
''' 002's master-data imports from the Sage 50 stand-in (schema sage) into the CRM by key: the MAIN warehouse, stock
''' levels (in it), departments and VAT countries (the company's own country, from Sage Data Objects' setup, is the
''' VAT home).
''' </summary>
Public Class MasterDataTests
    Implements IDisposable

    Private Const Opco As String = "T2A"
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ImportTests.EnsureSageConnection(_manager)
        Cleanup()
        _manager.ExecuteNonQuery("insert into sage.stock (stock_code, description, qty_in_stock, qty_allocated) values ('T2AS1', 'One', 12, 2), ('T2AS2', 'Two', 5, 0)")
        _manager.ExecuteNonQuery("insert into dba.stockbywarehouse (opco, stockref, warehousecode, physicalstock, salesorders) values (?, 'T2AS1', 'MAIN', 1, 1), (?, 'T2AS9', 'MAIN', 4, 0), (?, 'T2AS9', 'OTHER', 7, 0)", Opco, Opco, Opco)
        _manager.ExecuteNonQuery("insert into sage.department (number, name) values (9201, 'Sales'), (9202, 'Service')")
        _manager.ExecuteNonQuery("insert into dba.department (opco, department, description) values (?, 9201, 'Old name'), (?, 9209, 'Gone')", Opco, Opco)
        _manager.ExecuteNonQuery("insert into sage.country (code, name, eu_member) values ('T1', 'Homeland', 1), ('T2', 'Neighbour', 1), ('T3', 'Faraway', 0)")
        _manager.ExecuteNonQuery("insert into sage.setup (customer_country_code) values ('T1')")
        _manager.ExecuteNonQuery("insert into dba.vatcountry (opco, countrycode, country, vathome, ecmember) values (?, 'T3', 'Old', '1', '1'), (?, 'T9', 'Gone', '0', '0')", Opco, Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from sage.stock where stock_code like 'T2A%'")
        _manager.ExecuteNonQuery("delete from dba.stockbywarehouse where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from sage.department where number between 9201 and 9209")
        _manager.ExecuteNonQuery("delete from dba.department where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from sage.country where code in ('T1', 'T2', 'T3')")
        _manager.ExecuteNonQuery("delete from sage.setup")
        _manager.ExecuteNonQuery("delete from dba.vatcountry where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.warehouse where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.proditem where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.proditem_xtra where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from sage.tax_code where code = 91")
        _manager.ExecuteNonQuery("delete from dba.vatrate where opco_code = ?", Opco)
    End Sub


    <Fact>
    Public Sub StockLevels_TakesSagesLevelsIntoTheMainWarehouseOnly()
        Using item As New Sage50.StockLevelsImportItem(ConnectionModule.Products, _app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"T2AS1 MAIN 12 2", "T2AS2 MAIN 5 0", "T2AS9 OTHER 7 0"}, ImportTests.Rows(_manager, Opco, "select stockref, warehousecode, physicalstock, salesorders from dba.stockbywarehouse where opco = ? order by stockref, warehousecode"))
    End Sub

    <Fact>
    Public Sub Departments_InsertsNewUpdatesChangedAndDeletesRemoved()
        Using item As New Sage50.DepartmentImportItem(ConnectionModule.Products, _app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"9201 Sales", "9202 Service"}, ImportTests.Rows(_manager, Opco, "select department, description from dba.department where opco = ? order by department"))
    End Sub

    <Fact>
    Public Sub VatCountries_MarkTheCompanysCountryAsHomeAndTakeEuMembership()
        Using item As New Sage50.VatCountryImportItem(ConnectionModule.Products, _app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"T1 Homeland 1 1 0", "T2 Neighbour 0 1 0", "T3 Faraway 0 0 0"}, ImportTests.Rows(_manager, Opco, "select countrycode, country, vathome, ecmember, vatregistered from dba.vatcountry where opco = ? order by countrycode"))
    End Sub

    <Fact>
    Public Sub VatRates_GiveEachSageTaxCodeARowForEveryCountryTypeAndTransactionType()
        _manager.ExecuteNonQuery("insert into sage.tax_code (code, description, rate1, rate1_date) values (91, 'Standard', 20, '2026-01-04')")
        _manager.ExecuteNonQuery("insert into dba.vatrate (opco_code, countrytype, transactiontype, taxcode, description, rate) values (?, 'H', 'S', 'T91', 'Old', 17.5)", Opco)
        Using item As New Sage50.VatRatesImportItem(ConnectionModule.SalesLedger, _app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"HP HS HU NP NS NU RP RS RU UP US UU Standard 20 2026-01-04"},
                     ImportTests.Rows(_manager, Opco, "select string_agg(countrytype || transactiontype, ' ' order by countrytype, transactiontype), min(description), max(rate), min(rate1date::date)::text from dba.vatrate where opco_code = ? and taxcode = 'T91' and description = 'Standard'"))
    End Sub

    <Fact>
    Public Sub Warehouses_MakeTheMainWarehouseOnceAndRenameItBack()
        Dim item As New Sage50.WarehousesImportItem(ConnectionModule.Products, _app) With {.OperatingCompany = Opco}
        item.Start()
        _manager.ExecuteNonQuery("update dba.warehouse set warehousename = 'Renamed' where opco = ?", Opco)
        item.Start()
        Assert.Equal({"MAIN Main Warehouse SYSTEM"}, ImportTests.Rows(_manager, Opco, "select warehousecode, warehousename, cataloguecode from dba.warehouse where opco = ?"))
    End Sub

    <Fact>
    Public Sub Products_ImportsSagesStockWithTheOptionsCostAndSagesFixedCodesAndMarksRemovedObsolete()
        _manager.ExecuteNonQuery("update sage.stock set stock_cat = 3, sales_price = 12.5, tax_code = 1, last_purchase_price = 8, average_cost_price = 7.5 where stock_code = 'T2AS1'")
        _manager.ExecuteNonQuery("update sage.stock set description = '', ignore_stk_lvl_flag = 1 where stock_code = 'T2AS2'")
        _manager.ExecuteNonQuery("insert into dba.proditem (opco_code, prodref, proddesc, obsolete, cataloguecode) values (?, 'T2AS9', 'Gone', 0, 'SYSTEM')", Opco)
        ' The cost is Sage's last purchase price (the company's option, ImportTests.EnsureSageConnection).
        Using item As New Sage50.ProductItemsImportItem(ConnectionModule.Products, _app, New Sage50.IntegrationExtension(_app)) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' A product without a description is described by its code; M, S1-S3 are Sage's fixed codes.
        Assert.Equal({"M Description Only 0 0 0", "S1 Non-Stocked (Taxable) 0 0 0", "S2 Non-Stocked (Zero Rated) 0 0 0", "S3 Service Item 0 0 1",
                      "T2AS1 One 1250 800 0", "T2AS2 T2AS2 0 0 0", "T2AS9 Gone   1"},
                     ImportTests.Rows(_manager, Opco, "select p.prodref, p.proddesc, coalesce(p.prodsell::text, ''), coalesce(p.prodcost::text, ''), p.obsolete from dba.proditem p where p.opco_code = ? order by p.prodref"))
        Assert.Equal(7, ImportTests.Rows(_manager, Opco, "select prodref from dba.proditem_xtra where opco_code = ?").Count)
    End Sub
End Class
