' Tests each Opera history import against rows written straight into the opera schema. Each import
' is run with RunItem, and the results are read back from the dba tables as space-joined strings
' through Rows. The constructor makes sure the OData API and the Opera connection are ready, runs
' Cleanup, and inserts four ihead documents with their itran lines, plus a GBP home currency for
' Opco. Cleanup runs both before and after each test and is keyed on the "O9" document prefix and
' on Opco, so rows left by an aborted run are removed too. Several tests run an import twice with
' a source change in between, to show that the second run updates rather than adds.
Imports WeldaVan.Database

''' <summary>
''' 018's sales and purchase history imports from the Opera stand-in's documents (ihead/itran, dohead/doline): sales
''' orders and their headers, posted invoices and credits (added, never updated: their items only create), payments
''' against invoices, and open and completed purchase orders.
''' </summary>
Public Class HistoryTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        EnsureOperaConnection(_manager)
        Cleanup()
        ' O9D1 and O9D2 are orders ('O'). O9D1 has no foreign currency, and O9D2 is in EUR with
        ' foreign values 1150 and 230. O9D3 is posted invoice P95001, and O9D4 is credit P9500500.
        ' The amounts are held in hundredths, as ih_fcdec 2 shows.
        _manager.ExecuteNonQuery("insert into opera.ihead (ih_doc, ih_docstat, ih_account, ih_custref, ih_date, ih_invoice, ih_invdate, ih_credit, ih_credate, ih_delname, ih_exvat, ih_vat, ih_fcurr, ih_fcdec, ih_fcval, ih_fcvat) values " &
                                 "('O9D1', 'O', 'O9S1', 'PO-1', '2026-11-02', null, null, null, null, 'Acme', 2500, 500, null, 2, 0, 0), " &
                                 "('O9D2', 'O', 'O9S1', 'PO-2', '2026-11-03', null, null, null, null, 'Acme', 1000, 200, 'EUR', 2, 1150, 230), " &
                                 "('O9D3', 'I', 'O9S1', null, '2026-11-01', 'P95001', '2026-11-05', null, null, null, 1000, 200, null, 2, 0, 0), " &
                                 "('O9D4', 'C', 'O9S1', null, '2026-11-01', null, null, 'P9500500', '2026-11-06', null, 500, 100, null, 2, 0, 0)")
        _manager.ExecuteNonQuery("insert into opera.itran (it_doc, it_recno, it_stock, it_desc, it_quan, it_price, it_exvat, it_vat, it_vattyp) values " &
                                 "('O9D1', 1, 'O9P1', 'Widget', 2, 1250, 2500, 500, '1'), ('O9D3', 1, 'O9P1', 'Widget', 1, 1000, 1000, 200, '1'), ('O9D4', 1, 'O9P1', 'Widget', 1, 500, 500, 100, '1')")
        ' The GBP home currency is what the header import uses for an order with a null ih_fcurr,
        ' such as O9D1.
        _manager.ExecuteNonQuery("insert into dba.fcurrency (opco_code, fcurrcode, fcurrdesc, fcurrdec, homecurrency, obsolete) values (?, 'GBP', 'Pound', 2, 1, 0)", Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from opera.itran where it_doc like 'O9%'")
        _manager.ExecuteNonQuery("delete from opera.ihead where ih_doc like 'O9%'")
        _manager.ExecuteNonQuery("delete from opera.doline where pl_order like 'O9%'")
        _manager.ExecuteNonQuery("delete from opera.dohead where ph_order like 'O9%'")
        For Each table As String In {"salesorder", "salesorder_header", "salestrans", "purchaseorder"}
            _manager.ExecuteNonQuery("delete from dba." & table & " where opco = ?", Opco)
        Next
        _manager.ExecuteNonQuery("delete from dba.fcurrency where opco_code = ?", Opco)
        ' The iparm row and the fromrange options are inserted only by individual tests, so
        ' Cleanup has to remove them as well.
        _manager.ExecuteNonQuery("delete from opera.iparm where ip_key = 'P95'")
        _manager.ExecuteNonQuery("delete from dba.options_homecurrency where opco_code = ? and option like 'accimp fromrange %'", Opco)
    End Sub

    <Fact>
    Public Sub SalesOrders_InsertThenUpdateTheOrderLines()
        Dim errors As List(Of String) = RunItem(New Opera.OperaOrders(_app), ConnectionModule.History)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' The second run sees the changed quantity on the same document and line.
        _manager.ExecuteNonQuery("update opera.itran set it_quan = 3, it_exvat = 3750 where it_doc = 'O9D1'")
        errors = RunItem(New Opera.OperaOrders(_app), ConnectionModule.History)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' There is a single row with the new values: qty 3, unit price 1250/100 = 12.5 and net
        ' 3750/100 = 37.5. This shows the line was updated, not added again.
        Assert.Equal({"O9D1 1 O9S1 O9P1 3 12.5 37.5"}, Rows(_manager, "select ordernumber, itemnumber, sledgerid, prodref, qty, unitprice, netvalue from dba.salesorder where opco = ?"))
    End Sub

    <Fact>
    Public Sub SalesOrderHeaders_InsertThenUpdateInTheOrdersCurrencyOrTheHomeOne()
        Dim errors As List(Of String) = RunItem(New Opera.OperaSalesOrderHeaders(_app), ConnectionModule.History)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        _manager.ExecuteNonQuery("update opera.ihead set ih_custref = 'PO-1A' where ih_doc = 'O9D1'")
        errors = RunItem(New Opera.OperaSalesOrderHeaders(_app), ConnectionModule.History)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' O9D1 uses the home currency: 2500 and 500 become 25, 5 and a gross of 30. O9D2 uses its
        ' own currency's values: 1150 and 230 become 11.5, 2.3 and a gross of 13.8.
        Assert.Equal({"O9D1 PO-1A GBP 25 5 30", "O9D2 PO-2 EUR 11.5 2.3 13.8"}, Rows(_manager, "select ordernumber, customerorderref, currencycode, netvalue, taxvalue, grossvalue from dba.salesorder_header where opco = ? order by ordernumber"))
    End Sub

    <Fact>
    Public Sub SalesInvoices_FirstAutoRangeRunAddsThePostedInvoiceAndStartsTheNextRunBelowOperasNextNumber()
        _manager.ExecuteNonQuery("insert into opera.iparm (ip_key, ip_invno, ip_credno) values ('P95', 'P95002', 'P95502')")
        ' An empty fromrange value is the test's setup for the first auto-range run.
        _manager.ExecuteNonQuery("insert into dba.options_homecurrency (option, opco_code, value) values ('accimp fromrange invoice', ?, '')", Opco)
        Dim errors As List(Of String) = RunItem(New Opera.OperaInvoices(_app), ConnectionModule.History)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' The gross 1200 is the line's ex-VAT value of 1000 plus 200 of VAT.
        Assert.Equal({"I P95001 1 O9S1 1000 1200"}, Rows(_manager, "select inv_document, invoiceno, inv_line, inv_account, inv_linevalue, valuegross from dba.salestrans where opco = ?"))
        ' After the run, the stored start for the next run is "P00000".
        Assert.Equal({"P00000"}, Rows(_manager, "select value from dba.options_homecurrency where opco_code = ? and option = 'accimp fromrange invoice'"))
    End Sub

    <Fact>
    Public Sub SalesCredits_FirstAutoRangeRunAddsThePostedCreditAndStartsTheNextRun100000BelowOperasNextNumber()
        ' Opera's next credit number is P9500501, one above the posted credit P9500500.
        _manager.ExecuteNonQuery("insert into opera.iparm (ip_key, ip_invno, ip_credno) values ('P95', 'P95002', 'P9500501')")
        _manager.ExecuteNonQuery("insert into dba.options_homecurrency (option, opco_code, value) values ('accimp fromrange credit', ?, '')", Opco)
        Dim errors As List(Of String) = RunItem(New Opera.OperaCredit(_app), ConnectionModule.History)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        Assert.Equal({"C P9500500 1 O9S1 500 600"}, Rows(_manager, "select inv_document, invoiceno, inv_line, inv_account, inv_linevalue, valuegross from dba.salestrans where opco = ?"))
        ' The next run starts 100000 below Opera's next credit number: 9500501 − 100000 = 9400501,
        ' giving "P9400501".
        Assert.Equal({"P9400501"}, Rows(_manager, "select value from dba.options_homecurrency where opco_code = ? and option = 'accimp fromrange credit'"))
    End Sub

    <Fact>
    Public Sub SalesPayments_MarkTheCrmInvoiceOfAPaidOperaInvoicePaid()
        ' The CRM invoice row exists beforehand without a paid flag. The payment import has to
        ' find it by the invoice number of the paid Opera document O9D3.
        _manager.ExecuteNonQuery("insert into dba.salestrans (opco, invoiceno, inv_line, inv_document) values (?, 'P95001', 1, 'I')", Opco)
        _manager.ExecuteNonQuery("update opera.ihead set ih_paid = '2026-11-20' where ih_doc = 'O9D3'")
        Dim errors As List(Of String) = RunItem(New Opera.OperaPayments(_app), ConnectionModule.History)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' The paid flag is set to 1, and the paid date is taken from ih_paid.
        Assert.Equal({"P95001 1 2026-11-20"}, Rows(_manager, "select invoiceno, inv_paidflag, inv_paiddate::text from dba.salestrans where opco = ?"))
    End Sub

    <Fact>
    Public Sub PurchaseOrders_OpenInsertThenUpdateAndCompletedAreAdded()
        ' O9PO1 is open ('O') and O9PO2 is completed ('C'). Only the completed import is expected
        ' to add O9PO2.
        _manager.ExecuteNonQuery("insert into opera.dohead (ph_order, ph_account, ph_date, ph_status) values ('O9PO1', 'O9P1', '2026-11-01', 'O'), ('O9PO2', 'O9P1', '2026-10-01', 'C')")
        _manager.ExecuteNonQuery("insert into opera.doline (pl_order, pl_recno, pl_ref, pl_desc, pl_quan, pl_recvd, pl_price) values ('O9PO1', 1, 'O9P1', 'Widget', 10, 0, 8), ('O9PO2', 1, 'O9P1', 'Widget', 5, 5, 8)")
        Dim errors As List(Of String) = RunItem(New Opera.OperaPurchaseOrder(_app), ConnectionModule.Purchases)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        _manager.ExecuteNonQuery("update opera.doline set pl_recvd = 4 where pl_order = 'O9PO1'")
        errors = RunItem(New Opera.OperaPurchaseOrder(_app), ConnectionModule.Purchases)
        ' The errors from both imports are collected so that they can be checked with one
        ' assertion.
        errors.AddRange(RunItem(New Opera.OperaPurchaseOrderCompleted(_app), ConnectionModule.Purchases))
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' The net value is quantity times price: 10 × 8 = 80 and 5 × 8 = 40. O9PO1 shows the
        ' updated delivered quantity of 4 in its single row.
        Assert.Equal({"O9PO1 1 O 10 4 80", "O9PO2 1 C 5 5 40"}, Rows(_manager, "select orderno, inv_line, transactiontype, qty, qtydelivered, netvalue from dba.purchaseorder where opco = ? order by orderno"))
    End Sub
End Class
