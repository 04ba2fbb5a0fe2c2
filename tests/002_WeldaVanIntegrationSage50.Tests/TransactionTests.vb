' Seeds Sage invoices with their lines and, per test, audit-trail or purchase-order rows, then
' runs one or more transaction import items for opco T2A and compares the dba copies. Each test
' also plants stale dba rows, showing whether an item updates, keeps or drops rows that Sage no
' longer matches. Run is the shared path every test uses: it sets the opco, initialises the item,
' validates from-to settings when the item has them, runs it and fails on any reported error. Sage
' invoice and order numbers become 8-digit zero-padded strings, and item numbers become 0-based
' lines.
Imports WeldaVan.Database

''' <summary>
''' 002's transaction history from the Sage 50 stand-in (schema sage): the audit trail (header, split, usage) and
''' the sales invoices, credits and their payments, and the purchase orders (open and complete), into the CRM's copies by key.
''' </summary>
Public Class TransactionTests
    Implements IDisposable

    Private Const Opco As String = "T2A"
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ImportTests.EnsureSageConnection(_manager)
        Cleanup()
        ' Invoice 93001 is posted and paid, 93002 is unposted and unpaid, and 93003 is a posted
        ' credit. Each test's items pick among them by type.
        _manager.ExecuteNonQuery("insert into sage.invoice (invoice_number, type, account_ref, invoice_date, posted_code, paid_flag, paid_date) values (93001, 'I', 'T2AC01', '2026-12-01', 1, 'P', '2026-12-10'), (93002, 'I', 'T2AC02', '2026-12-02', 0, 'U', null), (93003, 'C', 'T2AC01', '2026-12-03', 1, 'U', null)")
        _manager.ExecuteNonQuery("insert into sage.invoice_item (invoice_number, item_number, stock_code, description, qty_order, unit_price, net_amount, tax_amount, cost_price) values (93001, 1, 'T2AS1', 'One', 3, 3.335, 10.005, 2.001, 1.5), (93001, 2, 'S1', 'Service', 1, 5, 5, 1, 0), (93002, 1, 'T2AS2', 'Two', 1, 7, 7, 1.4, 2), (93003, 1, 'T2AS1', 'One back', 1, 3.34, 3.34, 0.67, 1.5)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        ' All Sage rows are cleared by the number range 93001 to 93009, with lines deleted before
        ' their headers.
        _manager.ExecuteNonQuery("delete from sage.invoice_item where invoice_number between 93001 and 93009")
        _manager.ExecuteNonQuery("delete from sage.invoice where invoice_number between 93001 and 93009")
        _manager.ExecuteNonQuery("delete from sage.audit_usage where usage_number between 93001 and 93009")
        _manager.ExecuteNonQuery("delete from sage.audit_split where split_number between 93001 and 93009")
        _manager.ExecuteNonQuery("delete from sage.audit_header where tran_number between 93001 and 93009")
        _manager.ExecuteNonQuery("delete from sage.purchase_order_item where order_number between 93001 and 93009")
        _manager.ExecuteNonQuery("delete from sage.purchase_order where order_number between 93001 and 93009")
        ' The dba copies are cleared by opco alone, so everything any test imported for T2A goes.
        For Each table As String In {"salespayment", "purchaseorder", "purchaseinvoice", "salestrans", "audit_header", "audit_split", "audit_usage"}
            _manager.ExecuteNonQuery("delete from dba." & table & " where opco = ?", Opco)
        Next
    End Sub


    Private Sub Run(item As Sage50.SageImportItem)
        Using item
            item.OperatingCompany = Opco
            item.Initialise()
            ' The settings screen's range as it saves it (the default "To" becomes 999999999).
            Dim settings = TryCast(item.GetIntegrationItemSettings(), Sage50.TransactionsFromToImportItemSettings)
            If settings IsNot Nothing Then settings.ValidateSettings()
            ' RunScheduled returns the error texts the run collected, and an empty list is the
            ' pass condition.
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
    End Sub

    <Fact>
    Public Sub AuditTrail_TakesSagesHeadersSplitsAndUsagesAndDropsRemovedOnes()
        ' One header, one split and one usage are chained by number: usage 93001 points at split
        ' 93001, which points at header 93001.
        _manager.ExecuteNonQuery("insert into sage.audit_header (tran_number, account_ref, type, date, inv_ref, details, net_amount, tax_amount, outstanding) values (93001, 'T2AC01', 'SI', '2026-12-01', '93001', 'Goods', 15, 3, 18)")
        _manager.ExecuteNonQuery("insert into sage.audit_split (split_number, header_number, type, nominal_code, details, net_amount, tax_amount, tax_code) values (93001, 93001, 'SI', '4000', 'Goods', 15, 3, 1)")
        _manager.ExecuteNonQuery("insert into sage.audit_usage (usage_number, split_number, reference, date, amount) values (93001, 93001, 'PAY1', '2026-12-10', 18)")
        ' Stale copies: header 93001 with a wrong net of 1, which should become 15, and header
        ' 93009 and usage 93009, which Sage lacks and which should be dropped.
        _manager.ExecuteNonQuery("insert into dba.audit_header (opco, tran_number, type, net_amount) values (?, 93001, 'SI', 1), (?, 93009, 'SC', 9)", Opco, Opco)
        _manager.ExecuteNonQuery("insert into dba.audit_usage (opco, usage_number, amount) values (?, 93009, 9)", Opco)
        ' Header, split and usage each run as a separate item, in that order.
        Run(New Sage50.AuditHeaderImportItem(ConnectionModule.SalesOrders, _app))
        Run(New Sage50.AuditSplitImportItem(ConnectionModule.SalesOrders, _app))
        Run(New Sage50.AuditUsageImportItem(ConnectionModule.SalesOrders, _app))
        Assert.Equal({"93001 SI T2AC01 2026-12-01 93001 Goods 15 3 18"}, ImportTests.Rows(_manager, Opco, "select tran_number, type, account_ref, to_char(tran_date, 'YYYY-MM-DD'), inv_ref, details, net_amount, tax_amount, outstanding from dba.audit_header where opco = ?"))
        ' Sage's tax code 1 is expected to be stored as T1.
        Assert.Equal({"93001 93001 SI 4000 Goods 15 3 T1"}, ImportTests.Rows(_manager, Opco, "select split_number, header_number, type, nominal_code, details, net_amount, tax_amount, tax_code from dba.audit_split where opco = ?"))
        Assert.Equal({"93001 93001 PAY1 2026-12-10 18"}, ImportTests.Rows(_manager, Opco, "select usage_number, split_number, reference, to_char(usage_date, 'YYYY-MM-DD'), amount from dba.audit_usage where opco = ?"))
    End Sub

    <Fact>
    Public Sub SalesInvoices_TakePostedAndUnpostedLinesInWholeHundredthsWithoutCosts()
        _manager.ExecuteNonQuery("insert into dba.salestrans (opco, invoiceno, inv_line, inv_document, posted, inv_linevalue, costprice) values (?, '00093001', 0, 'I', '1', 1, 99), (?, '00093009', 0, 'I', '1', 9, 0)", Opco, Opco)
        ' The posted and unposted items together cover 93001 and 93002. Credit 93003 is taken by
        ' neither, since the query has no document filter and still returns no credit.
        Run(New Sage50.OldSalesInvoicesImportItem(ConnectionModule.SalesOrders, _app))
        Run(New Sage50.SalesUnpostedInvoicesImportItem(ConnectionModule.SalesOrders, _app))
        ' 3.335 a unit is 333.5 hundredths, which rounds away from zero; costs are not taken.
        Assert.Equal({"00093001 0 I 1 T2AC01 T2AS1 334 1001 1201 1001 1201 ", "00093001 1 I 1 T2AC01 S1 500 500 600 500 600 ", "00093002 0 I 0 T2AC02 T2AS2 700 700 840 700 840 "},
                     ImportTests.Rows(_manager, Opco, "select invoiceno, inv_line, inv_document, posted, inv_account, prodref, inv_price, inv_linevalue, valuegross, basevalue, basevaluegross, costprice from dba.salestrans where opco = ? order by invoiceno, inv_line"))
    End Sub

    <Fact>
    Public Sub SalesCredits_AreAddedButAKnownCreditIsNeitherUpdatedNorRemoved()
        ' Credit 93004 is posted and already in the CRM with a value of 1. Its Sage net of 2 would
        ' give 200 if it were updated.
        _manager.ExecuteNonQuery("insert into sage.invoice (invoice_number, type, account_ref, posted_code) values (93004, 'C', 'T2AC02', 1)")
        _manager.ExecuteNonQuery("insert into sage.invoice_item (invoice_number, item_number, stock_code, qty_order, unit_price, net_amount, tax_amount) values (93004, 1, 'T2AS2', 1, 2, 2, 0)")
        ' 00093008 has no Sage credit and is expected to stay.
        _manager.ExecuteNonQuery("insert into dba.salestrans (opco, invoiceno, inv_line, inv_document, inv_account, inv_linevalue) values (?, '00093004', 0, 'C', 'T2AC02', 1), (?, '00093008', 0, 'C', 'T2AC08', 8)", Opco, Opco)
        Run(New Sage50.OldSalesCreditsImportItem(ConnectionModule.SalesOrders, _app))
        ' 93003's 3.34 becomes 334 hundredths with an empty cost, 93004 keeps its 1, and 00093008
        ' is untouched.
        Assert.Equal({"00093003 0 T2AC01 334 ", "00093004 0 T2AC02 1 ", "00093008 0 T2AC08 8 "},
                     ImportTests.Rows(_manager, Opco, "select invoiceno, inv_line, inv_account, inv_linevalue, costprice from dba.salestrans where opco = ? and inv_document = 'C' order by invoiceno"))
    End Sub

    <Fact>
    Public Sub SalesPayments_MarkEachLineOfAPaidInvoiceWithItsDate()
        ' The CRM flags are the reverse of Sage's: 93001's lines read U though Sage has the
        ' invoice paid, and 93002 reads P though Sage has it unpaid.
        _manager.ExecuteNonQuery("insert into dba.salestrans (opco, invoiceno, inv_line, inv_document, inv_paidflag) values (?, '00093001', 0, 'I', 'U'), (?, '00093001', 1, 'I', 'U'), (?, '00093002', 0, 'I', 'P')", Opco, Opco, Opco)
        Run(New Sage50.OldSalesPaymentsImportItem(ConnectionModule.SalesOrders, _app))
        ' Both 93001 lines take P and the invoice's paid date, and 93002 is set back to U with no
        ' date.
        Assert.Equal({"00093001 0 P 2026-12-10", "00093001 1 P 2026-12-10", "00093002 0 U "},
                     ImportTests.Rows(_manager, Opco, "select invoiceno, inv_line, inv_paidflag, to_char(inv_paiddate, 'YYYY-MM-DD') from dba.salestrans where opco = ? order by invoiceno, inv_line"))
    End Sub

    <Fact>
    Public Sub SalesPaymentsHistory_KeepsOneRowPerPaidInvoiceAndDropsOnesNoLongerPaid()
        ' 00093001 holds a wrong amount of 1. 00093002 is unpaid in Sage, so its row should be
        ' dropped.
        _manager.ExecuteNonQuery("insert into dba.salespayment (opco, invoiceno, sledgerid, amount) values (?, '00093001', 'T2AC01', 1), (?, '00093002', 'T2AC02', 8.4)", Opco, Opco)
        Run(New Sage50.SalesPaymentsHistoryImportItem(ConnectionModule.SalesOrders, _app))
        ' The amount is the invoice's net plus tax over all its lines: 15.005 + 3.001 = 18.006,
        ' which gives 18.01 to the cent.
        Assert.Equal({"00093001 T2AC01 2026-12-10 18.01"}, ImportTests.Rows(_manager, Opco, "select invoiceno, sledgerid, to_char(paiddate, 'YYYY-MM-DD'), amount from dba.salespayment where opco = ?"))
    End Sub

    <Fact>
    Public Sub PurchaseOrders_TakeTheOpenOrdersLinesWithTheDeliveryDateWhereNoDueDateIsSet()
        ' Order 93001 is open with no due date, 93002 is open with both a delivery and a due date,
        ' and 93003 is complete.
        _manager.ExecuteNonQuery("insert into sage.purchase_order (order_number, account_ref, order_date, delivery_date, due_date, status) values (93001, 'T2AP01', '2026-12-01', '2026-12-20', null, 'O'), (93002, 'T2AP02', '2026-12-02', '2026-12-21', '2026-12-31', 'O'), (93003, 'T2AP01', '2026-12-03', null, null, 'C')")
        _manager.ExecuteNonQuery("insert into sage.purchase_order_item (order_number, item_number, stock_code, qty_order, unit_price, net_amount) values (93001, 1, 'T2AS1', 2, 4, 8), (93002, 1, 'T2AS2', 1, 5, 5), (93003, 1, 'T2AS1', 1, 4, 4)")
        ' 00093009 has no Sage order and should be removed.
        _manager.ExecuteNonQuery("insert into dba.purchaseorder (opco, orderno, inv_line, pledgerid) values (?, '00093009', 0, 'T2AP09')", Opco)
        Run(New Sage50.PurchaseOrdersImportItem(ConnectionModule.VisualCRMERP, _app))
        ' 93001 uses its delivery date as the due date, 93002 keeps its own due date over its
        ' delivery date, and complete order 93003 is left out.
        Assert.Equal({"00093001 0 T2AP01 2026-12-20 T2AS1 2 8", "00093002 0 T2AP02 2026-12-31 T2AS2 1 5"},
                     ImportTests.Rows(_manager, Opco, "select orderno, inv_line, pledgerid, to_char(inv_duedate, 'YYYY-MM-DD'), prodref, qty, netvalue from dba.purchaseorder where opco = ? order by orderno"))
    End Sub

    <Fact>
    Public Sub CompletePurchaseOrders_TakePostedAndUnpostedOnesApart()
        ' Order 93004 is complete and posted, 93005 is complete and unposted, and 93006 is still
        ' open.
        _manager.ExecuteNonQuery("insert into sage.purchase_order (order_number, account_ref, order_date, status, posted_code) values (93004, 'T2AP01', '2026-12-04', 'C', 1), (93005, 'T2AP02', '2026-12-05', 'C', 0), (93006, 'T2AP02', '2026-12-06', 'O', 0)")
        _manager.ExecuteNonQuery("insert into sage.purchase_order_item (order_number, item_number, stock_code, qty_order, unit_price, net_amount) values (93004, 1, 'T2AS1', 1, 4, 4), (93005, 1, 'T2AS2', 3, 5, 15), (93006, 1, 'T2AS2', 1, 5, 5)")
        ' Stale rows: 00093005 with net 1, which should become 15, and 00093008, which Sage lacks.
        _manager.ExecuteNonQuery("insert into dba.purchaseinvoice (opco, orderno, inv_line, posted, netvalue) values (?, '00093005', 0, '0', 1), (?, '00093008', 0, '1', 8)", Opco, Opco)
        Run(New Sage50.PurchaseOrdersPostedImportItem(ConnectionModule.VisualCRMERP, _app))
        Run(New Sage50.PurchaseOrdersUnpostedImportItem(ConnectionModule.VisualCRMERP, _app))
        ' Only the two complete orders appear, each with its posted code. Open order 93006 and the
        ' stale 00093008 are absent.
        Assert.Equal({"00093004 0 1 T2AP01 4", "00093005 0 0 T2AP02 15"},
                     ImportTests.Rows(_manager, Opco, "select orderno, inv_line, posted, pledgerid, netvalue from dba.purchaseinvoice where opco = ? order by orderno"))
    End Sub
End Class
