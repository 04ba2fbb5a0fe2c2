' Imports one payment receipt from the OData service into the Access payments database.
' CreateReceipt loads the receipt, looks up its foreign currency and the matching payment-type
' currency to choose a bank analysis code, checks that code in Access, inserts one row into
' SL_TRN_TEMP, runs aa_process_sl_trn_temp_s on that row, and then patches the receipt's Status to
' 2. The operating company passed to the constructor scopes every OData filter and every Access
' connection. It returns 1 when imported and -1 when the configuration says to skip the receipt,
' and it throws ArgumentException or ApplicationException for missing data or failed Access calls.
Imports WeldaVan.Integration.AccessDimensions.Models

Public Class ReceiptFactory
	Inherits AbstractFactory

#Region " Constants "

	''' <summary>
	''' Log section under which this class writes Access failures.
	''' </summary>
	Private Const LOG_SECTION As String = "accesspaymentreceipt"

#End Region

	Private Property OperatingCompany() As String
	Private Property ScheduleItem() As ScheduleItem

#Region " Constructors "

	Public Sub New(ByVal appObject As WeldaVan.App, ByVal operatingCompany As String, ByVal scheduleItem As ScheduleItem)
		MyBase.New(appObject)
		Me.OperatingCompany = operatingCompany
		Me.ScheduleItem = scheduleItem
	End Sub

#End Region

#Region " Helper Functions "

	''' <summary>
	''' Throws instead of returning Nothing, so CreateReceipt can read the receipt without a null
	''' check.
	''' </summary>
	Private Function GetPaymentReceipt(paymentId As Integer) As Models.PaymentReceipt
           Dim receipt = AppObject.ODataHelper.GetRequest(Of Models.PaymentReceipt)("PaymentReceipts", paymentId, "").Value.FirstOrDefault()
           If receipt Is Nothing Then
               Throw New ArgumentException(String.Format("The payment receipt {0} could Not be loaded.", paymentId))
           End If

		Return receipt
	End Function

	Private Function GetPaymentTypeCurrency(typecode As String, currencyCode As String) As Models.PaymentTypeCurrency
		' Each filter value goes through SanitizeODataValue before being placed in the query
		' string, and the first match of type, operating company and currency is used; no match
		' throws ArgumentException.
		Dim path As String = String.Format("PaymentTypeCurrencies?$filter=TypeCode eq {0} AND OperatingCompanyCode eq {1} AND CurrencyCode eq {2}", AppObject.ODataHelper.SanitizeODataValue(typecode, True, False), AppObject.ODataHelper.SanitizeODataValue(OperatingCompany, True, False), AppObject.ODataHelper.SanitizeODataValue(currencyCode, True, False))
		Dim typeCurrency = AppObject.ODataHelper.GetRequest(Of Models.PaymentTypeCurrency)(path).Value.FirstOrDefault()

		If typeCurrency Is Nothing Then
			Throw New ArgumentException(String.Format("The payment type currency for type: {0} and currency: {1} cound not be loaded.", typecode, currencyCode))
		End If

		Return typeCurrency
	End Function

	Private Function GetPaymentIsoCurrency(isoCode As String) As Models.ForeignCurrency
		' May return Nothing; CreateReceipt then falls back to an empty currency code.
		Dim path As String = String.Format("ForeignCurrencies?$filter=IsoCode eq {0} AND OperatingCompanyCode eq {1}", AppObject.ODataHelper.SanitizeODataValue(isoCode, True, False), AppObject.ODataHelper.SanitizeODataValue(OperatingCompany, True, False))
           Return AppObject.ODataHelper.GetRequest(Of Models.ForeignCurrency)(path).Value.FirstOrDefault()
	End Function

       Public Function DoesAccessBankExist(ByVal bank As String) As Boolean
           Try
               Using cm = AppObject.GetConnectionFactory().GetConnectionManager(OperatingCompany, Database.ConnectionModule.Payments)
                   ' The count is read as a string and parsed, and an unparseable result counts as
                   ' the bank not existing; a database error is reported and replaced by an
                   ' ApplicationException that names the bank.
                   Dim result As String = CStr(cm.ExecuteScalar("SELECT COUNT(*) from dbo.SL_ANALYSIS where SATYPE_S_B_D = 'B' and SACODE = ?", bank))
                   Dim count As Integer
                   If Integer.TryParse(result, count) Then Return count > 0 Else Return False
               End Using
           Catch ex As Exception
               OnError(Me, ex)
               Throw New ApplicationException(String.Format("Failed to validate if payment bank {0} exists in Access.", bank))
           End Try
       End Function

       Public Function GetAccessCurrencyCode(isoCode As String) As String
           Try
               Using cm = AppObject.GetConnectionFactory().GetConnectionManager(OperatingCompany, Database.ConnectionModule.Payments)
                   ' Maps the ISO code to Access's own currency symbol; an error is logged under
                   ' LOG_SECTION and replaced by a generic ApplicationException.
                   Return CStr(cm.ExecuteScalar("SELECT [CURREC_SYMBOL] FROM dbo.[SYS_CURRENCY_REC] WHERE [CURREC_ISO_CODE] = ?", isoCode))
               End Using
           Catch ex As Exception
               AppObject.GetLogger().WriteLine(ex.ToString(), LOG_SECTION)
               Throw New ApplicationException("Failed to get currency code from Access.")
           End Try
       End Function

       Public Function GetAccessUser() As String
           'Determine Logged In User from Access Connection
           Using cm = AppObject.GetConnectionFactory().GetConnectionManager(OperatingCompany, Database.ConnectionModule.Payments)
               ' The user is taken from the UID part of the connection string, so
               ' "Server=s;UID=clerk;PWD=p" gives "clerk"; First throws when there is no UID part,
               ' and only the text between the first and second equals sign is returned.
               Dim connParams() = cm.GetConnectionString().Split(";"c)
               Return connParams.Where(Function(x) x.StartsWith("UID=", StringComparison.OrdinalIgnoreCase)).First().Split("="c)(1)
           End Using
       End Function
       Public Function InsertPaymentReceiptData(paymentId As String, userId As String, sledgerId As String, receiptRef As String,
                                                 transactionDesc As String, paymentValue As Decimal, lineDetail As String, transDate As Date,
                                                 bank As String, currency As String) As Integer

           ' Ten placeholders are bound by position to the ten parameters in their order, from
           ' paymentId through currency; the detail line number, status, transaction type, batch
           ' reference, archive flag and empty subledger and note are fixed.
           Dim sql As String = "
insert into dbo.SL_TRN_TEMP(
	SL_TRAN_ID, 
	SL_DETAIL_LINE_NO, 
	SL_STATUS_TEMP, 
	SL_USER_ID, 
	SL_TRANSACTION_TYPE, 
	SL_CUSTOMER_CODE, 
	SL_SUBLEDGER_CODE,
	SL_TRAN_REFERENCE,
	SL_BATCH_REFERENCE,
	SL_TRAN_DESCRIPTION,
	SL_DETAIL_HOME_VALUE,
	SL_DETAIL_DESCRIPTION,
	SL_ARCHIVE_FLAG,
	SL_NOTE, 
	SL_TRAN_DATE,
	SL_DETAIL_ANALYSIS_CODE,
	SL_CURRENCYCODE
) 
VALUES ( ?, 1, 0, ?, 'PAY', ?, '', ?, 'MIBELOR', ?, ?, ?, 0, '', ?, ?, ? )"

           Try
               Using cm = AppObject.GetConnectionFactory().GetConnectionManager(OperatingCompany, Database.ConnectionModule.Payments)
                   ' Returns the count that ExecuteNonQuery reports; failures are logged and
                   ' rethrown as a generic ApplicationException.
                   Return cm.ExecuteNonQuery(sql, paymentId, userId, sledgerId, receiptRef, transactionDesc, paymentValue, lineDetail, transDate, bank, currency)
               End Using
           Catch ex As Exception
               AppObject.GetLogger().WriteLine(ex.ToString(), LOG_SECTION)
               Throw New ApplicationException("Failed to insert payment data into Access.")
           End Try
       End Function

#End Region

#Region " Factory Calls "

       Public Function CreateReceipt(paymentId As Integer) As Integer
           Dim payment = GetPaymentReceipt(paymentId)

           ' A receipt without a payment type is rejected before any lookup.
           If payment.TypeId Is Nothing OrElse payment.TypeId = "" Then Throw New ApplicationException("A payment type has Not been set for this receipt. Please review the currency admin tables for processing credit card transactions.")

           Dim foreignCurrency = GetPaymentIsoCurrency(payment.IsoCurrency)

           ' A missing ISO currency gives an empty code, which GetPaymentTypeCurrency then has to
           ' match or it throws.
           Dim currencyCode = If(foreignCurrency IsNot Nothing, foreignCurrency.CurrencyCode, "")
           Dim paymentTypeCurrency = GetPaymentTypeCurrency(payment.TypeId, currencyCode)

           'If analysis code is NULL then throw an exception
           If paymentTypeCurrency.GeneralLedgerCode Is Nothing OrElse paymentTypeCurrency.GeneralLedgerCode = "" Then Throw New ApplicationException("A payment type currency has Not been set for this payment and currency combination. Please review the currency admin tables for processing credit card transactions.")

           ' Empty codes have already thrown just above, so the whitespace branch only catches
           ' codes such as "  ", which return -1 without touching Access.
           Dim bank As String = paymentTypeCurrency.GeneralLedgerCode
           'Use the default analysis bank code from the currency admin table
           If String.IsNullOrWhiteSpace(bank) Then
               AppObject.GetLogger().WriteLine("An analysis code has not been configured for this payment type and currency.", LOG_SECTION)
               Return -1
           ElseIf UCase(bank) = "DO NOT PROCESS" Then
               ' UCase makes the comparison case-insensitive, so "Do Not Process" also returns -1
               ' with nothing written.
               AppObject.GetLogger().WriteLine("This payment type and currency is configured as DO NOT PROCESS.", LOG_SECTION)
               Return -1
           Else
               'Use the bank code passed in from the CRM if it is not the default bank code
               'This is sourced from either the sales order or sales invoice body fields
               If payment.GeneralLedgerCode IsNot Nothing AndAlso payment.GeneralLedgerCode <> ""
                   ' The receipt's own code overrides the configured one, but the configured code
                   ' still has to be set and not marked DO NOT PROCESS for execution to reach this
                   ' line.
                   bank = payment.GeneralLedgerCode
               End If

               'Validate if the bank analysis code exists in Access before attempting to insert the data into Access
               If (Not DoesAccessBankExist(bank)) Then
                   ' The check runs on the final code, after any override from the receipt.
                   Throw New ApplicationException(String.Format("The analysis code {0} either does not exist or has not been configured as a bank.", bank))
               End If

               ' The same user is written into the temp row and passed to the processing
               ' procedure.
               Dim rec_user_id As String = GetAccessUser()
               Dim rec_line_description As String = ""

               ' Receipts tied to a quote show the quote id. Otherwise the payment id is shown,
               ' for example "MIBELOR Payment#42".
               If payment.QuoteId IsNot Nothing Then
                   rec_line_description = String.Format("MIBELOR Order#{0}", payment.QuoteId.Value)
               Else
                   rec_line_description = String.Format("MIBELOR Payment#{0}", payment.PaymentId)
               End If

               'Insert the payment data into the Access Temp table
               InsertPaymentReceiptData(payment.PaymentId.Value, rec_user_id, payment.SalesLedgerId.Trim, If(payment.ReceiptTransactionReference, ""), rec_line_description, payment.Value.Value, payment.CardTransactionRef, If(payment.CardTransactionDate, Today), bank, GetAccessCurrencyCode(payment.IsoCurrency))

               'Process the payment receipt
               Try
                   ' The procedure receives the user and the payment id as a string, the same
                   ' values written into SL_USER_ID and SL_TRAN_ID, with process status 2.
                   Using cm = AppObject.GetConnectionFactory().GetConnectionManager(OperatingCompany, Database.ConnectionModule.Payments)
                       cm.ExecuteNonQuery("exec dbo.aa_process_sl_trn_temp_s @Ps_user_id=?,@ps_trn_temp_id=?,@ps_proccess_status=2;", rec_user_id, payment.PaymentId.ToString())
                   End Using
               Catch ex As Exception
                   ' The row inserted above is not removed here, and the receipt's status stays
                   ' unchanged because the patch below is never reached.
                   OnError(Me, ex)
                   Throw New ApplicationException("Failed process receipt into Access.")
               End Try

               'Set the receipt to Processed if it is sucessfully imported
               Dim paymentReceipt As Models.PaymentReceipt = New Models.PaymentReceipt With
               {
                   .PaymentId = paymentId
               }

               ' Status 2 is patched only after the procedure returned without an exception, on a
               ' fresh object that carries just the PaymentId and Status.
               paymentReceipt.Status = 2
               AppObject.ODataHelper.PatchRequest(Of Models.PaymentReceipt)("PaymentReceipts", paymentReceipt.PaymentId, paymentReceipt)
               Return 1
           End If
       End Function

#End Region

       ''' <summary>
       ''' Returns Nothing as this factory's internal object.
       ''' </summary>
       Protected Overrides Function GetNewInternalObject() As Object
		Return Nothing
	End Function

End Class
