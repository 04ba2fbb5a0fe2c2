' Checks 011's history import items, which read Exchequer's transactions file (plus the system,
' stock, customer and supplier files a fact needs) into the CRM's sales order, sales transaction,
' purchase order and purchase invoice tables for company T11. Each fact writes the JSON files and
' may insert CRM rows first, for items that only update existing lines. It then runs one item
' through RunImport, requires an empty error list, and compares the rows read back with Rows. The
' constructor and Dispose clear the four history tables around every fact, and the shared
' collection keeps these facts apart from the others that use the same data directory.
Imports WeldaVan.Database

''' <summary>
''' 011's history imports: Exchequer's sales orders, posted invoices and what is left to pay on them, its
''' outstanding purchase orders and its purchase credits, brought into the CRM's history tables.
''' </summary>
<Collection("Exchequer company")>
Public Class HistoryTests
    Implements IDisposable

    ''' <summary>
    ''' Each fact gets its own App, and the items and the connection manager below are built on it.
    ''' </summary>
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    ''' <summary>
    ''' EnsureCompany rebuilds the data directory and the registrations. Dispose then removes any
    ''' history rows an earlier or aborted run left, so each fact starts from empty tables.
    ''' </summary>
    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        EnsureCompany(_manager)
        Dispose()
    End Sub

    ''' <summary>
    ''' Clears every history table a fact writes to or seeds. It runs both before and after each
    ''' fact.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.salesorder_header where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.salestrans where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.purchaseorder where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.purchaseinvoice where opco = ?", Opco)
    End Sub


    <Fact>
    Public Sub SalesOrderHeaders_AreExchequersSalesOrdersWithTheirTotals()
        ' Currencies[0] is an empty object, so thCurrency 1 selects the GBP entry.
        WriteFile("system", "{'Currencies': [{}, {'scSymbol': 'GBP'}]}")
        ' The SIN transaction, doc type 0, is there to show that only doc type 8 orders become
        ' headers. The order's one line gives net 2 × 125 = 250 and VAT 50, so gross is 300.
        WriteFile("transactions", "[{'thOurRef': 'SIN0000001', 'thDocType': 0, 'thAcCode': 'ACME01', 'thTransDate': '20260301', 'Lines': [{'tlQty': 1, 'tlNetValue': 10}]}, " &
                  "{'thOurRef': 'SOR0000001', 'thDocType': 8, 'thAcCode': 'ACME01', 'thYourRef': 'PO-1', 'thCurrency': 1, 'thTransDate': '20260320', 'Lines': [{'tlQty': 2, 'tlNetValue': 125, 'tlVATAmount': 50}]}]")
        Using item As New SalesOrderHeadersImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' Orders only; net, tax and gross in the order's currency.
        Assert.Equal({"SOR0000001|ACME01|2026-03-20|PO-1|GBP|250|50|300|Exchequer"},
                     Rows(_manager, "select ordernumber, sledgerid, orderdate::text, customerref, currencycode, trim_scale(netvalue), trim_scale(taxvalue), trim_scale(grossvalue), platform from dba.salesorder_header where opco = ?"))
    End Sub

    <Fact>
    Public Sub Payments_MarkTheInvoicesExchequerHasNothingLeftToPayOnAsPaid()
        ' SIN0000001 totals 100 + 20 = 120 and has 120 paid, so both of its CRM lines should be
        ' flagged P. SIN0000002 has no thAmountPaid, so it keeps its '0' flag, but its due date is
        ' still written.
        WriteFile("transactions", "[{'thOurRef': 'SIN0000001', 'thDocType': 0, 'thAcCode': 'ACME01', 'thDueDate': '20260430', 'thAmountPaid': 120, 'Lines': [{'tlQty': 1, 'tlNetValue': 100, 'tlVATAmount': 20}]}, " &
                  "{'thOurRef': 'SIN0000002', 'thDocType': 0, 'thAcCode': 'ACME01', 'thDueDate': '20260515', 'Lines': [{'tlQty': 1, 'tlNetValue': 50}]}]")
        ' The invoices' lines as the invoice import brought them into the CRM.
        _manager.ExecuteNonQuery("insert into dba.salestrans (opco, invoiceno, inv_line, inv_document, inv_paidflag) values (?, 'SIN0000001', 1, 'I', '0'), (?, 'SIN0000001', 2, 'I', '0'), (?, 'SIN0000002', 1, 'I', '0')", Opco, Opco, Opco)
        ' From and To are set on the item's settings before RunImport. They bound the invoice
        ' references the item considers, and both test invoices fall inside this range.
        Using item As New PaymentsImportItem(_app) With {.OperatingCompany = Opco}
            item.GetIntegrationItemSettings().From = "SIN0000001"
            item.GetIntegrationItemSettings().To = "SIN9999999"
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"SIN0000001|1|2026-04-30|P", "SIN0000001|2|2026-04-30|P", "SIN0000002|1|2026-05-15|0"},
                     Rows(_manager, "select invoiceno, inv_line, paydue::text, inv_paidflag from dba.salestrans where opco = ? order by invoiceno, inv_line"))
    End Sub

    <Fact>
    Public Sub Invoices_AreTheLinesOfExchequersPostedSalesInvoices()
        ' The VAT code S at 0.2 is what the line's tlVATCode refers to when the gross value is
        ' worked out.
        WriteFile("system", "{'Currencies': [{}, {'scSymbol': 'GBP'}], 'VATRates': [{'svCode': 'S', 'svRate': 0.2}]}")
        WriteFile("stock", "[{'stCode': 'T11PUMP', 'stType': 1, 'stDesc': ['', 'Circulating pump']}]")
        ' SIN0000001 has 2 × 99.5 = 199.00 net, stored as 19900 pence, plus 20% VAT of 39.80, so
        ' gross is 238.80, stored as 23880. SIN0000002 has run number 0, so it is unposted and
        ' gets no row.
        WriteFile("transactions", "[{'thOurRef': 'SIN0000001', 'thDocType': 0, 'thAcCode': 'ACME01', 'thYourRef': 'PO-9', 'thRunNo': 5, 'thCurrency': 1, 'thTransDate': '20260320', " &
                  "'Lines': [{'tlLineNo': 1, 'tlStockCode': 'T11PUMP', 'tlDescr': 'Circulating pump', 'tlQty': 2, 'tlNetValue': 99.5, 'tlVATCode': 'S', 'tlCurrency': 1, 'tlLocation': 'MAIN'}]}, " &
                  "{'thOurRef': 'SIN0000002', 'thDocType': 0, 'thAcCode': 'ACME01', 'thRunNo': 0, 'Lines': [{'tlQty': 1, 'tlNetValue': 10}]}]")
        Using item As New InvoicesImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' Posted invoices only (run number above 0); values in pence, VAT from the line's code.
        Assert.Equal({"SIN0000001|1|ACME01|PO-9|T11PUMP|Circulating pump|MAIN|19900|23880|GBP|2026-03-20"},
                     Rows(_manager, "select invoiceno, inv_line, inv_account, custref, prodref, inv_productdesc, warehousecode, inv_linevalue, valuegross, currcode, inv_invoicedate::text from dba.salestrans where opco = ? order by invoiceno, inv_line"))
    End Sub

    <Fact>
    Public Sub Invoices_TakeTheOrderDateOfTheOrderTheyAreMatchedToOnly()
        ' Only the GBP currency is given, with no VAT rates, since this fact checks only the order
        ' date.
        WriteFile("system", "{'Currencies': [{}, {'scSymbol': 'GBP'}]}")
        WriteFile("stock", "[{'stCode': 'T11PUMP', 'stType': 1}]")
        ' SIN0000001 has a Matching entry of maType 1 naming SOR0000001, which is dated
        ' 2026-03-10. SIN0000002 has no Matching list, so no order date should reach its row.
        WriteFile("transactions", "[{'thOurRef': 'SIN0000001', 'thDocType': 0, 'thAcCode': 'ACME01', 'thRunNo': 5, 'Matching': [{'maType': 1, 'maPayRef': 'SOR0000001'}], 'Lines': [{'tlLineNo': 1, 'tlStockCode': 'T11PUMP', 'tlQty': 1, 'tlNetValue': 10, 'tlCurrency': 1}]}, " &
                  "{'thOurRef': 'SIN0000002', 'thDocType': 0, 'thAcCode': 'ACME01', 'thRunNo': 5, 'Lines': [{'tlLineNo': 1, 'tlStockCode': 'T11PUMP', 'tlQty': 1, 'tlNetValue': 20, 'tlCurrency': 1}]}, " &
                  "{'thOurRef': 'SOR0000001', 'thDocType': 8, 'thAcCode': 'ACME01', 'thRunNo': -40, 'thTransDate': '20260310'}]")
        Using item As New InvoicesImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' The second column is a boolean, which ToString renders as True or False.
        Assert.Equal({"SIN0000001|True", "SIN0000002|False"}, Rows(_manager, "select invoiceno, orderdate is not null from dba.salestrans where opco = ? order by invoiceno"))
    End Sub

    <Fact>
    Public Sub PurchaseOrders_AreTheLinesStillToBeDeliveredOfExchequersPurchaseOrders()
        ' The VAT rate and currency are used for the gross value and the currency code of the
        ' outstanding line.
        WriteFile("system", "{'Currencies': [{}, {'scSymbol': 'GBP'}], 'VATRates': [{'svCode': 'S', 'svRate': 0.2}]}")
        WriteFile("stock", "[{'stCode': 'T11PUMP', 'stType': 1}]")
        WriteFile("suppliers", "[{'acCode': 'PARTS1', 'acCompany': 'Parts Ltd'}]")
        WriteFile("transactions", "[{'thOurRef': 'POR0000001', 'thDocType': 18, 'thAcCode': 'PARTS1', 'thRunNo': -50, 'Lines': [" &
                  "{'tlLineNo': 1, 'tlStockCode': 'T11PUMP', 'tlDescr': 'Circulating pump', 'tlQty': 10, 'tlQtyDel': 4, 'tlNetValue': 12.5, 'tlVATCode': 'S', 'tlCurrency': 1, 'tlLineDate': '20260501'}, " &
                  "{'tlLineNo': 2, 'tlStockCode': 'T11PUMP', 'tlQty': 2, 'tlQtyDel': 2, 'tlNetValue': 12.5, 'tlCurrency': 1, 'tlLineDate': '20260501'}]}, " &
                  "{'thOurRef': 'PIN0000001', 'thDocType': 10, 'thAcCode': 'PARTS1', 'thRunNo': 3}]")
        Using item As New PurchaseOrdersImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' A line delivered in full is left out; what is still to come, its value (in pence) and VAT.
        Assert.Equal({"POR0000001|1|PARTS1|T11PUMP|Circulating pump|600|7500|9000|GBP|2026-05-01"},
                     Rows(_manager, "select orderno, inv_line, pledgerid, prodref, description, trim_scale(inv_orderqty), inv_linevalue, valuegross, currcode, inv_duedate::text from dba.purchaseorder where opco = ? order by orderno, inv_line"))
    End Sub

    <Fact>
    Public Sub SalesOrders_UpdateTheCrmsOrderLinesWithWhatIsStillOutstanding()
        WriteFile("system", "{'Currencies': [{}, {'scSymbol': 'GBP'}], 'VATRates': [{'svCode': 'S', 'svRate': 0.2}]}")
        WriteFile("stock", "[{'stCode': 'T11PUMP', 'stType': 1}]")
        ' ACME02's acInvoiceTo names ACME01. That is where the order line's ledger is expected to
        ' come from.
        WriteFile("customers", "[{'acCode': 'ACME01'}, {'acCode': 'ACME02', 'acInvoiceTo': 'ACME01'}]")
        ' Orders are on run number -40; the posted invoice (run 5) ends the scan of the unposted ones (run 0).
        WriteFile("transactions", "[{'thOurRef': 'SOR0000001', 'thDocType': 8, 'thAcCode': 'ACME02', 'thYourRef': 'PO-5', 'thRunNo': -40, 'thTransDate': '20260320', 'thDueDate': '20260410', " &
                  "'Lines': [{'tlLineNo': 1, 'tlStockCode': 'T11PUMP', 'tlDescr': 'Circulating pump', 'tlQty': 10, 'tlQtyDel': 4, 'tlNetValue': 12.5, 'tlVATCode': 'S', 'tlCurrency': 1, 'tlLocation': 'MAIN'}]}, " &
                  "{'thOurRef': 'SOR0000002', 'thDocType': 8, 'thAcCode': 'ACME01', 'thRunNo': -40, 'thTransDate': '20260320', 'thDueDate': '20260410', 'Lines': [{'tlLineNo': 1, 'tlQty': 1, 'tlNetValue': 5, 'tlCurrency': 1}]}, " &
                  "{'thOurRef': 'SIN0000001', 'thDocType': 0, 'thAcCode': 'ACME01', 'thRunNo': 5}]")
        ' The CRM's line of the first order as it was first taken.
        _manager.ExecuteNonQuery("insert into dba.salestrans (opco, inv_document, inv_line, inv_orderqty, inv_linevalue) values (?, 'SOR0000001', 1, 10, 12500)", Opco)
        ' Only SOR0000001 has a CRM line, keyed by inv_document and inv_line. The run should
        ' rewrite that row's 10 and 12500 and leave SOR0000002 unwritten.
        Using item As New SalesOrdersImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' Update only: the order the CRM lacks stays out. What is still to come (6 of 10, with 2 quantity decimals), its
        ' value and VAT in pence; the line's ledger is the account's invoice-to account.
        Assert.Equal({"SOR0000001|1|SOR0000001|ACME02|ACME01|PO-5|T11PUMP|MAIN|600|7500|9000|GBP|2026-04-10"},
                     Rows(_manager, "select inv_document, inv_line, inv_orderno, inv_account, inv_ledger, custref, prodref, warehousecode, trim_scale(inv_orderqty), inv_linevalue, valuegross, currcode, inv_duedate::text from dba.salestrans where opco = ?"))
    End Sub

    <Fact>
    Public Sub PurchaseCredits_UpdateTheCrmsCreditLinesFromExchequersPostedCredits()
        ' The VAT rate S at 0.2 turns the credit's 25.00 net into 30.00 gross.
        WriteFile("system", "{'Currencies': [{}, {'scSymbol': 'GBP'}], 'VATRates': [{'svCode': 'S', 'svRate': 0.2}]}")
        WriteFile("stock", "[{'stCode': 'T11PUMP', 'stType': 1}]")
        WriteFile("suppliers", "[{'acCode': 'PARTS1'}]")
        ' PCR0000001 has 2 × 12.5 = 25.00 net, so the credit is stored as -2500, and -3000 once
        ' 20% VAT is added. The invoice date comes from thTransDate and the due date from the
        ' line's tlLineDate, not from thDueDate. PCR0000002 has no CRM row, so it is not written.
        WriteFile("transactions", "[{'thOurRef': 'PCR0000001', 'thDocType': 12, 'thAcCode': 'PARTS1', 'thYourRef': 'RET-1', 'thRunNo': 3, 'thTransDate': '20260310', 'thDueDate': '20260410', " &
                  "'Lines': [{'tlLineNo': 1, 'tlStockCode': 'T11PUMP', 'tlDescr': 'Circulating pump', 'tlQty': 2, 'tlNetValue': 12.5, 'tlVATCode': 'S', 'tlCurrency': 1, 'tlLineDate': '20260312'}]}, " &
                  "{'thOurRef': 'PCR0000002', 'thDocType': 12, 'thAcCode': 'PARTS1', 'thRunNo': 4, 'thTransDate': '20260310', 'Lines': [{'tlLineNo': 1, 'tlQty': 1, 'tlNetValue': 5, 'tlCurrency': 1, 'tlLineDate': '20260312'}]}]")
        ' The CRM's line of the first credit, keyed by its number as the item writes it.
        _manager.ExecuteNonQuery("insert into dba.purchaseinvoice (opco, orderno, inv_line) values (?, 'PCR0000001-', 1)", Opco)
        Using item As New PurchaseCreditImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' Update only; a credit's values are negative.
        Assert.Equal({"PCR0000001-|1|PCR0000001|RET-1|PARTS1|T11PUMP|Circulating pump|-2500|-3000|GBP|2026-03-10|2026-03-12"},
                     Rows(_manager, "select orderno, inv_line, inv_document, inv_orderno, pledgerid, prodref, description, inv_linevalue, valuegross, currcode, inv_invoicedate::text, inv_duedate::text from dba.purchaseinvoice where opco = ?"))
    End Sub

    <Fact>
    Public Sub PurchaseCredits_TakeTheAccountOfThePurchaseOrderTheyArePaidAgainst()
        ' No VAT rates are given: this fact checks only which accounts the credit line ends up
        ' with.
        WriteFile("system", "{'Currencies': [{}, {'scSymbol': 'GBP'}]}")
        WriteFile("suppliers", "[{'acCode': 'PARTS1'}, {'acCode': 'PARTS2'}]")
        ' The credit's Matching entry, of maType 0, names POR0000001, and that order belongs to
        ' PARTS2, not to the credit's own PARTS1.
        WriteFile("transactions", "[{'thOurRef': 'PCR0000001', 'thDocType': 12, 'thAcCode': 'PARTS1', 'thRunNo': 3, 'thTransDate': '20260310', " &
                  "'Matching': [{'maType': 0, 'maPayRef': 'POR0000001', 'maDocYourRef': 'ORDER-7'}], 'Lines': [{'tlLineNo': 1, 'tlQty': 1, 'tlNetValue': 5, 'tlCurrency': 1, 'tlLineDate': '20260312'}]}, " &
                  "{'thOurRef': 'POR0000001', 'thDocType': 18, 'thAcCode': 'PARTS2', 'thYourRef': 'ORDER-7', 'thRunNo': -50}]")
        _manager.ExecuteNonQuery("insert into dba.purchaseinvoice (opco, orderno, inv_line) values (?, 'PCR0000001-', 1)", Opco)
        Using item As New PurchaseCreditImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' The ledger id is taken from the matched order's account (PARTS2), while inv_ledger keeps
        ' the credit's own account (PARTS1).
        Assert.Equal({"PCR0000001-|PARTS2|PARTS1"}, Rows(_manager, "select orderno, pledgerid, inv_ledger from dba.purchaseinvoice where opco = ?"))
    End Sub
End Class
