Imports WeldaVan.Database

''' <summary>011's history imports: Exchequer's transactions brought into the CRM's history tables.</summary>
<Collection("Exchequer company")>
Public Class HistoryTests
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
        _manager.ExecuteNonQuery("delete from dba.salesorder_header where opco = ?", Opco)
    End Sub

    Private Function Rows(sql As String) As List(Of String)
        Dim result As New List(Of String)
        Using reader = _manager.ExecuteReader(sql, Opco)
            While reader.Read()
                result.Add(String.Join("|", Enumerable.Range(0, reader.FieldCount).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        Return result
    End Function

    <Fact>
    Public Sub SalesOrderHeaders_AreExchequersSalesOrdersWithTheirTotals()
        WriteFile("system", "{'Currencies': [{}, {'scSymbol': 'GBP'}]}")
        WriteFile("transactions", "[{'thOurRef': 'SIN0000001', 'thDocType': 0, 'thAcCode': 'ACME01', 'thTransDate': '20260301', 'Lines': [{'tlQty': 1, 'tlNetValue': 10}]}, " &
                  "{'thOurRef': 'SOR0000001', 'thDocType': 8, 'thAcCode': 'ACME01', 'thYourRef': 'PO-1', 'thCurrency': 1, 'thTransDate': '20260320', 'Lines': [{'tlQty': 2, 'tlNetValue': 125, 'tlVATAmount': 50}]}]")
        Using item As New SalesOrderHeadersImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' Orders only; net, tax and gross in the order's currency.
        Assert.Equal({"SOR0000001|ACME01|2026-03-20|PO-1|GBP|250|50|300|Exchequer"},
                     Rows("select ordernumber, sledgerid, orderdate::text, customerref, currencycode, trim_scale(netvalue), trim_scale(taxvalue), trim_scale(grossvalue), platform from dba.salesorder_header where opco = ?"))
    End Sub
End Class
