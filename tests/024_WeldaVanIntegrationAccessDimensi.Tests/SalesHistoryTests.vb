' Tests the sales history import items, which copy Access's invoice and credit lines, open order
' lines, order headers, paid states and order status texts into the CRM tables of company T24H.
' The constructor registers the sales_history module on the shared data system and seeds two stock
' items (quantity factors 1 and 12), an order with one line, three invoice lines and one credit
' line, plus a salestrans row that Access does not have. Each test runs one or more import items
' through RunScheduled, expects no errors, and compares the target rows as text built by Rows.
Imports WeldaVan.Database

''' <summary>
''' 024's sales history: Access's invoice and credit lines (dbo.sl_pl_nl_detail) with the order lines they invoice into
''' the CRM's sales transactions (dba.salestrans), keyed by customsort, quantities scaled as the CRM keeps them; and the
''' invoices' paid state from the ledger's transactions (dbo.sl_transactions).
''' </summary>
Public Class SalesHistoryTests
    Implements IDisposable

    ''' <summary>
    ''' A company of its own, so its salestrans, order header and status rows are separate from
    ''' those of the other test classes.
    ''' </summary>
    Private Const Opco As String = "T24H"
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ' The company's sales history module is on the Access Dimensions data system.
        PushTests.EnsureAccessConnection(_app)
        ' Added next to the shared registration, which covers other modules but not sales_history.
        _manager.ExecuteNonQuery("insert into dba.system_moduleconnections (module, opco, connection_name) values ('sales_history', ?, 'T24DIM') on conflict do nothing", Opco)
        Cleanup()
        ' A quantity factor of 12 makes the 24 boxes invoiced on T24H2 appear as 288 units.
        _manager.ExecuteNonQuery("insert into dbo.stk_stock (stkcode, stk_description, stk_qty_factor) values ('T24H1', 'Cable', 1), ('T24H2', 'Box of 12', 12)")
        _manager.ExecuteNonQuery("insert into dbo.ord_header (oh_order_number, oh_account, oh_date) values ('T24HO1', 'T24HC', '2026-11-20')")
        ' The details hold a carriage return, which Rows shows as \r; the 3.5 quantities become
        ' 350 with two quantity decimals.
        _manager.ExecuteNonQuery("insert into dbo.ord_detail (od_order_number, od_stock_code, od_details, od_qtyord, od_qtydelvd, od_qtyinvd, od_unit_price) values ('T24HO1', 'T24H1', 'Blue' || chr(13) || 'cable', 3.5, 3.5, 3.5, 2)")
        ' insert ... select with max(od_primary) links this invoice line to the order line just
        ' inserted, whose key the database assigns; the filter selects that one row.
        _manager.ExecuteNonQuery("insert into dbo.sl_pl_nl_detail (det_type, det_header_ref, det_account, det_date, det_stock_code, det_description, det_quantity, det_unit_price, det_nett, det_vat, det_order_link) select 'INV', '924001', 'T24HC', '2026-12-01', 'T24H1', 'Cable', 3.5, 2, 7, 1.4, max(od_primary) from dbo.ord_detail where od_order_number = 'T24HO1'")
        ' A second line on 924001 with no order link, an invoice with the alphanumeric reference
        ' T24HX1 for the alphanumeric item, and credit 924002.
        _manager.ExecuteNonQuery("insert into dbo.sl_pl_nl_detail (det_type, det_header_ref, det_account, det_date, det_stock_code, det_description, det_quantity, det_unit_price, det_nett, det_vat) values ('INV', '924001', 'T24HC', '2026-12-01', 'T24H2', 'Boxes', 24, 1, 24, 4.8), ('INV', 'T24HX1', 'T24HC', '2026-12-02', 'T24H1', 'Cable', 1, 2, 2, 0.4), ('CRN', '924002', 'T24HC', '2026-12-03', 'T24H1', 'Cable back', 1, 2, 2, 0.4)")
        ' A CRM row for invoice 924009, which Access does not have. The expected result omits it,
        ' so the import removes it.
        _manager.ExecuteNonQuery("insert into dba.salestrans (opco, customsort, invoiceno, inv_line, inv_document, inv_invoicedate) values (?, '0000924009|0000000001', '0000924009', 1, 'I', '2026-12-05')", Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from dbo.sl_pl_nl_detail where det_account = 'T24HC'")
        _manager.ExecuteNonQuery("delete from dbo.sl_transactions where st_copycust = 'T24HC'")
        _manager.ExecuteNonQuery("delete from dbo.ord_detail where od_order_number like 'T24HO%'")
        _manager.ExecuteNonQuery("delete from dbo.ord_header where oh_order_number like 'T24HO%'")
        _manager.ExecuteNonQuery("delete from dbo.stk_stock where stkcode like 'T24H%'")
        _manager.ExecuteNonQuery("delete from dba.salestrans where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.salesorder_header where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dbo.sl_addresses where ad_acc_code = 'T24HC'")
        ' These lookup rows are not T24-prefixed, so they are removed by their exact origin and
        ' numbers.
        _manager.ExecuteNonQuery("delete from dbo.sys_lookup_text where txt_origin = 'SOP' and txt_primary in ('7', '8')")
        _manager.ExecuteNonQuery("delete from zaccounts.dimensions_orderstatus where opco = ?", Opco)
    End Sub

    ''' <summary>
    ''' Formats each row as its columns joined by spaces. Decimals use "0.##" (350.00 becomes 350),
    ''' nulls give an empty string, and CR and LF are shown as \r and \n. The SQL must contain
    ''' exactly one placeholder, which is bound to Opco.
    ''' </summary>
    Private Function Rows(sql As String) As List(Of String)
        Dim result As New List(Of String)
        Using reader = _manager.ExecuteReader(sql, Opco)
            While reader.Read()
                result.Add(String.Join(" ", Enumerable.Range(0, reader.FieldCount).Select(Function(i) If(TypeOf reader.GetValue(i) Is Decimal, CDec(reader.GetValue(i)).ToString("0.##"), reader.GetValue(i).ToString().Replace(vbCr, "\r").Replace(vbLf, "\n")))))
            End While
        End Using
        Return result
    End Function

    <Fact>
    Public Sub SalesInvoicesAndCredits_TakeTheLedgersLinesWithTheirOrdersQuantitiesScaledAsTheCrmKeepsThem()
        ' Runs the three items in turn into the same salestrans rows. Prices and values are scaled
        ' by 100 like quantities: price 2 is 200, net 7 is 700, and net plus VAT (7 + 1.4) is 840.
        For Each item As AccessDimensions.AccessImportItem In {New AccessDimensions.SalesInvoicesImportItem(_app, ConnectionModule.SalesHistory), New AccessDimensions.SalesInvoicesAlphanumericImportItem(_app, ConnectionModule.SalesHistory),
                                                             New AccessDimensions.SalesCreditsImportItem(_app, ConnectionModule.SalesHistory)}
            Using item
                item.OperatingCompany = Opco
                ' Initialise comes before the settings are read. The DirectCast throws if the
                ' settings are not FromToAndDateImportItemSettings.
                item.Initialise()
                DirectCast(item.GetIntegrationItemSettings(), AccessDimensions.FromToAndDateImportItemSettings).ValidateSettings()
                Dim errors As List(Of String) = RunScheduled(item)
                Assert.True(errors.Count = 0, item.GetTitle() & ": " & String.Join(vbLf, errors))
            End Using
        Next
        ' 3.5 ordered with two quantity decimals is 350; 24 boxes of 12 are 288 units; Word returns become Windows ones.
        Assert.Equal({"0000924001 I T24HC 20/11/2026 T24HO1 T24H1 350 350 350 2 200 700 840 Blue\r\ncable", "0000924001 I T24HC 01/12/2026  T24H2 288 288 288 2 100 2400 2880 ", "0000924002 C T24HC   T24H1 100 100 100 2 200 200 240 ", "T24HX1 I T24HC 02/12/2026  T24H1 100 100 100 2 200 200 240 "},
                     Rows("select invoiceno, inv_document, inv_account, orderdate, inv_orderno, prodref, inv_orderqty, inv_invoiceqty, qtydelivered, qtydecimals, inv_price, inv_linevalue, valuegross, inv_extendeddesc from dba.salestrans where opco = ? order by invoiceno, customsort"))
    End Sub

    <Fact>
    Public Sub SalesPayments_MarkEveryLineOfAnInvoiceWithItsPaidState()
        ' Starts from only the three rows inserted next, without the constructor's 924009 row.
        _manager.ExecuteNonQuery("delete from dba.salestrans where opco = ?", Opco)
        _manager.ExecuteNonQuery("insert into dba.salestrans (opco, customsort, invoiceno, inv_line, inv_document, inv_paidflag) values (?, '0000924001|1', '0000924001', 1, 'I', 'U'), (?, '0000924001|2', '0000924001', 2, 'I', 'U'), (?, '0000924003|3', '0000924003', 3, 'I', 'P')", Opco, Opco, Opco)
        ' 924001 has nothing unallocated and a paid date, so it counts as paid; 924003 still has 4
        ' unallocated and no paid date.
        _manager.ExecuteNonQuery("insert into dbo.sl_transactions (st_copycust, st_trantype, st_header_ref, st_gross, st_unallocated, st_paid_date) values ('T24HC', 'INV', '924001', 10, 0, '2026-12-09'), ('T24HC', 'INV', '924003', 10, 4, null)")
        Using item As New AccessDimensions.SalesPaymentsImportItem(_app, ConnectionModule.SalesHistory) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' Both lines of 924001 become P with the transaction's paid date. The line of 924003,
        ' seeded as P, goes back to U with no date.
        Assert.Equal({"0000924001 1 P 2026-12-09", "0000924001 2 P 2026-12-09", "0000924003 3 U "},
                     Rows("select invoiceno, inv_line, inv_paidflag, to_char(inv_paiddate, 'YYYY-MM-DD') from dba.salestrans where opco = ? and invoiceno like '000092400%' order by invoiceno, inv_line"))
    End Sub

    <Fact>
    Public Sub SalesOrders_TakeTheLinesNotYetFullyInvoicedAsTransactionsWithoutAnInvoice()
        _manager.ExecuteNonQuery("insert into dbo.ord_header (oh_order_number, oh_account, oh_cust_order_ref) values ('T24HO2', 'T24HC', 'PO-9')")
        ' The T24H1 line has 1 of 5 invoiced and stays open; the T24H2 line has 1 of 1 invoiced
        ' and is left out, as is the constructor's fully invoiced line.
        _manager.ExecuteNonQuery("insert into dbo.ord_detail (od_order_number, od_stock_code, od_qtyord, od_qtydelvd, od_qtyinvd, od_unit_price) values ('T24HO2', 'T24H1', 5, 2, 1, 3), ('T24HO2', 'T24H2', 1, 1, 1, 9)")
        ' A CRM order line for an order Access does not have. It is missing from the expected
        ' rows, so the import removes it.
        _manager.ExecuteNonQuery("insert into dba.salestrans (opco, customsort, inv_orderno, inv_line) values (?, '0000T24HO9|0000000001', 'T24HO9', 1)", Opco)
        ' Expected for the open line: 5 ordered is 500, 1 invoiced is 100, 2 delivered is 200, and
        ' price 3 is 300.
        Using item As New AccessDimensions.SalesOrdersImportItem(_app, ConnectionModule.SalesHistory) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' The fully invoiced line and the order no longer open are not among them; the invoices' rows stay.
        Assert.Equal({"T24HO2 T24HC PO-9 T24H1 500 100 200 2 300"},
                     Rows("select inv_orderno, inv_account, custref, prodref, inv_orderqty, inv_invoiceqty, qtydelivered, qtydecimals, inv_price from dba.salestrans where opco = ? and invoiceno is null order by customsort"))
    End Sub

    <Fact>
    Public Sub SalesOrderHeaders_TakeTheOrdersWithTheirDeliveryAddressLinesAndKeepTheQuote()
        _manager.ExecuteNonQuery("insert into dbo.sl_addresses (ad_acc_code, ad_code, ad_name, ad_address) values ('T24HC', 'D1', 'Depot', 'Unit 1' || chr(13) || 'Long Road' || chr(13) || 'Town')")
        _manager.ExecuteNonQuery("update dbo.ord_header set oh_del_code = 'D1', oh_net = 7, oh_vat = 1.4 where oh_order_number = 'T24HO1'")
        ' T24HO1 already carries quote 77, which must survive the import. T24HO8 has no Access
        ' order and is expected to be gone.
        _manager.ExecuteNonQuery("insert into dba.salesorder_header (opco, ordernumber, netvalue, quoteno) values (?, 'T24HO1', 1, 77), (?, 'T24HO8', 8, null)", Opco, Opco)
        Using item As New AccessDimensions.SalesOrderHeadersImportItem(_app, ConnectionModule.SalesHistory) With {.OperatingCompany = Opco}
            item.Initialise()
            item.GetIntegrationItemSettings().ValidateSettings()
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' Net 7 and VAT 1.4 come from the order header; quote 77 is kept from the existing CRM
        ' row.
        Assert.Equal({"T24HO1 T24HC 2026-11-20 Depot Unit 1 Long Road Town  7 1.4 77"},
                     Rows("select ordernumber, sledgerid, to_char(orderdate, 'YYYY-MM-DD'), deliveryname, deliveryaddress1, deliveryaddress2, deliveryaddress3, coalesce(deliveryaddress4, ''), netvalue, taxvalue, quoteno from dba.salesorder_header where opco = ? order by ordernumber"))
    End Sub

    <Fact>
    Public Sub OrderStatus_TakesTheOrderLookupTextsInNumberOrderAndMarksRemovedOnesObsolete()
        _manager.ExecuteNonQuery("insert into dbo.sys_lookup_text (txt_origin, txt_primary, txt_user_text) values ('SOP', '7', 'Picked'), ('SOP', '8', 'Despatched')")
        ' Code 8 exists as Old and should take the Access text Despatched. Code 9 has no Access
        ' text and should be kept but marked obsolete.
        _manager.ExecuteNonQuery("insert into zaccounts.dimensions_orderstatus (opco, code, description, sequence, obsolete) values (?, '8', 'Old', 8, 0), (?, '9', 'Gone', 9, 0)", Opco, Opco)
        Using item As New AccessDimensions.OrderStatusImportItem(_app, ConnectionModule.SalesHistory) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' Codes are ordered by sequence; 7 and 8 take their number as sequence, and 9 keeps 9 with
        ' obsolete set to 1.
        Assert.Equal({"7 Picked 7 0", "8 Despatched 8 0", "9 Gone 9 1"},
                     Rows("select code, description, sequence, obsolete from zaccounts.dimensions_orderstatus where opco = ? and code in ('7', '8', '9') order by sequence"))
    End Sub
End Class
