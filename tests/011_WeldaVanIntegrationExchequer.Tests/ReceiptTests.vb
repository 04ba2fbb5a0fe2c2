' Checks that ReceiptFactory turns one seeded CRM card payment into an Exchequer SRC transaction
' and writes the receipt's reference and a new status back to the payment. The constructor clears,
' then seeds a GBP currency, the payment type's GBP ledger code and a payment in status 1. Dispose
' deletes these in the reverse order of the inserts. The test writes Exchequer's system, customer,
' ledger and transaction data as JSON, makes the receipt, and checks both the written transaction
' and the CRM row.
Imports WeldaVan.Database

''' <summary>
''' A card payment taken in the CRM becomes an Exchequer sales receipt (SRC) on the customer's account, paid into the
''' payment type's balance sheet ledger code; the CRM payment gets the receipt's reference.
''' </summary>
<Collection("Exchequer company")>
Public Class ReceiptTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        EnsureCompany(_manager)
        Dispose()
        _manager.ExecuteNonQuery("insert into dba.fcurrency (opco_code, fcurrcode, fcurrdesc, fcurrrate, fcurrdec, isocode, obsolete) values (?, 'GBP', 'Sterling', 10000, 2, 'GBP', 0)", Opco)
        ' The ledger code is stored as text '1200'. It must match the glCode 1200 written into
        ' generalledger for plGLCode to come out as 1200.
        _manager.ExecuteNonQuery("insert into dba.paymenttypecurrency (typecode, opco_code, fcurrcode, glcode) values ('T11VISA', ?, 'GBP', '1200')", Opco)
        ' Payment 91101 is the one CreateReceipt is asked for. Its value 120.50 becomes plAmount,
        ' and cardtransref TX-991 becomes plChequeNo.
        _manager.ExecuteNonQuery("insert into dba.paymentreceipt (paymentid, opco_code, sledgerid, typeid, isocurrency, value, cardtransref, cardtransdate, status) values (91101, ?, 'T11CUST', 'T11VISA', 'GBP', 120.50, 'TX-991', '2026-12-14', 1)", Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.paymentreceipt where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.paymenttypecurrency where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.fcurrency where opco_code = ?", Opco)
    End Sub

    <Fact>
    Public Sub Receipt_IsPaidIntoThePaymentTypesLedgerCodeAndItsReferenceGoesBackToTheCrm()
        ' Currency 1 is the second entry, GBP. The first entry is empty.
        WriteFile("system", "{'Currencies': [{}, {'scSymbol': 'GBP'}]}")
        WriteFile("customers", "[{'acCode': 'T11CUST', 'acCompany': 'Customer Ltd'}]")
        WriteFile("generalledger", "[{'glCode': 1200, 'glName': 'Card receipts', 'glType': 1}]")
        ' The transactions file starts empty, so the receipt is the only transaction and gets the
        ' first SRC number, SRC0000001.
        WriteFile("transactions", "[]")
        ' A return value of 1 is what the test takes as a successful receipt for payment 91101.
        Assert.Equal(1, New ReceiptFactory(_app, Opco, Nothing).CreateReceipt(91101))

        Dim receipt = Newtonsoft.Json.Linq.JArray.Parse(IO.File.ReadAllText(IO.Path.Combine(DataDirectory, "transactions.json"))).Single()
        Assert.Equal("SRC0000001", CStr(receipt("thOurRef")))
        Assert.Equal("T11CUST", CStr(receipt("thAcCode")))
        ' The card transaction date is written as an eight-digit yyyyMMdd string.
        Assert.Equal("20261214", CStr(receipt("thTransDate")))
        Dim payLine = receipt("Lines").Single()("tlAsPayLine")
        Assert.Equal(120.5, CDbl(payLine("plAmount")))
        Assert.Equal(1200, CInt(payLine("plGLCode")))
        Assert.Equal("TX-991", CStr(payLine("plChequeNo")))
        Using reader = _manager.ExecuteReader("select receiptref, status from dba.paymentreceipt where paymentid = 91101")
            Assert.True(reader.Read())
            Assert.Equal("SRC0000001", reader.GetString(0))
            ' Status moves from the seeded 1 to 2 once the receipt reference is stored.
            Assert.Equal(2, CInt(reader.GetValue(1)))
        End Using
    End Sub
End Class
