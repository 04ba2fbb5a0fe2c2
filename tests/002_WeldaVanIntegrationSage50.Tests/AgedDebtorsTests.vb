Imports WeldaVan.Database

''' <summary>
''' 002's aged debtors: each Sage account's balance split by age through Sage Data Objects (the SDO stand-in over
''' schema sage), imported into the CRM's aged debtors by account.
''' </summary>
Public Class AgedDebtorsTests
    Implements IDisposable

    Private Const Opco As String = "T2A"
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ImportTests.EnsureSageConnection(_manager)
        Cleanup()
        _manager.ExecuteNonQuery("insert into sage.sales_ledger (account_ref, name) values ('T2A01', 'Aged One'), ('T2A02', 'Aged Two')")
        ' T2A01: an invoice of today, one 45 days old less a credit, one 200 days old part paid, one dated next week.
        _manager.ExecuteNonQuery("insert into sage.audit_header (account_ref, type, date, outstanding) values " &
            "('T2A01', 'SI', current_date, 100), ('T2A01', 'SI', current_date - 45, 250), ('T2A01', 'SC', current_date - 40, 50), " &
            "('T2A01', 'SI', current_date - 200, 80), ('T2A01', 'SI', current_date + 7, 30), ('T2A01', 'SI', current_date - 70, 0), " &
            "('T2A02', 'SI', current_date - 95, 60), ('T2A02', 'SA', current_date - 10, 20)")
        _manager.ExecuteNonQuery("insert into dba.ageddebtors (opco, sledgerid, balancetotal) values (?, 'T2A09', 5)", Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from sage.audit_header where account_ref like 'T2A%'")
        _manager.ExecuteNonQuery("delete from sage.sales_ledger where account_ref like 'T2A%'")
        _manager.ExecuteNonQuery("delete from dba.ageddebtors where opco = ?", Opco)
    End Sub

    <Fact>
    Public Sub AgedDebtors_SplitsEachAccountsOutstandingByAgeAndReplacesTheCrmRows()
        Using item As New Sage50.AgedDebtorsImportItem(ConnectionModule.SalesLedger, _app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim rows As New List(Of String)
        Using reader = _manager.ExecuteReader("select sledgerid, balancefuture, balancecurrent, balanceperiod1, balanceperiod2, balanceperiod3, balanceolder, balancetotal from dba.ageddebtors where opco = ? order by sledgerid", Opco)
            While reader.Read()
                rows.Add(String.Join(" ", Enumerable.Range(0, 8).Select(Function(i) If(i = 0, reader.GetString(0), CDec(reader.GetValue(i)).ToString("0.##")))))
            End While
        End Using
        ' Future (30) stays out of the total; the credit counts against the 30-60 day period; the payment lowers the balance.
        Assert.Equal({"T2A01 30 100 200 0 0 80 380", "T2A02 0 -20 0 0 60 0 40"}, rows)
    End Sub
End Class
