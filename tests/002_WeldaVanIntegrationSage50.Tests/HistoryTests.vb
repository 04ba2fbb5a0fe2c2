' Tests the import of Sage sales orders into the CRM's order headers and order lines. The
' constructor seeds two Sage orders with one line each. It also seeds CRM rows of three kinds:
' rows that the import must overwrite, a header (92009) and a line (item 2 of 92001) that Sage
' lacks and that must be dropped. `Cleanup` runs before seeding and again on `Dispose`, limited to
' order numbers 92001–92009 and the test operating company, so leftovers from a failed run do not
' change the next run. Each test runs its item through `RunScheduled`, requires no errors and
' compares the CRM rows as text.
Imports WeldaVan.Database

''' <summary>
''' 002's sales history: Sage's sales orders (schema sage, as the order connector writes them) into the CRM's order
''' history by order number: their headers and their lines.
''' </summary>
Public Class HistoryTests
    Implements IDisposable

    Private Const Opco As String = "T2A"
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ImportTests.EnsureSageConnection(_manager)
        Cleanup()
        ' For order 92001: net 100, tax 20 and carriage 5 must reach the header as 100.00, 20.00
        ' and 5.00.
        _manager.ExecuteNonQuery("insert into sage.sales_order (order_number, order_type, account_ref, order_date, cust_order_number, items_net, items_tax, carr_net) values (92001, 'SO', 'T2AC01', '2026-12-01', 'PO-1', 100, 20, 5), (92002, 'SO', 'T2AC02', '2026-12-02', 'PO-2', 50, 10, 0)")
        ' Item 1 of 92002 has zero quantity and price, yet it must still be imported as a line.
        _manager.ExecuteNonQuery("insert into sage.sales_order_item (order_number, item_number, stock_code, description, qty_order, unit_price, net_amount, tax_code) values (92001, 1, 'T2AS1', 'One', 2, 50, 100, 1), (92002, 1, 'M', 'Text only', 0, 0, 0, 0)")
        ' The CRM's quantity 1 for 92001 item 1 must become Sage's 2. Item 2 (`T2AS9`) has no Sage
        ' line and must disappear.
        _manager.ExecuteNonQuery("insert into dba.salesorder (opco, ordernumber, itemnumber, prodref, qty) values (?, '92001', 1, 'T2AS1', 1), (?, '92001', 2, 'T2AS9', 1)", Opco, Opco)
        ' The stale net value 1 of 92001 must be overwritten, and the 92009 header, which has no
        ' Sage order, must be dropped.
        _manager.ExecuteNonQuery("insert into dba.salesorder_header (opco, ordernumber, sledgerid, netvalue) values (?, '92001', 'T2AC01', 1), (?, '92009', 'T2AC09', 9)", Opco, Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from sage.sales_order_item where order_number between 92001 and 92009")
        _manager.ExecuteNonQuery("delete from sage.sales_order where order_number between 92001 and 92009")
        _manager.ExecuteNonQuery("delete from dba.salesorder where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.salesorder_header where opco = ?", Opco)
    End Sub

    <Fact>
    Public Sub SalesOrderHeaders_TakeSagesOrdersAndDropRemovedOnes()
        Using item As New Sage50.SalesOrderHeadersImportItem(ConnectionModule.SalesOrders, _app) With {.OperatingCompany = Opco}
            ' The order number range as the settings screen saves it (its default "To" becomes 999999999).
            item.Initialise()
            item.GetIntegrationItemSettings().ValidateSettings()
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim rows As New List(Of String)
        ' `to_char` and the `::text` casts make every column text, so the numeric scale of the
        ' columns shows in the expected values (100.00).
        Using reader = _manager.ExecuteReader("select ordernumber, sledgerid, to_char(orderdate, 'YYYY-MM-DD'), customerorderref, netvalue::text, taxvalue::text, carriage::text from dba.salesorder_header where opco = ? order by ordernumber", Opco)
            While reader.Read()
                rows.Add(String.Join(" ", Enumerable.Range(0, 7).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        Assert.Equal({"92001 T2AC01 2026-12-01 PO-1 100.00 20.00 5.00", "92002 T2AC02 2026-12-02 PO-2 50.00 10.00 0.00"}, rows)
    End Sub

    <Fact>
    Public Sub SalesOrders_TakeTheLinesOfSagesOrdersAndDropRemovedOnes()
        Using item As New Sage50.SalesOrdersImportItem(ConnectionModule.SalesOrders, _app) With {.OperatingCompany = Opco}
            item.Initialise()
            DirectCast(item.GetIntegrationItemSettings(), Sage50.TransactionsFromToImportItemSettings).ValidateSettings()
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim rows As New List(Of String)
        Using reader = _manager.ExecuteReader("select ordernumber, itemnumber, sledgerid, prodref, description, qty::text, netvalue::text, taxcode from dba.salesorder where opco = ? order by ordernumber, itemnumber", Opco)
            While reader.Read()
                rows.Add(String.Join(" ", Enumerable.Range(0, 8).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        ' Sage's integer tax codes 1 and 0 are expected as `T1` and `T0`. Each line's `sledgerid`
        ' comes from its order's account, and the quantity shows four decimal places.
        Assert.Equal({"92001 1 T2AC01 T2AS1 One 2.0000 100.00 T1", "92002 1 T2AC02 M Text only 0.0000 0.00 T0"}, rows)
    End Sub
End Class
