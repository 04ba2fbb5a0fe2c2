' Checks the sales and purchase ledger detail reports of an Exchequer company. Each test writes
' system, account and transaction JSON files, opens the detail object for one account and compares
' the report's first row with figures summed from those transactions. Balance and committed
' include VAT on the sales side, and credit available is the limit less both. The period and year
' sales figures are net of VAT and are split by the current year and period in the system file.
Imports WeldaVan.Database

''' <summary>
''' The CRM's sales ledger detail screen of an Exchequer company reads the account live from the toolkit: its
''' details, balance, orders committed, credit available and sales of this period, this year and last year.
''' </summary>
<Collection("Exchequer company")>
Public Class LedgerDetailTests
    Private ReadOnly _app As App = TestApp.Create()

    Public Sub New()
        ODataApi.EnsureStarted()
        EnsureCompany(_app.GetConnectionFactory().GetConnectionManager())
    End Sub

    <Fact>
    Public Sub SalesLedgerDetail_ShowsTheAccountsBalancesAndSalesFromTheToolkit()
        ' Current year 2026 and period 6 decide which transactions count as this period, this year
        ' and last year.
        WriteFile("system", "{'ssCurrentYear': 2026, 'ssCurrentPeriod': 6, 'VATRates': [{'svCode': 'S', 'svRate': 0.2}]}")
        WriteFile("customers", "[{'acCode': 'ACME01', 'acCompany': 'Acme Ltd', 'acCreditLimit': 5000, 'acAddress': {'Lines': ['', '1 High St', '', 'Leeds', '', 'LS1 1AA']}}]")
        ' Last year's invoice (paid in part this year), this year's invoice, a credit in this period, an open order.
        WriteFile("transactions", "[" &
            "{'thOurRef': 'SIN0000001', 'thDocType': 0, 'thAcCode': 'ACME01', 'thTransDate': '20251110', 'Lines': [{'tlQty': 1, 'tlNetValue': 1000, 'tlVATAmount': 200}]}," &
            "{'thOurRef': 'SRC0000001', 'thDocType': 1, 'thAcCode': 'ACME01', 'thTransDate': '20260115', 'Lines': [{'tlQty': 1, 'tlNetValue': 700}]}," &
            "{'thOurRef': 'SIN0000002', 'thDocType': 0, 'thAcCode': 'ACME01', 'thTransDate': '20260320', 'Lines': [{'tlQty': 2, 'tlNetValue': 250, 'tlVATAmount': 100}]}," &
            "{'thOurRef': 'SCR0000001', 'thDocType': 2, 'thAcCode': 'ACME01', 'thTransDate': '20260602', 'Lines': [{'tlQty': 1, 'tlNetValue': 100, 'tlVATAmount': 20}]}," &
            "{'thOurRef': 'SOR0000001', 'thDocType': 8, 'thAcCode': 'ACME01', 'thTransDate': '20260605', 'Lines': [{'tlQty': 3, 'tlNetValue': 100}]}]")
        Dim detail As New SalesLedgerDetail()
        detail.Initialise("X", True)
        ' The object id is the prefix passed to Initialise followed by the account code.
        detail.SetObjectId("XACME01")
        Dim report = detail.GetDetailReport()
        Assert.Equal("Acme Ltd", report.GetItem(1, "company"))
        ' Address line index n of acAddress comes out as addrn, so Lines(3), Leeds, is addr3.
        Assert.Equal("Leeds", report.GetItem(1, "addr3"))
        ' 1200 + 600 - 120 invoiced less 700 received; 300 on order; 5000 - 980 - 300 available.
        Assert.Equal("980", report.GetItem(1, "balance"))
        ' The open order counts as quantity times net value: 3 × 100 = 300.
        Assert.Equal("300", report.GetItem(1, "committed"))
        Assert.Equal("3720", report.GetItem(1, "creditavailable"))
        ' Only the June credit, 100 net of VAT, is expected in period 6, so this period is -100.
        Assert.Equal("-100", report.GetItem(1, "thisperiod"))
        ' This year's sales net of VAT are the invoice's 2 × 250 = 500 less the 100 credit. The
        ' 700 receipt does not count.
        Assert.Equal("400", report.GetItem(1, "thisytd"))
        ' Last year's invoice counts at its net 1000, without its 200 VAT.
        Assert.Equal("1000", report.GetItem(1, "lastytd"))
    End Sub

    <Fact>
    Public Sub PurchaseLedgerDetail_ShowsWhatIsOwedToTheSupplierFromTheToolkit()
        WriteFile("system", "{'ssCurrentYear': 2026, 'ssCurrentPeriod': 6}")
        WriteFile("suppliers", "[{'acCode': 'PARTS1', 'acCompany': 'Parts Ltd', 'acCreditLimit': 2000}]")
        ' An invoice less a payment owed; an order placed.
        WriteFile("transactions", "[" &
            "{'thOurRef': 'PIN0000001', 'thDocType': 10, 'thAcCode': 'PARTS1', 'thTransDate': '20260410', 'Lines': [{'tlQty': 1, 'tlNetValue': 500, 'tlVATAmount': 100}]}," &
            "{'thOurRef': 'PPY0000001', 'thDocType': 11, 'thAcCode': 'PARTS1', 'thTransDate': '20260501', 'Lines': [{'tlQty': 1, 'tlNetValue': 200}]}," &
            "{'thOurRef': 'POR0000001', 'thDocType': 18, 'thAcCode': 'PARTS1', 'thTransDate': '20260602', 'Lines': [{'tlQty': 4, 'tlNetValue': 25}]}]")
        Dim detail As New PurchaseLedgerDetail()
        detail.Initialise("X", True)
        detail.SetObjectId("XPARTS1")
        Dim report = detail.GetDetailReport()
        Assert.Equal("Parts Ltd", report.GetItem(1, "company"))
        ' The invoice's 500 + 100 VAT less the 200 payment leaves 400.
        Assert.Equal("400", report.GetItem(1, "balance"))
        ' The order line is 4 × 25 = 100.
        Assert.Equal("100", report.GetItem(1, "committed"))
        ' 2000 - 400 - 100 available.
        Assert.Equal("1500", report.GetItem(1, "creditavailable"))
    End Sub
End Class
