Imports WeldaVan.Database

''' <summary>
''' 024's purchase history: Access's purchase order lines (dbo.pop_header/pop_detail), open and completed, onto the
''' CRM's purchase order lines by customsort; neither item adds or removes lines. Paid purchase invoices are recorded once.
''' </summary>
Public Class PurchaseHistoryTests
    Implements IDisposable

    Private Const Opco As String = "T24Q"
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ' The company's purchase history module is on the Access Dimensions data system.
        PushTests.EnsureAccessConnection(_app)
        _manager.ExecuteNonQuery("insert into dba.system_moduleconnections (module, opco, connection_name) values ('purchase_history', ?, 'T24DIM') on conflict do nothing", Opco)
        Cleanup()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from dbo.pop_detail where pod_order_number like 'T24QP%'")
        _manager.ExecuteNonQuery("delete from dbo.pop_header where poh_order_number like 'T24QP%'")
        _manager.ExecuteNonQuery("delete from dba.purchaseorder where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dbo.pl_transactions where pt_copysupp = 'T24QS'")
        _manager.ExecuteNonQuery("delete from dba.purchasepayment where opco = ?", Opco)
    End Sub

    <Fact>
    Public Sub PurchaseOrders_UpdateTheCrmsLinesOfOpenAndCompletedOrdersOnly()
        _manager.ExecuteNonQuery("insert into dbo.pop_header (poh_order_number, poh_account, poh_status) values ('T24QP1', 'T24QS', 'O'), ('T24QP2', 'T24QS', 'C')")
        _manager.ExecuteNonQuery("insert into dbo.pop_detail (pod_order_number, pod_stock_code, pod_warehouse, pod_qtyord, pod_qtydelvd, pod_qtyinvd) values ('T24QP1', 'T24Q1', 'NORTH', 4, 1.5, 0), ('T24QP2', 'T24Q1', 'NORTH', 2, 2, 2), ('T24QP1', 'T24Q2', 'NORTH', 9, 0, 0)")
        ' The CRM has the first two lines (as it placed them); the third is not the CRM's.
        _manager.ExecuteNonQuery("insert into dba.purchaseorder (opco, orderno, inv_line, customsort, warehousecode) select ?, pod_order_number, pod_primary, lpad(pod_order_number, 10, '0') || '|' || lpad(pod_primary::text, 10, '0'), 'OLD' from dbo.pop_detail where pod_order_number like 'T24QP%' and pod_stock_code = 'T24Q1'", Opco)
        For Each item As AccessDimensions.AccessImportItem In {New AccessDimensions.PurchaseOrdersImportItem(_app, ConnectionModule.PurchaseHistory), New AccessDimensions.PurchaseOrdersCompletedImportItem(_app, ConnectionModule.PurchaseHistory)}
            Using item
                item.OperatingCompany = Opco
                Dim errors As List(Of String) = RunScheduled(item)
                Assert.True(errors.Count = 0, item.GetTitle() & ": " & String.Join(vbLf, errors))
            End Using
        Next
        Dim rows As New List(Of String)
        Using reader = _manager.ExecuteReader("select orderno, inv_orderqty::int, qtydelivered::int, inv_invoiceqty::int, qtydecimals, coalesce(warehousecode, '') from dba.purchaseorder where opco = ? order by customsort", Opco)
            While reader.Read()
                rows.Add(String.Join(" ", Enumerable.Range(0, 6).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        ' Quantities with the system's two quantity decimals; the Purchase Orders item books lines to the consolidated
        ' warehouse TOTAL (no sub-analysis warehouses), the completed one keeps Access's.
        Assert.Equal({"T24QP1 400 150 0 2 TOTAL", "T24QP2 200 200 200 2 NORTH"}, rows)
    End Sub

    <Fact>
    Public Sub PurchasePayments_RecordEachPaidInvoiceOnceAndNeverChangeIt()
        _manager.ExecuteNonQuery("insert into dbo.pl_transactions (pt_copysupp, pt_trantype, pt_header_ref, pt_gross, pt_unallocated, pt_paid_date) values ('T24QS', 'INV', 'T24QI1', 120, 0, '2026-12-08'), ('T24QS', 'INV', 'T24QI2', 50, 0, '2026-12-09'), ('T24QS', 'INV', 'T24QI3', 30, 30, null)")
        _manager.ExecuteNonQuery("insert into dba.purchasepayment (opco, invoiceno, pledgerid, amount) values (?, 'T24QI2', 'T24QS', 1), (?, 'T24QI9', 'T24QS', 9)", Opco, Opco)
        Using item As New AccessDimensions.PurchasePaymentsImportItem(_app, ConnectionModule.PurchaseHistory) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim rows As New List(Of String)
        Using reader = _manager.ExecuteReader("select invoiceno, to_char(paiddate, 'YYYY-MM-DD'), amount::int from dba.purchasepayment where opco = ? order by invoiceno", Opco)
            While reader.Read()
                rows.Add(String.Join(" ", Enumerable.Range(0, 3).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        Assert.Equal({"T24QI1 2026-12-08 120", "T24QI2  1", "T24QI9  9"}, rows)
    End Sub
End Class
