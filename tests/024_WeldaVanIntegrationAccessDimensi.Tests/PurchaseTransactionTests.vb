Imports WeldaVan.Database

''' <summary>
''' 024's Purchase Invoices and Purchase Credits (items the extension does not offer): Access's purchase transactions
''' (dbo.pl_transactions, INV and CRN) onto the CRM's purchase invoice lines of that kind.
''' </summary>
Public Class PurchaseTransactionTests
    Implements IDisposable

    Private Const Opco As String = "T24R"
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        PushTests.EnsureAccessConnection(_app)
        _manager.ExecuteNonQuery("insert into dba.system_moduleconnections (module, opco, connection_name) values ('purchase_history', ?, 'T24DIM') on conflict do nothing", Opco)
        Cleanup()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from dbo.pl_transactions where pt_copysupp = 'T24RS'")
        _manager.ExecuteNonQuery("delete from dba.purchaseinvoice where opco = ?", Opco)
    End Sub

    Private Function Run(item As AccessDimensions.AccessImportItem) As List(Of String)
        Using item
            item.OperatingCompany = Opco
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim rows As New List(Of String)
        Using reader = _manager.ExecuteReader("select orderno, inv_line, inv_document, coalesce(pledgerid, ''), coalesce(to_char(inv_invoicedate, 'YYYY-MM-DD'), ''), coalesce(valuegross, 0) from dba.purchaseinvoice where opco = ? order by orderno", Opco)
            While reader.Read()
                rows.Add(String.Join(" ", Enumerable.Range(0, 6).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        Return rows
    End Function

    <Fact>
    Public Sub PurchaseInvoices_AddNewUpdateChangedAndRemoveGoneInvoicesLeavingCredits()
        _manager.ExecuteNonQuery("insert into dbo.pl_transactions (pt_copysupp, pt_trantype, pt_header_ref, pt_date, pt_gross) values ('T24RS', 'INV', 'T24RI1', '2026-12-01', 120), ('T24RS', 'INV', 'T24RI2', '2026-12-02', 50), ('T24RS', 'CRN', 'T24RC1', '2026-12-03', 10)")
        _manager.ExecuteNonQuery("insert into dba.purchaseinvoice (opco, orderno, inv_line, inv_document, valuegross) values (?, 'T24RI2', 1, 'I', 1), (?, 'T24RI9', 1, 'I', 9), (?, 'T24RC9', 1, 'C', 9)", Opco, Opco, Opco)
        Assert.Equal({"T24RC9 1 C   9", "T24RI1 1 I T24RS 2026-12-01 12000", "T24RI2 1 I T24RS 2026-12-02 5000"},
                     Run(New AccessDimensions.PurchaseInvoicesImportItem(_app, ConnectionModule.PurchaseHistory)))
    End Sub

    <Fact>
    Public Sub PurchaseCredits_AddNewAndRemoveGoneCreditsLeavingInvoices()
        _manager.ExecuteNonQuery("insert into dbo.pl_transactions (pt_copysupp, pt_trantype, pt_header_ref, pt_date, pt_gross) values ('T24RS', 'CRN', 'T24RC1', '2026-12-03', 10), ('T24RS', 'INV', 'T24RI1', '2026-12-01', 120)")
        _manager.ExecuteNonQuery("insert into dba.purchaseinvoice (opco, orderno, inv_line, inv_document, valuegross) values (?, 'T24RC9', 1, 'C', 9), (?, 'T24RI9', 1, 'I', 9)", Opco, Opco)
        Assert.Equal({"T24RC1 1 C T24RS 2026-12-03 1000", "T24RI9 1 I   9"},
                     Run(New AccessDimensions.PurchaseCreditsImportItem(_app, ConnectionModule.PurchaseHistory)))
    End Sub
End Class
