' Runs 011's import items for sales credits, purchase invoices, purchase payments and serial/batch
' numbers against Exchequer data written as JSON, then compares the CRM tables row by row. Each
' fact seeds rows the import should leave and rows it should remove, so one run shows additions
' and deletions together. The constructor clears the company's sales transactions, purchase
' invoices and serial/batch rows through Dispose. It then writes a GBP currency, a VAT code S at
' rate 0.2 and the stock item T11PUMP that the facts' lines use. SerialTransaction builds
' serial-numbered transactions and SerialRows reads the serial/batch table back in a fixed order.
Imports WeldaVan.Database

''' <summary>
''' 011's sales credits, purchase invoices and purchase payments: their options name no insert, update or delete, which
''' 015's engine takes as all three, so each run makes the CRM's rows of its kind what Exchequer holds.
''' </summary>
<Collection("Exchequer company")>
Public Class TransactionItemsTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        EnsureCompany(_manager)
        Dispose()
        WriteFile("system", "{'Currencies': [{}, {'scSymbol': 'GBP'}], 'VATRates': [{'svCode': 'S', 'svRate': 0.2}]}")
        WriteFile("stock", "[{'stCode': 'T11PUMP', 'stType': 1}]")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.salestrans where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.purchaseinvoice where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from zaccounts.exch_serialbatch where opco = ?", Opco)
    End Sub

    ''' <summary>A transaction with one serial-numbered line whose serial number SN-1 was bought on PIN0000001.</summary>
    Private Shared Function SerialTransaction(ourRef As String, docType As Integer, runNo As Integer) As String
        Return "{'thOurRef': '" & ourRef & "', 'thDocType': " & docType & ", 'thAcCode': 'ACME01', 'thRunNo': " & runNo & ", 'Lines': [{'tlLineNo': 1, 'tlStockCode': 'T11PUMP', 'tlQty': 1, 'tlNetValue': 10, " &
            "'tlSerialBatch': {'tlUsesSerialBatchNo': true, 'Used': [{'snSerialNo': 'SN-1', 'snType': 1, 'snInDocRef': 'PIN0000001', 'snInDocLine': 1, 'snOutDocRef': '" & ourRef & "', 'snOutDocLine': 1, 'snSold': true, 'snUseByDate': '20271231'}]}}]}"
    End Function

    Private Function SerialRows() As List(Of String)
        ' The first column compares customsort with 'T11STALE'. True marks a seeded row that
        ' survived, False a row the import wrote. Rows are ordered by outdocref so the expected
        ' arrays have a fixed order.
        Return Rows(_manager, "select customsort = 'T11STALE', coalesce(serbatno::text, ''), coalesce(serialno, ''), coalesce(indocref, ''), coalesce(outdocref, ''), coalesce(sold, ''), coalesce(usebydate::text, '') from zaccounts.exch_serialbatch where opco = ? order by outdocref")
    End Function

    <Fact>
    Public Sub SalesCredits_AddExchequersPostedCreditLinesAndRemoveCreditsItNoLongerHas()
        WriteFile("customers", "[{'acCode': 'ACME01'}]")
        ' SCR0000001 is posted (run 3). SCR0000002 has run 0 and is expected to add nothing.
        WriteFile("transactions", "[{'thOurRef': 'SCR0000001', 'thDocType': 2, 'thAcCode': 'ACME01', 'thYourRef': 'RET-1', 'thRunNo': 3, 'thTransDate': '20260310', " &
                  "'Lines': [{'tlLineNo': 1, 'tlStockCode': 'T11PUMP', 'tlDescr': 'Circulating pump', 'tlQty': 2, 'tlNetValue': 12.5, 'tlVATCode': 'S', 'tlCurrency': 1, 'tlLocation': 'MAIN', 'tlLineDate': '20260312'}]}, " &
                  "{'thOurRef': 'SCR0000002', 'thDocType': 2, 'thAcCode': 'ACME01', 'thRunNo': 0, 'Lines': [{'tlLineNo': 1, 'tlQty': 1, 'tlNetValue': 5, 'tlCurrency': 1}]}]")
        ' An invoice line, and a credit line Exchequer no longer holds.
        _manager.ExecuteNonQuery("insert into dba.salestrans (opco, invoiceno, inv_line, inv_document) values (?, 'SIN0000001', 1, 'SIN0000001'), (?, 'SCR0000009-', 1, 'SCR0000009')", Opco, Opco)
        ' Credit rows carry the reference plus a trailing '-' in invoiceno and the bare reference
        ' in inv_document. The seeded stale credit follows that form and goes, while the invoice
        ' row without '-' stays untouched.
        Using item As New SalesCreditImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' Posted credits only; values negative, in pence.
        Assert.Equal({"SCR0000001-|1|SCR0000001|ACME01|RET-1|T11PUMP|MAIN|-2500|-3000|GBP|2026-03-10", "SIN0000001|1|SIN0000001||||||||"},
                     Rows(_manager, "select invoiceno, inv_line, inv_document, coalesce(inv_account, ''), coalesce(inv_orderno, ''), coalesce(prodref, ''), coalesce(warehousecode, ''), coalesce(inv_linevalue::text, ''), coalesce(valuegross::text, ''), coalesce(currcode, ''), coalesce(inv_invoicedate::text, '') from dba.salestrans where opco = ? order by invoiceno, inv_line"))
    End Sub

    <Fact>
    Public Sub PurchaseInvoices_AddExchequersPostedInvoiceLinesWithTheirUserFields()
        WriteFile("suppliers", "[{'acCode': 'PARTS1'}]")
        ' This is the same line as in the credit test, but invoice values stay positive: 2500 net
        ' and 3000 gross. tlUserField1 goes to phuser1 and the supplier code to pledgerid.
        WriteFile("transactions", "[{'thOurRef': 'PIN0000001', 'thDocType': 10, 'thAcCode': 'PARTS1', 'thYourRef': 'INV-77', 'thRunNo': 3, 'thTransDate': '20260310', 'thDueDate': '20260410', " &
                  "'Lines': [{'tlLineNo': 1, 'tlStockCode': 'T11PUMP', 'tlDescr': 'Circulating pump', 'tlQty': 2, 'tlNetValue': 12.5, 'tlVATCode': 'S', 'tlCurrency': 1, 'tlUserField1': 'Bay 4', 'tlLineDate': '20260312'}]}]")
        ' A purchase credit's line (the credits' own item keeps those) and an invoice Exchequer no longer holds.
        _manager.ExecuteNonQuery("insert into dba.purchaseinvoice (opco, orderno, inv_line) values (?, 'PCR0000001-', 1), (?, 'PIN0000009', 1)", Opco, Opco)
        Using item As New PurchaseInvoiceImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"PCR0000001-|1|||||||", "PIN0000001|1|PIN0000001|PARTS1|T11PUMP|2500|3000|GBP|Bay 4"},
                     Rows(_manager, "select orderno, inv_line, coalesce(inv_document, ''), coalesce(pledgerid, ''), coalesce(prodref, ''), coalesce(inv_linevalue::text, ''), coalesce(valuegross::text, ''), coalesce(currcode, ''), coalesce(phuser1, '') from dba.purchaseinvoice where opco = ? order by orderno, inv_line"))
    End Sub

    <Fact>
    Public Sub PurchasePayments_MarkEachInvoicesLinesPaidOrNot()
        ' PIN0000002 carries a settlement discount of 5; PIN0000001 carries none. The expected
        ' flags are P for both CRM lines of PIN0000001 and 0 for PIN0000002.
        WriteFile("transactions", "[{'thOurRef': 'PIN0000001', 'thDocType': 10, 'thAcCode': 'PARTS1', 'Lines': [{'tlQty': 1, 'tlNetValue': 100}]}, " &
                  "{'thOurRef': 'PIN0000002', 'thDocType': 10, 'thAcCode': 'PARTS1', 'thSettleDiscTaken': 5, 'Lines': [{'tlQty': 1, 'tlNetValue': 50}]}]")
        _manager.ExecuteNonQuery("insert into dba.purchaseinvoice (opco, orderno, inv_line) values (?, 'PIN0000001', 1), (?, 'PIN0000001', 2), (?, 'PIN0000002', 1)", Opco, Opco, Opco)
        Using item As New PurchasePaymentsImportItem(_app) With {.OperatingCompany = Opco}
            ' From and To limit the payment pass to this range of invoice references.
            item.GetIntegrationItemSettings().From = "PIN0000001"
            item.GetIntegrationItemSettings().To = "PIN9999999"
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"PIN0000001|1|P", "PIN0000001|2|P", "PIN0000002|1|0"},
                     Rows(_manager, "select orderno, inv_line, coalesce(inv_paidflag, '') from dba.purchaseinvoice where opco = ? order by orderno, inv_line"))
    End Sub

    <Fact>
    Public Sub OrdersSerialBatch_AreTheSerialNumbersOnOrdersOfRunNumbersMinus40And0()
        ' The two orders have runs -40 and 0. The invoice's run 5 excludes it.
        WriteFile("transactions", "[" & SerialTransaction("SOR0000001", 8, -40) & ", " & SerialTransaction("SOR0000002", 8, 0) & ", " & SerialTransaction("SIN0000001", 0, 5) & "]")
        ' This stale serial row on an order Exchequer no longer has is missing from the expected
        ' result.
        _manager.ExecuteNonQuery("insert into zaccounts.exch_serialbatch (opco, customsort, serialno, outdocref) values (?, 'T11STALE', 'SN-0', 'SOR0000000')", Opco)
        Using item As New OrdersSerialBatchImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' The posted invoice (run 5) is not an open order.
        Assert.Equal({"False|1|SN-1|PIN0000001|SOR0000001|1|2027-12-31", "False|1|SN-1|PIN0000001|SOR0000002|1|2027-12-31"}, SerialRows())
    End Sub

    <Fact>
    Public Sub OrdersSerialBatch_AfterAnIndexFaultResumeFromTheOrderBeforeTheLastOneRead()
        ' Walking back from SOR0000002 lands on an invoice filed under run -40: the pass resumes at the reference before SOR0000002.
        WriteFile("transactions", "[" & SerialTransaction("SOR0000001", 8, -40) & ", " & SerialTransaction("SIN0000009", 0, -40) & ", " & SerialTransaction("SOR0000002", 8, -40) & ", " & SerialTransaction("SIN0000005", 0, 5) & "]")
        Using item As New OrdersSerialBatchImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"False|1|SN-1|PIN0000001|SOR0000001|1|2027-12-31", "False|1|SN-1|PIN0000001|SOR0000002|1|2027-12-31"}, SerialRows())
    End Sub

    <Fact>
    Public Sub TransactionSerialBatch_AreTheSerialNumbersOnPostedInvoicesInTheRange()
        WriteFile("transactions", "[" & SerialTransaction("SIN0000001", 0, 5) & ", " & SerialTransaction("SIN0000002", 0, 0) & "]")
        ' SIN0000003 is inside the range and has no transaction, so it is expected to be removed.
        ' SOR0000001 is outside the range.
        _manager.ExecuteNonQuery("insert into zaccounts.exch_serialbatch (opco, customsort, serialno, outdocref) values (?, 'T11STALE', 'SN-0', 'SIN0000003'), (?, 'T11OTHER', 'SN-9', 'SOR0000001')", Opco, Opco)
        Using item As New TransactionSerialBatchImportItem(_app) With {.OperatingCompany = Opco}
            ' The range settings are set after Initialise.
            item.Initialise()
            item.GetIntegrationItemSettings().RangeType = Import.RangeType.UseRange
            item.GetIntegrationItemSettings().From = "SIN0000001"
            item.GetIntegrationItemSettings().To = "SIN9999999"
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' The unposted invoice (run 0) adds nothing; a row outside the range is left alone.
        Assert.Equal({"False|1|SN-1|PIN0000001|SIN0000001|1|2027-12-31", "False||SN-9||SOR0000001||"}, SerialRows())
    End Sub
End Class
