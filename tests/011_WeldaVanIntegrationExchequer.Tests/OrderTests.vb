' Checks offline order confirmation for an Exchequer company. The constructor seeds options, a
' home currency, a product, one confirmed quote with one line, and the VAT, customer and stock
' files. The first test runs ConfirmOfflineOrdersItem through an ExchequerScheduleItem, then
' inspects the order in transactions.json and the quote header it updated. The second test calls
' SopFactory.ProcessOrder directly and expects a refusal when Exchequer already holds an order for
' the quote number, with the transactions file left unchanged.
Imports WeldaVan.Database
Imports Newtonsoft.Json.Linq

''' <summary>
''' Offline order confirmation: the CRM's confirmed quotes (OData Quotes, StatusId 1) become Exchequer sales orders
''' through the operating company's toolkit; each quote gets the order's reference, totals and status back.
''' </summary>
<Collection("Exchequer company")>
Public Class OrderTests
    Implements IDisposable

    ''' <summary>
    ''' A fixed quote number shared by the seeded header and line, Dispose, and the order's
    ''' thLongYourRef assertions.
    ''' </summary>
    Private Const QuoteNo As Integer = 911101
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        EnsureCompany(_manager)
        ' Clears rows that a previous failed run may have left before seeding.
        Dispose()
        ' Orders (not quotes) are made; a company's own time zone dates them; accounts on hold may order.
        For Each setting As String() In {({"convert to order", "1"}), ({"system timezone", "UTC"}), ({"allow orders confirmation to on-stop accounts", "1"})}
            _manager.ExecuteNonQuery("insert into dba.options_homecurrency (option, opco_code, value) values (?, ?, ?)", setting(0), Opco, setting(1))
        Next
        _manager.ExecuteNonQuery("insert into dba.homecurrency (opco_code, opco_desc, currcode, currdesc) values (?, 'Exchequer company T11', 'GBP', 'Sterling')", Opco)
        _manager.ExecuteNonQuery("insert into dba.proditem (opco_code, prodref, proddesc, cataloguecode) values (?, 'T11PUMP', 'Circulating pump', 'SYSTEM')", Opco)
        _manager.ExecuteNonQuery("insert into dba.quotehdr (quoteno, opco_code, statusid, statusflag, targetledger, customerorderref, deliverynotes1, orderdate) values (?, ?, 1, 'A', 'ACME01', 'PO-77', 'Leave at the gate', current_date)", QuoteNo, Opco)
        ' Quantities and prices are integers with decimal counts: qty 200 with qtydecimal 2 is 2,
        ' fcurrprice 9950 with 2 sell decimals is 99.50 a unit, and cost 6025 is 60.25.
        _manager.ExecuteNonQuery("insert into dba.quotelne (lineid, quoteno, lineno, opco_code, cn_ref, ""desc"", qty, qtytype, qtydecimal, qtyfactor, fcurrprice, fselldecimals, costprice, costdecimals, discount, taxcode, statusflag) values (?, ?, 1, ?, 'T11PUMP', 'Circulating pump', 200, 'D', 2, 1, 9950, 2, 6025, 2, 0, 'S', 'A')", QuoteNo, QuoteNo, Opco)
        WriteFile("system", "{'VATRates': [{'svCode': 'S', 'svDesc': 'Standard', 'svRate': 0.2}]}")
        WriteFile("customers", "[{'acCode': 'ACME01', 'acCompany': 'Acme Ltd'}]")
        WriteFile("stock", "[{'stCode': 'T11PUMP', 'stType': 1, 'stDesc': ['', 'Circulating pump'], 'stVATCode': 'S'}]")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.quotelne where quoteno = ?", QuoteNo)
        _manager.ExecuteNonQuery("delete from dba.quotehdr where quoteno = ?", QuoteNo)
        _manager.ExecuteNonQuery("delete from dba.homecurrency where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.proditem where opco_code = ?", Opco)
        ' Only the three options inserted by the constructor are removed, so the company's other
        ' options stay.
        _manager.ExecuteNonQuery("delete from dba.options_homecurrency where opco_code = ? and option in ('convert to order', 'system timezone', 'allow orders confirmation to on-stop accounts')", Opco)
    End Sub

    <Fact>
    Public Sub ConfirmOfflineOrders_MakesTheQuoteAnExchequerSalesOrderAndPatchesTheQuote()
        WriteFile("transactions", "[]")
        Using item As New ConfirmOfflineOrdersItem(_app, New ExchequerIntegrationExtension(_app)) With {.OperatingCompany = Opco}
            Dim errors As New List(Of String)
            ' Errors arrive through the event rather than as exceptions, and they are collected so
            ' the assertion can show all of them.
            AddHandler item.IntegrationError, Sub(s, e) errors.Add(e.ErrorObject.ToString())
            item.Initialise(New ExchequerScheduleItem(_app))
            item.Start()
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim order = JArray.Parse(IO.File.ReadAllText(IO.Path.Combine(DataDirectory, "transactions.json"))).Single()
        ' With an empty transactions file the first sales order is SOR0000001. The quote number
        ' goes into thLongYourRef and the customer's order reference PO-77 into thYourRef.
        Assert.Equal({"SOR0000001", "ACME01", CStr(QuoteNo), "PO-77"}, {CStr(order("thOurRef")), CStr(order("thAcCode")), CStr(order("thLongYourRef")), CStr(order("thYourRef"))})
        Dim line = order("Lines").Single()
        ' tlNetValue is the unit price 99.5, while VAT is taken on the line total: 2 × 99.5 × 0.2
        ' = 39.8.
        Assert.Equal({"T11PUMP", "2", "99.5", "S", "39.8"}, {"tlStockCode", "tlQty", "tlNetValue", "tlVATCode", "tlVATAmount"}.Select(Function(name) CStr(line(name))))
        ' The quote's delivery note becomes the order's only note.
        Assert.Equal("Leave at the gate", CStr(order("Notes").Single()("ntText")))
        ' The quote is converted (status 2) and carries the order's reference and totals in pence.
        Using reader = _manager.ExecuteReader("select statusid, ordernumber, salesledgerorderplacedonid, grossvalue, tax from dba.quotehdr where quoteno = ?", QuoteNo)
            Assert.True(reader.Read())
            ' Gross 2 × 99.50 = 199.00 is 19900 pence and the tax 39.80 is 3980.
            Assert.Equal("2|SOR0000001|ACME01|19900|3980", String.Join("|", Enumerable.Range(0, 5).Select(Function(i) reader.GetValue(i).ToString())))
        End Using
    End Sub

    <Fact>
    Public Sub ProcessOrder_RefusesAQuoteThatExchequerAlreadyHasAnOrderFor()
        ' An existing order whose thLongYourRef equals the quote number is what makes ProcessOrder
        ' refuse.
        WriteFile("transactions", "[{'thOurRef': 'SOR0000007', 'thDocType': 8, 'thAcCode': 'ACME01', 'thLongYourRef': '" & QuoteNo & "'}]")
        Dim factory As New SopFactory(_app, Opco, New ExchequerScheduleItem(_app), New ExchequerIntegrationExtension(_app))
        Dim refused = Assert.Throws(Of ApplicationException)(Sub() factory.ProcessOrder(QuoteNo))
        Assert.Contains("SOR0000007", refused.Message)
        ' The file still holds only the existing order, so no second order was written.
        Assert.Single(JArray.Parse(IO.File.ReadAllText(IO.Path.Combine(DataDirectory, "transactions.json"))))
    End Sub
End Class
