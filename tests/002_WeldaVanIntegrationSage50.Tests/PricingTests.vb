' Seeds the Sage 50 schema with two price lists, their prices and two customer accounts. It then
' runs the price-list, discount and Sage-copy import items for opco T2A and compares the CRM
' tables they fill, row by row. The constructor clears leftovers before seeding and Dispose clears
' again, so each test starts from the same rows. Every test runs its items through RunScheduled
' inside a Using block and fails with the collected error text before it checks any rows.
Imports WeldaVan.Database

''' <summary>
''' 002's pricing from the Sage 50 stand-in (schema sage): its price lists' product prices and the customers' prices
''' from the list each account is on (dba.pricelist) and the stock records' quantity discount sets (dba.discmatrix).
''' </summary>
Public Class PricingTests
    Implements IDisposable

    ''' <summary>
    ''' Opco tags every CRM row the tests write or read. The Sage rows carry no opco, so they are
    ''' keyed by a T2A prefix or by numbers in the 92 ranges, which is what Cleanup deletes by.
    ''' </summary>
    Private Const Opco As String = "T2A"
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ImportTests.EnsureSageConnection(_manager)
        ' Cleanup runs before seeding so that rows left by a run that stopped before Dispose
        ' cannot clash with the inserts below.
        Cleanup()
        _manager.ExecuteNonQuery("insert into sage.stock (stock_code, description) values ('T2AP1', 'Pump'), ('T2AP2', '')")
        _manager.ExecuteNonQuery("insert into sage.currency (number, code, name) values (92, 'T2Z', 'Test pound')")
        ' Both lists are priced in currency 92, whose code T2Z is what the imports are expected to
        ' write as currencycode.
        _manager.ExecuteNonQuery("insert into sage.price_list (type, pricing_ref, name, currency) values ('C', 'T2ATRADE', 'Trade', 92), ('C', 'T2ARETAIL', 'Retail', 92)")
        ' Price 92001's 9.995 is expected back in dba.pricelist as 1000 hundredths, and 12 as
        ' 1200.
        _manager.ExecuteNonQuery("insert into sage.price (price_id, type, pricing_ref, stock_code, stored_price) values (92001, 'C', 'T2ATRADE', 'T2AP1', 9.995), (92002, 'C', 'T2ATRADE', 'T2AP2', 4), (92003, 'C', 'T2ARETAIL', 'T2AP1', 12)")
        ' T2AL2 is on no list, so it should end up with no customer rows.
        _manager.ExecuteNonQuery("insert into sage.sales_ledger (account_ref, name, price_list_ref) values ('T2AL1', 'On trade', 'T2ATRADE'), ('T2AL2', 'No list', null)")
        ' These are stale rows the imports should replace or drop: a wrong trade price of 1, a
        ' list T2AOLD that Sage no longer has, and a customer row for T2AL2. The three ?
        ' placeholders are filled in order, each with Opco.
        _manager.ExecuteNonQuery("insert into dba.pricelist (opco_code, pricelisttype, sledgerid, pricelistcode, prodref, currencycode, sellingprice) values (?, 'G', '*', 'T2ATRADE', 'T2AP1', 'T2Z', 1), (?, 'G', '*', 'T2AOLD', 'T2AP1', 'T2Z', 5), (?, 'S', 'T2AL2', 'T2ATRADE', 'T2AP1', 'T2Z', 7)", Opco, Opco, Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    ''' <summary>
    ''' Rows are deleted by prefix, id range or opco, so only this fixture's rows go, from both the
    ''' Sage tables and the CRM copies.
    ''' </summary>
    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from sage.stock_discount where stock_code like 'T2AP%'")
        _manager.ExecuteNonQuery("delete from sage.price where price_id between 92001 and 92009")
        _manager.ExecuteNonQuery("delete from sage.price_list where pricing_ref like 'T2A%'")
        _manager.ExecuteNonQuery("delete from sage.sales_ledger where account_ref like 'T2AL%'")
        _manager.ExecuteNonQuery("delete from sage.stock where stock_code like 'T2AP%'")
        _manager.ExecuteNonQuery("delete from sage.currency where number = 92")
        _manager.ExecuteNonQuery("delete from dba.pricelist where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.discmatrix where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from zaccounts.sage50_price_list where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from zaccounts.sage50_price where opco_code = ?", Opco)
    End Sub


    <Fact>
    Public Sub PriceLists_TakeEachListsProductPricesAndEachCustomersPricesFromItsList()
        ' The product-price item runs first and the customer-price item second; each is disposed
        ' before the next one starts.
        For Each item As Sage50.SageImportItem In {New Sage50.PricelistProductImportItem(ConnectionModule.Products, _app), New Sage50.PricelistCustomerImportItem(ConnectionModule.Products, _app)}
            Using item
                item.OperatingCompany = Opco
                Dim errors As List(Of String) = RunScheduled(item)
                Assert.True(errors.Count = 0, item.GetTitle() & ": " & String.Join(vbLf, errors))
            End Using
        Next
        ' One G row is expected per Sage price, carrying the list's name and the price in
        ' hundredths, plus one S row per price on T2AL1's list. The T2AOLD and T2AL2 rows must be
        ' gone, and the trade price of 1 replaced by 1000.
        Assert.Equal({"G * T2ARETAIL T2AP1 T2Z Retail 1200", "G * T2ATRADE T2AP1 T2Z Trade 1000", "G * T2ATRADE T2AP2 T2Z Trade 400", "S T2AL1 T2ATRADE T2AP1 T2Z Trade 1000", "S T2AL1 T2ATRADE T2AP2 T2Z Trade 400"},
                     ImportTests.Rows(_manager, Opco, "select pricelisttype, sledgerid, pricelistcode, prodref, currencycode, pricelistdesc, sellingprice from dba.pricelist where opco_code = ? order by pricelisttype, sledgerid, pricelistcode, prodref"))
    End Sub

    <Fact>
    Public Sub Discounts_MakeARowOfEachSetInUseNamedAfterTheProductOrItsSet()
        ' Set A has two levels for T2AP1, set B's only level has quantity 0, and set C belongs to
        ' T2AP2.
        _manager.ExecuteNonQuery("insert into sage.stock_discount (stock_code, disc_set, level, qty, rate) values ('T2AP1', 'A', 1, 10, 5), ('T2AP1', 'A', 2, 50, 7.5), ('T2AP1', 'B', 1, 0, 3), ('T2AP2', 'C', 1, 5, 2)")
        ' DISCA matches a set Sage still has and should be overwritten. DISCE has no set in Sage
        ' and should be removed.
        _manager.ExecuteNonQuery("insert into dba.discmatrix (opco, discountgroup, discountmatrix, discounttype, discountdesc, quantity1) values (?, 'DISCA', 'T2AP1', 'G', 'Old', 1), (?, 'DISCE', 'T2AP9', 'G', 'Gone', 1)", Opco, Opco)
        Using item As New Sage50.DiscountMatrixImportItem(ConnectionModule.Products, _app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' Set B's first level has no quantity, so it is not in use; the product without a description names its set;
        ' the levels past the last one used come as Sage keeps them (0).
        Assert.Equal({"DISCA T2AP1 G Pump 10 5 50 7.5 0", "DISCC T2AP2 G DISCC 5 2 0 0 0"},
                     ImportTests.Rows(_manager, Opco, "select discountgroup, discountmatrix, discounttype, discountdesc, quantity1, qtydiscount1, quantity2, qtydiscount2, quantity3 from dba.discmatrix where opco = ? order by discountmatrix, discountgroup"))
    End Sub

    <Fact>
    Public Sub SagePriceListsAndPrices_AreCopiedAsSageKeepsThemMatchedByListAndPriceId()
        ' Old copies: T2ATRADE under a stale name, which should be renamed, and T2AOLD, which Sage
        ' lacks and which should be removed.
        _manager.ExecuteNonQuery("insert into zaccounts.sage50_price_list (opco_code, type, pricing_ref, name, currency) values (?, 'C', 'T2ATRADE', 'Old name', 92), (?, 'C', 'T2AOLD', 'Gone', 92)", Opco, Opco)
        ' Price 92003 holds a stale 11, and 92009 no longer exists in Sage. Both lie in the id
        ' range that Cleanup clears.
        _manager.ExecuteNonQuery("insert into zaccounts.sage50_price (opco_code, price_id, type, pricing_ref, stock_code, stored_price) values (?, 92003, 'C', 'T2ARETAIL', 'T2AP1', 11), (?, 92009, 'C', 'T2AOLD', 'T2AP1', 1)", Opco, Opco)
        For Each item As Sage50.SageImportItem In {New Sage50.SagePriceListImportItem(ConnectionModule.Products, _app), New Sage50.SagePriceImportItem(ConnectionModule.Products, _app)}
            Using item
                item.OperatingCompany = Opco
                Dim errors As List(Of String) = RunScheduled(item)
                Assert.True(errors.Count = 0, item.GetTitle() & ": " & String.Join(vbLf, errors))
            End Using
        Next
        Assert.Equal({"C T2ARETAIL Retail 92", "C T2ATRADE Trade 92"},
                     ImportTests.Rows(_manager, Opco, "select type, pricing_ref, name, currency from zaccounts.sage50_price_list where opco_code = ? order by pricing_ref"))
        ' Unlike dba.pricelist, these copies keep Sage's units rather than hundredths: 4 stays 4,
        ' 12 replaces the stale 11, and 92001's seeded 9.995 reads back as 10.
        Assert.Equal({"92001 T2ATRADE T2AP1 10", "92002 T2ATRADE T2AP2 4", "92003 T2ARETAIL T2AP1 12"},
                     ImportTests.Rows(_manager, Opco, "select price_id, pricing_ref, stock_code, stored_price from zaccounts.sage50_price where opco_code = ? and price_id between 92001 and 92009 order by price_id"))
    End Sub
End Class
