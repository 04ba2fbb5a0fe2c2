' Checks four import items that copy an Exchequer company's pricing into the CRM. Price bands,
' stock quantity breaks and customers' discounts go into zaccounts tables, and stock items'
' supplier codes go into dba.proditemsupplier. Each test writes the system file, whose Currencies
' array maps a currency number to a symbol by index, plus a stock or customers file. It runs the
' item through RunImport, requires no errors and compares the resulting rows. Dispose clears all
' four tables for the company, and the constructor calls it so each test starts empty.
Imports WeldaVan.Database

''' <summary>
''' 011's pricing imports: Exchequer's stock price bands, stock quantity breaks and customers' special prices into the
''' CRM's copies in schema zaccounts, and the suppliers' codes and prices of its stock items into the CRM's products.
''' </summary>
<Collection("Exchequer company")>
Public Class PricingTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        EnsureCompany(_manager)
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from zaccounts.exch_sp_priceband where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from zaccounts.exch_sp_stockqtybreak where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from zaccounts.exch_sp_accountdiscount where opco_code = ?", Opco)
        ' Supplier rows are keyed by the column opco, not opco_code as in the zaccounts tables.
        _manager.ExecuteNonQuery("delete from dba.proditemsupplier where opco = ?", Opco)
    End Sub


    <Fact>
    Public Sub PriceBands_AreTheStockItemsPricedBandsAndALaterRunUpdatesThem()
        ' Index 0 of Currencies is left empty so that currency number 1 is GBP.
        WriteFile("system", "{'Currencies': [{}, {'scSymbol': 'GBP'}]}")
        ' Band B has price 0, which the import leaves out.
        WriteFile("stock", "[{'stCode': 'T11PUMP', 'stType': 1, 'SalesBands': {'A': {'stPrice': 99.5, 'stCurrency': 1}, 'B': {'stPrice': 0}, 'C': {'stPrice': 89, 'stCurrency': 1}}}]")
        Using item As New StockPriceBandsImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' A band without a price is none.
        Assert.Equal({"T11PUMP|A|GBP|99.5", "T11PUMP|C|GBP|89"}, Rows(_manager, "select prodref, band, currencycode, trim_scale(price) from zaccounts.exch_sp_priceband where opco_code = ? order by band"))

        ' The second run raises band A to 105 and omits B. Afterwards the table holds one row each
        ' for A and C.
        WriteFile("stock", "[{'stCode': 'T11PUMP', 'stType': 1, 'SalesBands': {'A': {'stPrice': 105, 'stCurrency': 1}, 'C': {'stPrice': 89, 'stCurrency': 1}}}]")
        Using item As New StockPriceBandsImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"T11PUMP|A|GBP|105", "T11PUMP|C|GBP|89"}, Rows(_manager, "select prodref, band, currencycode, trim_scale(price) from zaccounts.exch_sp_priceband where opco_code = ? order by band"))
    End Sub

    <Fact>
    Public Sub QuantityBreaks_AreTheStockItemsBreaksByType()
        WriteFile("system", "{'Currencies': [{}, {'scSymbol': 'GBP'}]}")
        ' Type 0 sets a new band price and type 1 a band discount percentage. Only the second
        ' break has effective dates.
        WriteFile("stock", "[{'stCode': 'T11PUMP', 'stType': 1, 'QtyBreaks': [{'qbQuantityFrom': 10, 'qbQuantityTo': 49, 'qbType': 0, 'qbCurrency': 1, 'qbPriceBand': 'A', 'qbPrice': 90}, " &
                  "{'qbQuantityFrom': 50, 'qbQuantityTo': 99, 'qbType': 1, 'qbCurrency': 1, 'qbPriceBand': 'A', 'qbDiscPercent': 12.5, 'qbUseEffectiveDates': true, 'qbDateEffectiveFrom': '20260101', 'qbDateEffectiveTo': '20261231'}]}]")
        Using item As New StockQuantityBreakImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' A new price of a band (type 0) or a band's discount percentage (type 1); breaks without dates run from 1901.
        Assert.Equal({"T11PUMP|1901-01-01|10|49|GBP|0|A|90|0", "T11PUMP|2026-01-01|50|99|GBP|1|A|12.5|1"},
                     Rows(_manager, "select stockcode, startdate::text, trim_scale(startqty), trim_scale(endqty), currencycode, typecode, priceband, trim_scale(case typecode when 0 then price else discountpercent end), useeffectivedates from zaccounts.exch_sp_stockqtybreak where opco_code = ? order by startqty"))
    End Sub

    <Fact>
    Public Sub QuantityBreaks_ADatedBreakWithoutAnEndDateRunsTo2500()
        WriteFile("system", "{'Currencies': [{}, {'scSymbol': 'GBP'}]}")
        ' A break that uses effective dates but gives only a start date.
        WriteFile("stock", "[{'stCode': 'T11PUMP', 'stType': 1, 'QtyBreaks': [{'qbQuantityFrom': 50, 'qbQuantityTo': 99, 'qbType': 0, 'qbCurrency': 1, 'qbPriceBand': 'A', 'qbPrice': 80, 'qbUseEffectiveDates': true, 'qbDateEffectiveFrom': '20260101'}]}]")
        Using item As New StockQuantityBreakImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' The missing end date is stored as 2500-01-01, which keeps the break open.
        Assert.Equal({"2026-01-01|2500-01-01|50|80"}, Rows(_manager, "select startdate::text, enddate::text, trim_scale(startqty), trim_scale(price) from zaccounts.exch_sp_stockqtybreak where opco_code = ?"))
    End Sub

    <Fact>
    Public Sub AccountDiscounts_AreTheCustomersSpecialPricesAndTheirQuantityBreaks()
        WriteFile("system", "{'Currencies': [{}, {'scSymbol': 'GBP'}]}")
        ' ACME01 has a type 5 special price with a discount value and a type 4 entry with its own
        ' quantity breaks. STOP01 has acAccStatus 2.
        WriteFile("customers", "[{'acCode': 'ACME01', 'Discounts': [{'adStockCode': 'T11PUMP', 'adType': 5, 'adCurrency': 1, 'adDiscValue': 7.5}, " &
                  "{'adStockCode': 'T11VALVE', 'adType': 4, 'QtyBreaks': [{'qbQuantityFrom': 5, 'qbQuantityTo': 20, 'qbType': 0, 'qbCurrency': 1, 'qbPriceBand': 'B', 'qbPrice': 12}]}]}, " &
                  "{'acCode': 'STOP01', 'acAccStatus': 2, 'Discounts': [{'adStockCode': 'T11PUMP', 'adType': 5, 'adCurrency': 1, 'adDiscValue': 9}]}]")
        Using item As New AccountDiscountImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            ' The type 5 price is stored with start quantity 0, and the type 4 entry becomes one
            ' row at its break's start quantity of 5.
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' An account on stop gets no special prices; a quantity-break discount is one row a break.
        Assert.Equal({"ACME01|T11PUMP|0|GBP|5|7.5", "ACME01|T11VALVE|5|GBP|0|12"},
                     Rows(_manager, "select sledgerid, stockcode, trim_scale(startqty), currencycode, typecode, trim_scale(case typecode when 5 then discountvalue else price end) from zaccounts.exch_sp_accountdiscount where opco_code = ? order by stockcode"))
    End Sub

    <Fact>
    Public Sub AccountDiscounts_AnOpenEndedPriceAndABreakFromAThousandAreLeftAsTheyAreByALaterRun()
        WriteFile("system", "{'Currencies': [{}, {'scSymbol': 'GBP'}]}")
        ' The price has a start date but no end date, and the break starts at quantity 1000.
        WriteFile("customers", "[{'acCode': 'ACME01', 'Discounts': [{'adStockCode': 'T11PUMP', 'adType': 5, 'adCurrency': 1, 'adDiscValue': 7.5, 'adUseEffectiveDates': true, 'adDateEffectiveFrom': '20260101'}, " &
                  "{'adStockCode': 'T11VALVE', 'adType': 4, 'QtyBreaks': [{'qbQuantityFrom': 1000, 'qbQuantityTo': 5000, 'qbType': 0, 'qbCurrency': 1, 'qbPriceBand': 'B', 'qbPrice': 12}]}]}]")
        ' The same file is imported twice: the first run inserts the rows and the second must find
        ' nothing to change.
        For run As Integer = 1 To 2
            Using item As New AccountDiscountImportItem(_app) With {.OperatingCompany = Opco}
                Dim errors As List(Of String) = RunImport(item)
                Assert.True(errors.Count = 0, String.Join(vbLf, errors))
                ' Zero inserts and deletes on the second run show that the stored rows, with their
                ' 2500 end dates, match the incoming ones and are not replaced.
                If run = 2 Then Assert.Equal(0, item.RowsInserted + item.RowsDeleted)
            End Using
        Next
        ' A price without an end date runs to 2500.
        Assert.Equal({"T11PUMP|2026-01-01|2500-01-01|0", "T11VALVE|1901-01-01|2500-01-01|1000"},
                     Rows(_manager, "select stockcode, startdate::text, enddate::text, trim_scale(startqty) from zaccounts.exch_sp_accountdiscount where opco_code = ? order by stockcode"))
    End Sub

    <Fact>
    Public Sub ProductSuppliers_AreTheStockItemsSuppliersCodesAndReorderPrices()
        ' Currency 2 is EUR, and ssCostDecimals 2 gives the cost's decimal count.
        WriteFile("system", "{'Currencies': [{}, {'scSymbol': 'GBP'}, {'scSymbol': 'EUR'}], 'ssCostDecimals': 2}")
        ' The reorder price 42.5 in currency 2 is stored as 4250 with costdecimals 2, in EUR, and
        ' the reorder quantity 6 becomes supecqty. The second alternative code has an empty
        ' account and yields no row.
        WriteFile("stock", "[{'stCode': 'T11PUMP', 'stType': 1, 'AltCodes': [{'ascAltCode': 'GF-100', 'ascAltDesc': 'Pump 100', 'ascAcCode': 'PARTS1', 'ascUseReorderPrice': true, 'ascReorderPrice': 42.5, 'ascReorderCurrency': 2, 'ascUseReorderQty': true, 'ascReorderQty': 6}, " &
                  "{'ascAltCode': 'BAR-1', 'ascAcCode': ''}]}]")
        Using item As New ProductSuppliersImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' An alternative code without a supplier account is none; the reorder price in the currency's cost decimals.
        Assert.Equal({"T11PUMP|PARTS1|GF-100|Pump 100|EUR|4250|2|6"},
                     Rows(_manager, "select prodref, supaccount, supref, supdesc, supfcurrcode, supcost, costdecimals, trim_scale(supecqty) from dba.proditemsupplier where opco = ?"))
    End Sub
End Class
