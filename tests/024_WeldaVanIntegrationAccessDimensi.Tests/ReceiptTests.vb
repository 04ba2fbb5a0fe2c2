' Tests posting a CRM card receipt into the Access sales ledger through ReceiptFactory, reusing
' the data system and company that PushTests registers. The constructor seeds a customer with a
' balance of 500, a bank and a sales analysis code, a currency matched by ISO code GBP on both
' sides, a payment type mapped to the bank code, and two pending receipts. The test posts the
' first receipt and checks the transaction, the balance, the emptied staging table and the
' receipt's status. It then posts the second receipt, whose sales code must be refused with
' nothing written.
Imports WeldaVan.Database

''' <summary>
''' 024's card receipt: a CRM payment receipt (OData PaymentReceipts) staged in Access Dimensions' sl_trn_temp and
''' posted by aa_process_sl_trn_temp_s into the account's transactions, the receipt then marked processed.
''' </summary>
Public Class ReceiptTests
    Implements IDisposable

    ''' <summary>
    ''' Taken from PushTests so that the module connections EnsureAccessConnection registers for
    ''' that company apply here.
    ''' </summary>
    Private Const Opco As String = PushTests.Opco
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        PushTests.EnsureAccessConnection(_app)
        Cleanup()
        ' A balance of 500 so that posting 120.50 can be checked as 379.5.
        _manager.ExecuteNonQuery("insert into dbo.sl_accounts (cucode, cuname, cu_balance) values ('T24C01', 'Receipt customer', 500)")
        ' satype_s_b_d B marks T24BANK as a bank code and S marks T24SALE as a sales code; the
        ' refusal below turns on this.
        _manager.ExecuteNonQuery("insert into dbo.sl_analysis (sacode, sadescription, satype_s_b_d) values ('T24BANK', 'Bank', 'B'), ('T24SALE', 'Sales', 'S')")
        ' The Access currency T24L and the CRM currency T24G both carry ISO code GBP, and the
        ' posted transaction is expected to show T24L.
        _manager.ExecuteNonQuery("insert into dbo.sys_currency_rec (currec_symbol, currec_iso_code, currec_name, currec_decimals) values ('T24L', 'GBP', 'Sterling', 2)")
        _manager.ExecuteNonQuery("insert into dba.fcurrency (opco_code, fcurrcode, fcurrdesc, fcurrdec, isocode) values (?, 'T24G', 'Sterling', 2, 'GBP')", Opco)
        ' Maps payment type T24VISA in currency T24G to bank code T24BANK. Receipt 92401 has no
        ' glcode of its own and is expected to post with this code.
        _manager.ExecuteNonQuery("insert into dba.paymenttypecurrency (typecode, opco_code, fcurrcode, glcode) values ('T24VISA', ?, 'T24G', 'T24BANK')", Opco)
        ' Both receipts start at status 0. 92401 is linked to quote 92401 with no glcode; 92402
        ' has no quote and names the sales code T24SALE.
        _manager.ExecuteNonQuery("insert into dba.paymentreceipt (paymentid, opco_code, sledgerid, quoteno, typeid, isocurrency, value, glcode, receiptref, cardtransref, cardtransdate, status) values " &
                                 "(92401, ?, 'T24C01', 92401, 'T24VISA', 'GBP', 120.50, null, 'R1', 'CARD-1', '2026-12-01', 0), (92402, ?, 'T24C01', null, 'T24VISA', 'GBP', 10, 'T24SALE', 'R2', 'CARD-2', '2026-12-01', 0)", Opco, Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from dbo.sl_transactions where st_copycust like 'T24%'")
        _manager.ExecuteNonQuery("delete from dbo.sl_trn_temp where sl_customer_code like 'T24%'")
        _manager.ExecuteNonQuery("delete from dbo.sl_accounts where cucode like 'T24%'")
        _manager.ExecuteNonQuery("delete from dbo.sl_analysis where sacode like 'T24%'")
        _manager.ExecuteNonQuery("delete from dbo.sys_currency_rec where currec_symbol = 'T24L'")
        _manager.ExecuteNonQuery("delete from dba.fcurrency where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.paymenttypecurrency where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.paymentreceipt where opco_code = ?", Opco)
    End Sub

    <Fact>
    Public Sub CardReceipt_IsPostedToTheAccountAndMarkedProcessedAndANonBankCodeIsRefused()
        ' The factory is built directly for the company, with Nothing as its third argument.
        Dim factory As New AccessDimensions.ReceiptFactory(_app, Opco, Nothing)
        Assert.Equal(1, factory.CreateReceipt(92401))
        Using reader = _manager.ExecuteReader("select st_trantype, st_header_ref, st_description, st_gross, st_bank_code, st_currencycode, st_user from dbo.sl_transactions where st_copycust = 'T24C01'")
            Assert.True(reader.Read())
            ' The gross is formatted with "0.##", so 120.50 reads as 120.5; every other column is
            ' read as a string.
            Assert.Equal("PAY R1 MIBELOR Order#92401 120.5 T24BANK T24L dba", String.Join(" ", Enumerable.Range(0, 7).Select(Function(i) If(i = 3, CDec(reader.GetValue(i)).ToString("0.##"), reader.GetString(i)))))
            ' Exactly one transaction is posted for the receipt.
            Assert.False(reader.Read())
        End Using
        ' The posting reduces the account balance by the gross: 500 − 120.50 = 379.5.
        Assert.Equal(379.5D, CDec(_manager.ExecuteScalar("select cu_balance from dbo.sl_accounts where cucode = 'T24C01'")))
        ' The staging row in sl_trn_temp is consumed by the processing procedure.
        Assert.Equal(0, CInt(_manager.ExecuteScalar("select count(*) from dbo.sl_trn_temp where sl_customer_code = 'T24C01'")))
        ' Status 2 is what marks the receipt processed.
        Assert.Equal(2, CInt(_manager.ExecuteScalar("select status from dba.paymentreceipt where paymentid = 92401")))

        ' The receipt's own bank code must be a bank analysis code in Access: nothing is staged or posted.
        Dim refused = Assert.Throws(Of ApplicationException)(Sub() factory.CreateReceipt(92402))
        Assert.Contains("T24SALE either does not exist or has not been configured as a bank", refused.Message)
        ' Still only the first receipt's transaction, and the second receipt keeps status 0.
        Assert.Equal(1, CInt(_manager.ExecuteScalar("select count(*) from dbo.sl_transactions where st_copycust = 'T24C01'")))
        Assert.Equal(0, CInt(_manager.ExecuteScalar("select status from dba.paymentreceipt where paymentid = 92402")))
    End Sub
End Class
