Imports WeldaVan.Database

''' <summary>
''' 018's product imports from the Opera stand-in: stock items (a blank category becomes the company's unassigned
''' category), their suppliers, levels per warehouse, quantity discounts and price lists.
''' </summary>
Public Class ProductTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        EnsureOperaConnection(_manager)
        Cleanup()
        ' The lower-case reference o9p2 is expected back as O9P2, and its empty cn_catag as the
        ' unassigned category.
        _manager.ExecuteNonQuery("insert into opera.cname (cn_ref, cn_desc, cn_catag, cn_sell, cn_cost, cn_supp, cn_supref, cn_supcost) values ('O9P1', 'Widget', 'O9A', 12.5, 8, 'O9SUP', 'W-1', 7.25), ('o9p2', 'Gadget', '', 3, 1, null, null, 0)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        ' upper() makes the prefix match the lower-case o9p2 too, which a plain like 'O9%' would
        ' miss.
        _manager.ExecuteNonQuery("delete from opera.cname where upper(cn_ref) like 'O9%'")
        _manager.ExecuteNonQuery("delete from opera.cstwh where cs_ref like 'O9%'")
        _manager.ExecuteNonQuery("delete from opera.cdisc where cd_ref like 'O9%'")
        ' Price rows use the P95 prefix, matching the product reference used in the price-list
        ' test.
        _manager.ExecuteNonQuery("delete from opera.cprice where cp_ref like 'P95%'")
        ' CRM tables differ in their company column, opco_code or opco, hence two loops. sledger
        ' is cleared because the discount tests insert a customer into it.
        For Each table As String In {"proditem", "proditem_xtra", "prodcatg", "prodcatg_xtra", "pricelist", "options_homecurrency"}
            _manager.ExecuteNonQuery("delete from dba." & table & " where opco_code = ?", Opco)
        Next
        For Each table As String In {"proditemsupplier", "stockbywarehouse", "discmatrix", "sledger"}
            _manager.ExecuteNonQuery("delete from dba." & table & " where opco = ?", Opco)
        Next
    End Sub

    <Fact>
    Public Sub Products_InsertThenUpdateUpperCasedAndABlankCategoryIsTheUnassignedOne()
        Dim errors As List(Of String) = RunItem(New Opera.OperaProductItems(_app, New Opera.OperaIntegrationExtension(_app)), ConnectionModule.Products)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        _manager.ExecuteNonQuery("update opera.cname set cn_sell = 13 where cn_ref = 'O9P1'")
        errors = RunItem(New Opera.OperaProductItems(_app, New Opera.OperaIntegrationExtension(_app)), ConnectionModule.Products)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' Prices and costs are expected at 100 times the Opera value, so 13 becomes 1300 and 8
        ' becomes 800.
        Assert.Equal({"O9P1 Widget O9A 1300 800 0", "O9P2 Gadget UNASSIGNED 300 100 0"}, Rows(_manager, "select prodref, proddesc, prodcateg, prodsell, prodcost, obsolete from dba.proditem where opco_code = ? order by prodref"))
        ' Only the unassigned category exists afterwards; the import does not create the O9A
        ' category that the widget names.
        Assert.Equal({"UNASSIGNED Unassigned Product Category"}, Rows(_manager, "select prodcateg, categdesc from dba.prodcatg where opco_code = ?"))
    End Sub

    <Fact>
    Public Sub ProductSuppliers_InsertThenUpdateTheItemsSupplier()
        Dim errors As List(Of String) = RunItem(New Opera.OperaProductSupplier(_app), ConnectionModule.Products)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        _manager.ExecuteNonQuery("update opera.cname set cn_supcost = 7.5 where cn_ref = 'O9P1'")
        errors = RunItem(New Opera.OperaProductSupplier(_app), ConnectionModule.Products)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' Only O9P1 names a supplier, so only one row is expected, and its updated cost of 7.5 is
        ' stored as 750.
        Assert.Equal({"O9P1 O9SUP W-1 750"}, Rows(_manager, "select prodref, supaccount, supref, supcost from dba.proditemsupplier where opco = ?"))
    End Sub

    <Fact>
    Public Sub StockByWarehouse_InsertThenUpdateEachWarehousesLevels()
        _manager.ExecuteNonQuery("insert into opera.cstwh (cs_ref, cs_whar, cs_instock, cs_saleord, cs_freest) values ('O9P1', 'MAIN', 10, 2, 8), ('O9P1', 'VAN', 3, 0, 3)")
        Dim errors As List(Of String) = RunItem(New Opera.OperaStockByWarehouse(_app), ConnectionModule.Products)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        _manager.ExecuteNonQuery("update opera.cstwh set cs_instock = 12, cs_freest = 10 where cs_ref = 'O9P1' and cs_whar = 'MAIN'")
        errors = RunItem(New Opera.OperaStockByWarehouse(_app), ConnectionModule.Products)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' Stock levels keep their plain values (12, not 1200), and only the MAIN row changed
        ' between runs.
        Assert.Equal({"O9P1 MAIN 12 2 10", "O9P1 VAN 3 0 3"}, Rows(_manager, "select stockref, warehousecode, physicalstock, salesorders, freestock from dba.stockbywarehouse where opco = ? order by warehousecode"))
    End Sub

    <Fact>
    Public Sub Discounts_InsertThenUpdateAndAGroupThatIsASalesLedgerIsTypeS()
        ' A sales ledger named O9CUST for the company makes the discount group of the same name a
        ' customer.
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name) values (?, 'O9CUST', 'Customer')", Opco)
        _manager.ExecuteNonQuery("insert into opera.cdisc (cd_group, cd_ref, cd_type, cd_desc, cd_qty1, cd_disc1) values ('O9CUST', 'O9P1', 'G', 'Account', 10, 5), ('TRADE', 'O9P1', 'G', 'Trade', 20, 2.5)")
        Dim errors As List(Of String) = RunItem(New Opera.OperaDiscountMatrix(_app), ConnectionModule.Products)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        _manager.ExecuteNonQuery("update opera.cdisc set cd_disc1 = 3 where cd_group = 'TRADE'")
        errors = RunItem(New Opera.OperaDiscountMatrix(_app), ConnectionModule.Products)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' Both source rows have cd_type G. O9CUST comes out as S because it matches the sales
        ' ledger, while TRADE keeps G. Quantity and discount are not scaled, so 3 stays 3.
        Assert.Equal({"O9CUST O9P1 S 10 5", "TRADE O9P1 G 20 3"}, Rows(_manager, "select discountgroup, discountmatrix, discounttype, quantity1, qtydiscount1 from dba.discmatrix where opco = ? order by discountgroup"))
    End Sub

    <Fact>
    Public Sub Discounts_AGroupWithAnApostropheThatIsASalesLedgerIsTypeS()
        ' The name with the quote goes in as a parameter, so the quote reaches both tables
        ' unchanged and the import's ledger match has to handle it.
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name) values (?, ?, 'Customer')", Opco, "O9O'NEIL")
        _manager.ExecuteNonQuery("insert into opera.cdisc (cd_group, cd_ref, cd_type, cd_desc, cd_qty1, cd_disc1) values (?, 'O9P1', 'G', 'Account', 10, 5)", "O9O'NEIL")
        Dim errors As List(Of String) = RunItem(New Opera.OperaDiscountMatrix(_app), ConnectionModule.Products)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        Assert.Equal({"O9O'NEIL O9P1 S"}, Rows(_manager, "select discountgroup, discountmatrix, discounttype from dba.discmatrix where opco = ?"))
    End Sub

    <Fact>
    Public Sub PriceList_InsertThenUpdateEachListsPriceStampedWithTheImportsCatalogue()
        _manager.ExecuteNonQuery("insert into opera.cprice (cp_list, cp_ref, cp_desc, cp_fcurr, cp_price) values ('RETAIL', 'P95P1', 'Retail', 'GBP', 15), ('TRADE', 'P95P1', 'Trade', 'GBP', 11)")
        Dim errors As List(Of String) = RunItem(New Opera.OperaPriceList(_app), ConnectionModule.Products)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        _manager.ExecuteNonQuery("update opera.cprice set cp_price = 16 where cp_list = 'RETAIL' and cp_ref = 'P95P1'")
        errors = RunItem(New Opera.OperaPriceList(_app), ConnectionModule.Products)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' Prices are expected at 100 times the source (16 becomes 1600) and stamped with catalogue
        ' SYSTEM, which cprice does not carry.
        Assert.Equal({"RETAIL P95P1 GBP 1600 SYSTEM", "TRADE P95P1 GBP 1100 SYSTEM"}, Rows(_manager, "select pricelistcode, prodref, currencycode, sellingprice, cataloguecode from dba.pricelist where opco_code = ? order by pricelistcode"))
    End Sub
End Class
