Imports WeldaVan.Database

''' <summary>
''' 018's ledger imports from the Opera stand-in: sales ledgers (with their VAT rates and countries) and purchase
''' ledgers, each inserted and then updated; each gets its xtra rows.
''' </summary>
Public Class LedgerTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ' The connection and module rows must exist before any import item runs, and their inserts
        ' use on conflict do nothing, so repeating them for each test is harmless.
        EnsureOperaConnection(_manager)
        Cleanup()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    ''' <summary>
    ''' Source rows are removed by their test prefix and CRM rows by company. dba.vatrate names the
    ''' company column opco_code where the other tables use opco, so it needs its own delete.
    ''' </summary>
    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from opera.sname where sn_account like 'O9%'")
        _manager.ExecuteNonQuery("delete from opera.pname where pn_account like 'O9%'")
        ' VAT codes carry no O9 prefix; the tests use codes starting with 9, such as 91.
        _manager.ExecuteNonQuery("delete from opera.ztax where tx_code like '9%'")
        _manager.ExecuteNonQuery("delete from opera.vcntry where vt_country like 'O9%'")
        For Each table As String In {"sledger", "sledger_xtra", "pledger", "pledger_xtra", "vatcountry"}
            _manager.ExecuteNonQuery("delete from dba." & table & " where opco = ?", Opco)
        Next
        _manager.ExecuteNonQuery("delete from dba.vatrate where opco_code = ?", Opco)
    End Sub

    <Fact>
    Public Sub SalesLedgers_InsertThenUpdate()
        _manager.ExecuteNonQuery("insert into opera.sname (sn_account, sn_name, sn_addr1, sn_pstcode, sn_crlim, sn_currbal, sn_stop) values ('O9S1', 'Acme', '1 High St', 'AB1 2CD', 5000, 120.5, false), ('O9S2', 'Brown', null, null, 0, 0, true)")
        ' The joined errors are passed as the assertion message, so a failure shows what the
        ' import reported.
        Dim errors As List(Of String) = RunItem(New Opera.OperaSalesLedger(_app, New Opera.OperaIntegrationExtension(_app)), ConnectionModule.SalesLedger)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        _manager.ExecuteNonQuery("update opera.sname set sn_name = 'Acme Ltd', sn_currbal = 99 where sn_account = 'O9S1'")
        ' The second run must update O9S1 in place, because the final check expects exactly two
        ' sledger rows.
        errors = RunItem(New Opera.OperaSalesLedger(_app, New Opera.OperaIntegrationExtension(_app)), ConnectionModule.SalesLedger)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' Money is expected at 100 times the Opera value (5000 becomes 500000, 99 becomes 9900)
        ' and booleans as 0 or 1. O9S2's null address and postcode become empty strings, which
        ' leaves three spaces after Brown.
        Assert.Equal({"O9S1 Acme Ltd 1 High St AB1 2CD 500000 9900 0 0", "O9S2 Brown   0 0 1 0"}, Rows(_manager, "select sledgerid, name, coalesce(address1, ''), coalesce(postcode, ''), creditlimit, balance, onstop, closed from dba.sledger where opco = ? order by sledgerid"))
        ' Two xtra rows after two runs means one per account, not one per run.
        Assert.Equal(2, Rows(_manager, "select sledgerid from dba.sledger_xtra where opco = ?").Count)
    End Sub

    <Fact>
    Public Sub VatRates_InsertThenUpdateEachCountryAndTransactionType()
        _manager.ExecuteNonQuery("insert into opera.ztax (tx_code, tx_ctrytyp, tx_trantyp, tx_desc, tx_rate1) values ('91', 'H', 'S', 'Standard', 17.5), ('91', 'E', 'S', 'EC standard', 0)")
        Dim errors As List(Of String) = RunItem(New Opera.OperaVATRate(_app), ConnectionModule.SalesLedger)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        _manager.ExecuteNonQuery("update opera.ztax set tx_rate1 = 20 where tx_code = '91' and tx_ctrytyp = 'H'")
        errors = RunItem(New Opera.OperaVATRate(_app), ConnectionModule.SalesLedger)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' Ordering by countrytype puts E before H. The H row shows the updated rate as 20, so
        ' rates are not scaled the way ledger money is.
        Assert.Equal({"91 E S EC standard 0", "91 H S Standard 20"}, Rows(_manager, "select taxcode, countrytype, transactiontype, description, rate from dba.vatrate where opco_code = ? order by countrytype"))
    End Sub

    <Fact>
    Public Sub VatCountries_InsertThenUpdate()
        _manager.ExecuteNonQuery("insert into opera.vcntry (vt_country, vt_desc, vt_home, vt_member, vt_vatregd) values ('O9H', 'Homeland', true, true, true), ('O9F', 'Faraway', false, false, false)")
        Dim errors As List(Of String) = RunItem(New Opera.OperaVATCountry(_app), ConnectionModule.SalesLedger)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        _manager.ExecuteNonQuery("update opera.vcntry set vt_member = true where vt_country = 'O9F'")
        errors = RunItem(New Opera.OperaVATCountry(_app), ConnectionModule.SalesLedger)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' The last three columns are vathome, ecmember and vatregistered as 0 or 1. O9F's ecmember
        ' moved to 1 after the update, and O9H stays 1 1 1.
        Assert.Equal({"O9F Faraway 0 1 0", "O9H Homeland 1 1 1"}, Rows(_manager, "select countrycode, country, vathome, ecmember, vatregistered from dba.vatcountry where opco = ? order by countrycode"))
    End Sub

    <Fact>
    Public Sub PurchaseLedgers_InsertThenUpdate()
        _manager.ExecuteNonQuery("insert into opera.pname (pn_account, pn_name, pn_teleno, pn_currbal) values ('O9P1', 'Supplies Ltd', '0100', 40), ('O9P2', 'Parts plc', null, 0)")
        Dim errors As List(Of String) = RunItem(New Opera.OperaPurchaseLedgers(_app), ConnectionModule.PurchaseLedger)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        _manager.ExecuteNonQuery("update opera.pname set pn_teleno = '0200' where pn_account = 'O9P1'")
        errors = RunItem(New Opera.OperaPurchaseLedgers(_app), ConnectionModule.PurchaseLedger)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' O9P2's null telephone shows as an empty string, which leaves two spaces. O9P1's balance
        ' of 40 is expected as 4000.
        Assert.Equal({"O9P1 Supplies Ltd 0200 4000 0", "O9P2 Parts plc  0 0"}, Rows(_manager, "select pledgerid, name, coalesce(telephone, ''), balance, closed from dba.pledger where opco = ? order by pledgerid"))
        Assert.Equal(2, Rows(_manager, "select pledgerid from dba.pledger_xtra where opco = ?").Count)
    End Sub
End Class
