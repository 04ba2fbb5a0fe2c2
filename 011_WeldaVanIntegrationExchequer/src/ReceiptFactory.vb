Public Class ReceiptFactory
    Inherits BaseObject

    '/--------------------------------------------------------------------------------------------------
    '/---Member Variables---------------------------------------------------------------------------
    Private Const LOG_SECTION As String = "exchequerpaymentreceipt"

    '************************************************************************************************************************************************
    '*** Section: Constructors and Destructors
    '************************************************************************************************************************************************
    Sub New(ByVal appObject As WeldaVan.App, ByVal operatingCompany As String, ByVal scheduleItem As ScheduleItem)
        MyBase.New(appObject)
        Me.OperatingCompany = operatingCompany
        Me.ScheduleItem = scheduleItem

    End Sub

    '*******************************************************************************************************************************************
    '*** Section: Object Properties Declarations
    '*******************************************************************************************************************************************
    Private Property OperatingCompany As String
    Private Property ScheduleItem As ScheduleItem

    '*******************************************************************************************************************************************
    '*** Section: My Methods
    '*******************************************************************************************************************************************
    ''' <summary>
    ''' Reads an option from the system options table, with the company specific setting taking priority over the general setting
    ''' </summary>
    ''' <param name="optionName">The option name</param>
    ''' <returns>The value of the setting, or an empty string if not found</returns>
    ''' <remarks></remarks>
    Private Function GetSystemOption(ByVal optionName As String) As String
        ' An option missing from both the company and general settings comes back as an empty
        ' string.
        Return AppObject.ODataHelper.GetSystemOption(optionName, OperatingCompany, "")
    End Function
    Private Function GetPaymentReceipt(ByVal paymentId As Integer) As Models.PaymentReceipt
        ' When several rows come back, the first one is used, and no row at all throws.
        Dim paymentReceipt As Models.PaymentReceipt = AppObject.ODataHelper.GetRequest(Of Models.PaymentReceipt)("PaymentReceipts", paymentId, "").Value.FirstOrDefault
        If paymentReceipt Is Nothing Then
            Throw New ArgumentException($"The payment receipt {paymentId} could Not be loaded.")
        End If
        Return paymentReceipt
    End Function
    ''' <summary>
    ''' Fills blank cost centre and department codes from four sources in order: the values
    ''' passed in, the product record, the customer record, then the system options. A non-blank
    ''' value is never overwritten. It throws if a product code is given but not found, or if
    ''' the sales ledger id is blank or not found. Whenever it returns, it returns 1, even if
    ''' both codes are still empty.
    ''' </summary>
    Private Function GetCostCentreAndDepartment(ByVal toolkit As Enterprise04.IToolkit3,
                ByVal ai_quoteno As Integer, ByVal as_sledgerid As String, ByVal as_prodref As String,
                ByRef as_costcentre As String, ByRef as_department As String)
        ' Turning Nothing or whitespace into "" keeps the later > "" tests and the
        ' IsNullOrWhiteSpace tests in agreement.
        If String.IsNullOrWhiteSpace(as_costcentre) Then as_costcentre = ""
        If String.IsNullOrWhiteSpace(as_department) Then as_department = ""

        If Not String.IsNullOrWhiteSpace(as_prodref) Then
            'Loaded product based on product code
            With CType(toolkit.Stock, Enterprise04.IStock7)
                .Index = Enterprise04.TStockIndex.stIdxCode
                ' GetGreaterThanOrEqual positions on the first code at or after the key, so
                ' the trimmed-code comparison is what makes this an exact match rather than
                ' the next code along.
                If (.GetGreaterThanOrEqual(.BuildCodeIndex(as_prodref)) = 0) And (Trim(.stCode) = as_prodref) Then
                    'If we can't find values on the transactions line item, set them to the product line values //
                    If String.IsNullOrWhiteSpace(as_costcentre) And Not String.IsNullOrWhiteSpace(.stCostCentre) Then
                        as_costcentre = Trim(.stCostCentre)
                    End If
                    If String.IsNullOrWhiteSpace(as_department) And Not String.IsNullOrWhiteSpace(.stDepartment) Then
                        as_department = Trim(.stDepartment)
                    End If
                Else
                    Throw New ApplicationException("Product " & as_prodref & " doesn't exist in Exchequer.")
                End If
            End With
        End If
        ' When the passed values or the product already give both codes, it returns here, so
        ' the customer record is never checked and a missing customer does not throw.
        If as_costcentre > "" And as_department > "" Then
            Return 1
        End If

        'This quote belongs to a customer record so check for centre/dept code
        If Not String.IsNullOrWhiteSpace(as_sledgerid) Then
            With CType(toolkit.Customer, Enterprise04.IAccount10)
                .Index = Enterprise04.TAccountIndex.acIdxCode
                If (.GetGreaterThanOrEqual(.BuildCodeIndex(as_sledgerid)) = 0) And (Trim(.acCode) = as_sledgerid) Then
                    'If we can't find values on the transactions line item, set them to the customer record line values //
                    If String.IsNullOrWhiteSpace(as_costcentre) And Not String.IsNullOrWhiteSpace(.acCostCentre) Then
                        as_costcentre = Trim(.acCostCentre)
                    End If
                    If String.IsNullOrWhiteSpace(as_department) And Not String.IsNullOrWhiteSpace(.acDepartment) Then
                        as_department = Trim(.acDepartment)
                    End If
                Else
                    Throw New ApplicationException("The sales ledger " & as_sledgerid & " doesn't exist in Exchequer.")
                End If
            End With
        Else
            'cannot have quote in an opportunity that is not assigned to a customer record
            Throw New ApplicationException(" No sales ledger found when checking cost centre and department codes")
        End If
        'Check centre/dept code found against customer and product record //
        If as_costcentre > "" And as_department > "" Then
            Return 1
        Else
            'Read missing centre/dept codes from opportunity system options table //
            If String.IsNullOrWhiteSpace(as_costcentre) Then
                ' System options are the last source, and either code may still be empty
                ' afterwards.
                as_costcentre = GetSystemOption("exchequer cost centre")
                If String.IsNullOrWhiteSpace(as_costcentre) Then as_costcentre = ""
            End If
            If String.IsNullOrWhiteSpace(as_department) Then
                as_department = GetSystemOption("exchequer department code")
                If String.IsNullOrWhiteSpace(as_department) Then as_department = ""
            End If
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Escapes a value for use inside a quoted OData filter literal
    ''' </summary>
    Private Function EscapeODataLiteral(ByVal value As String) As String
        ' Nothing passes through unchanged. Doubling single quotes is the OData rule for
        ' quotes inside a string literal, for example it's becomes it''s.
        If value Is Nothing Then Return Nothing
        Return value.Replace("'", "''")
    End Function

    Private Function GetPaymentTypeCurrency(ByVal typecode As String, ByVal currencyCode As String) As Models.PaymentTypeCurrency
        ' Matches on type, operating company and currency together; if several rows match, the
        ' first one is used.
        Dim request As String = $"PaymentTypeCurrencies?$filter=TypeCode eq '{EscapeODataLiteral(typecode)}' AND OperatingCompanyCode eq '{EscapeODataLiteral(OperatingCompany)}' AND CurrencyCode eq '{EscapeODataLiteral(currencyCode)}'"
        Return AppObject.ODataHelper.GetRequest(Of Models.PaymentTypeCurrency)(request).Value.FirstOrDefault
    End Function
    Private Function GetPaymentIsoCurrency(ByVal isoCode As String) As Models.ForeignCurrency
        Dim request As String = $"ForeignCurrencies?$filter=IsoCode eq '{EscapeODataLiteral(isoCode)}' AND OperatingCompanyCode eq '{EscapeODataLiteral(OperatingCompany)}'"
        Return AppObject.ODataHelper.GetRequest(Of Models.ForeignCurrency)(request).Value.FirstOrDefault
    End Function
    '/// The function that will actually create the payment receipt
    Public Function CreateReceipt(ByVal paymentId As Integer) As Integer
        Dim ls_ordernumber As String
        Dim ls_salesledgerid As String

        'Loads the payment receipt
        Dim paymentData = GetPaymentReceipt(paymentId)
        Dim exchequerToolkit As New WeldaVan.Integration.Exchequer.ExchequerToolkit(Me.AppObject)
        Dim toolkit As Enterprise04.IToolkit3
        Dim ll_newEXCurrency As Long
        Dim ls_costcentre As String
        Dim ls_department As String

        ' Only a result of 1 counts as connected. The connection is made before the zero-value
        ' check, so it also happens for payments that end up skipped.
        Dim ll_connectResult As Long = exchequerToolkit.ConnectExchequerTransaction(OperatingCompany)
        If ll_connectResult <> 1 Then
            Throw New ApplicationException("Failed To connect To Exchequer, result " & ll_connectResult)
        End If
        toolkit = exchequerToolkit.Toolkit
        ' The setup is refreshed so the flags below reflect the current company settings.
        toolkit.SystemSetup.Refresh()
        Dim lb_useLocations As Boolean = toolkit.SystemSetup.ssUseLocations
        Dim lb_useCCDept As Boolean = toolkit.SystemSetup.ssUseCCDept
        Dim li_qtyDecimals = toolkit.SystemSetup.ssQtyDecimals

        ls_ordernumber = paymentData.OrderNumber

        Dim doPayment As Boolean = True 'set this to false after checks, if we aren't going to do the payment
        Dim ls_paymentControlCode As String
        Dim ls_cardtransactionref As String
        Dim ls_accountinvoiceto As String
        Dim ls_currencycode As String
        ' Value is nullable, and reading .Value throws if the payment has no amount rather
        ' than treating it as zero.
        Dim ldc_payment_value As Decimal = paymentData.Value.Value
        Dim ld_transactiondate As Date
        Dim ls_typecode As String
        Dim ls_ledgercode As String
        Dim ls_eftCurrency As String

        Dim transaction As Enterprise04.ITransaction10
        Dim transactionline As Enterprise04.ITransactionLine9
        Dim li_Result As Long
        Dim ls_YourRef As String
        Dim ls_jobcode As String
        Dim ls_analysiscode As String

        Dim paymentTypeCurrency As Models.PaymentTypeCurrency
        Dim currencyObject As Models.ForeignCurrency

        If ldc_payment_value = 0 Then
            'hmm, looks like we do not need to do anything, as there is no payment
            doPayment = False
        Else
            'should never, ever be a negative payment
            ls_cardtransactionref = paymentData.CardTransactionRef
            ld_transactiondate = paymentData.CardTransactionDate.Value
            ls_currencycode = paymentData.IsoCurrency
            ls_eftCurrency = paymentData.OperatingCompanyCode
            ls_ledgercode = paymentData.GeneralLedgerCode
            'does that currency have a type setup?
            ls_typecode = paymentData.TypeId
            ' In VB, comparing Nothing with "" is True, so a missing type id throws as well as
            ' an empty one.
            If ls_typecode = "" Then
                Throw New ApplicationException("A payment type has Not been set for this receipt. Please review the currency admin tables for processing credit card transactions.")

            End If
            currencyObject = GetPaymentIsoCurrency(ls_currencycode)
            ' An ISO code with no matching currency row makes the type-currency lookup search
            ' with an empty currency code.
            Dim paymentCurrencyCode = If(currencyObject IsNot Nothing, currencyObject.CurrencyCode, "")
            paymentTypeCurrency = GetPaymentTypeCurrency(ls_typecode, paymentCurrencyCode)
            If paymentTypeCurrency Is Nothing Then
                Throw New ApplicationException("No payment type currency has been set up for payment type '" & ls_typecode & "' and currency '" & paymentCurrencyCode & "'. Please review the currency admin tables for processing credit card transactions.")
            End If
            ls_paymentControlCode = paymentTypeCurrency.GeneralLedgerCode
            Dim ls_currencyGeneralLedgerType = paymentTypeCurrency.GeneralLedgerType
            Dim ls_currencyCurrencyCode = paymentTypeCurrency.CurrencyCode
            ' A blank control code or "DO NOT PROCESS" in any case skips the payment without
            ' error, and CreateReceipt returns -1. Any other non-numeric code throws.
            If String.IsNullOrWhiteSpace(ls_paymentControlCode) Then
                doPayment = False
            ElseIf UCase(ls_paymentControlCode) = "DO NOT PROCESS" Then
                doPayment = False
            ElseIf Not IsNumeric(ls_paymentControlCode) Then
                Throw New ApplicationException("The general ledger code '" & ls_paymentControlCode & "' must be a number for Exchequer.")
            End If

            'has the GL code been overridden on this eft record?
            If Not String.IsNullOrWhiteSpace(ls_ledgercode) Then
                ls_paymentControlCode = ls_ledgercode
                If doPayment AndAlso Not IsNumeric(ls_paymentControlCode) Then
                    Throw New ApplicationException("The general ledger code '" & ls_paymentControlCode & "' must be a number for Exchequer.")
                End If
            End If

            If doPayment Then
                With CType(toolkit.GeneralLedger, Enterprise04.IGeneralLedger3)
                    .Index = Enterprise04.TGeneralLedgerIndex.glIdxCode
                    ' Same exact-match check as the stock and customer lookups; the code is
                    ' known to be numeric here unless the payment record overrode it.
                    If (.GetGreaterThanOrEqual(.BuildCodeIndex(CInt(ls_paymentControlCode))) = 0) _
                                And (.glCode = CLng(Trim(ls_paymentControlCode))) Then
                        'found a ledger code that matches the entered one, now check that's it's a balance sheet type//
                        If .glType <> 1 Then
                            Throw New ApplicationException("The general ledger code '" & ls_paymentControlCode & "' is not setup in Exchequer as a Balance Sheet. ")
                        Else
                            'Now check the account has the same currency as the currency entered in admin currency //
                            Dim currencyMatched As Boolean = False
                            Dim currencyConverter As CurrencyConverter
                            currencyConverter = New WeldaVan.Integration.Exchequer.CurrencyConverter(CType(toolkit, Enterprise04.Toolkit), Nothing, "")


                            If currencyObject Is Nothing Then
                                Throw New ApplicationException("The currency '" & ls_currencycode & "' on this receipt is not set up in the currency admin tables.")
                            End If
                            Dim currencyCode As String = currencyObject.CurrencyCode
                            'Check if IS0 code '0' is setup in Exch. Nominal and if so use that instead of the ISO code from currencies table //
                            If .glCurrency = 0 Then
                                currencyMatched = True
                                ll_newEXCurrency = currencyConverter.Ps_currencycode_to_exch_currencyno(currencyCode)
                            ElseIf currencyConverter.Ps_currencycode_to_exch_currencyno(currencyCode) = .glCurrency Then
                                currencyMatched = True
                                ll_newEXCurrency = currencyConverter.Ps_currencycode_to_exch_currencyno(currencyCode)
                            End If
                            If currencyMatched = False Then
                                Throw New ApplicationException("The general ledger code '" & ls_paymentControlCode & "' has a different currency to that on the quote. " &
                                                               " Please check the currency admin tables have the correct general ledger codes. ")
                            End If
                        End If
                    Else
                        Throw New ApplicationException("The general ledger code '" & ls_paymentControlCode & "' for this currency is not setup in Exchequer. ")
                    End If
                End With
            End If

        End If

        ' -1 tells the caller nothing was posted, either because the value was zero or because
        ' the control code was blank or set to not process.
        If Not doPayment Then
            'Do not do the payment, so return -1
            Return -1
        End If

        'Create the transaction for the receipt
        transaction = CType(toolkit.Transaction, Enterprise04.ITransaction10).Add(Enterprise04.TDocTypes.dtSRC)
        'Ensure the customer code does not contain any preceding or trailing spaces to avoid customer not found
        ls_salesledgerid = paymentData.SalesLedgerId.Trim
        transaction.thAcCode = ls_salesledgerid

        ' The invoice-to account replaces the customer on the header, but the cost centre and
        ' department lookup further down still uses the original sales ledger id.
        If transaction.thAcCodeI IsNot Nothing Then
            ls_accountinvoiceto = transaction.thAcCodeI.acInvoiceTo
            If Trim(ls_accountinvoiceto) > "" Then 'change account to account name
                transaction.thAcCode = Trim(ls_accountinvoiceto)
            End If
        End If
        ' Keep this call after the account code is final and before the date, currency and
        ' reference fields below are set.
        transaction.ImportDefaults()

        ' Exchequer takes transaction dates as eight-digit year, month, day strings.
        Dim transactionDateString As String = ld_transactiondate.ToString("yyyyMMdd")
        transaction.thTransDate = transactionDateString
        ' Without an ISO code on the payment, the currency set by ImportDefaults is kept.
        If Not String.IsNullOrWhiteSpace(ls_currencycode) Then
            transaction.thCurrency = ll_newEXCurrency
        End If
        'must set the your ref now, before the transaction is saved

        If toolkit.SystemSetup.ssProtectYourRef Then

            ' When your-ref is protected, the customer reference is preferred, with the order
            ' number as the fallback.
            ls_YourRef = paymentData.CustomerReference

            If Trim(ls_YourRef) > "" Then
                transaction.thYourRef = ls_YourRef
            Else
                transaction.thYourRef = ls_ordernumber
            End If
        Else
            transaction.thYourRef = ls_ordernumber
        End If

        'Set the job code on the transaction header if its set in the eft admin page//
        ls_jobcode = paymentData.DefaultJobCode
        ls_analysiscode = paymentData.DefaultJobAnalysis

        ' A > "" comparison is False for both Nothing and empty, so an unset job or analysis
        ' code leaves the header default in place.
        If ls_jobcode > "" Then
            transaction.thJobCode = ls_jobcode
        End If

        If ls_analysiscode > "" Then
            transaction.thAnalysisCode = ls_analysiscode
        End If
        transactionline = CType(transaction.thLines.Add(), Enterprise04.ITransactionLine9)
        transactionline.ImportDefaults()

        ' Start both codes empty so that every source in the lookup can fill them; the empty
        ' product code skips the product step.
        ls_costcentre = ""
        ls_department = ""
        If lb_useCCDept Then
            If GetCostCentreAndDepartment(toolkit, 0,
                ls_salesledgerid, "", ls_costcentre, ls_department) = 1 Then
                If ls_costcentre > "" Then
                    transactionline.tlCostCentre = ls_costcentre
                End If
                If ls_department > "" Then
                    transactionline.tlDepartment = ls_department
                End If
            End If

        End If


        'Set the priting line on the transaction line to copy from header //
        transactionline.tlJobCode = transaction.thJobCode
        transactionline.tlAnalysisCode = transaction.thAnalysisCode
        'for now only, set the general ledger code from the payment
        transactionline.tlAsPayLine.plGLCode = CInt(ls_paymentControlCode)

        transactionline.tlQty = 1 ' otherwise Exch throws an error.  This sets the "pay-in" on the EFT reconcilation screen in Exchequer //
        transactionline.tlAsPayLine.plChequeNo = ls_cardtransactionref

        ' The toolkit amount is a Double, so the Decimal value is converted here.
        transactionline.tlAsPayLine.plAmount = Convert.ToDouble(ldc_payment_value)

        ' The line is saved before the header is saved with Save(True).
        transactionline.Save()

        li_Result = transaction.Save(True)


        'retcode=0 for success so only update table flags if successful
        If li_Result = 0 Then
            ' A new object carrying only the id, the transaction reference and the status is
            ' sent as the patch.
            Dim paymentResult As New Models.PaymentReceipt With {.PaymentId = paymentId}
            Dim newTransactionRef As String = transaction.thOurRef

            paymentResult.ReceiptTransactionReference = newTransactionRef

            paymentResult.Status = 2

            AppObject.ODataHelper.PatchRequest(Of Models.PaymentReceipt)("PaymentReceipts", paymentResult.PaymentId, paymentResult)

        Else
            ' Error 30105 is reported as missing cost centre and department codes.
            If li_Result = 30105 Then
                Throw New ApplicationException($"The associated sales ledger does not have the cost centre department codes configured, and the system options either haven't been set or are incorrect. Please either set these up in Exchequer or add valid defaults in the system options.{vbCrLf}{vbCrLf}The receipt has been marked for offline processing.")
            Else
                Throw New ApplicationException("There was an error creating the payment receipt in Exchequer. Error number:      " & li_Result.ToString)
            End If
        End If
        Return 1

    End Function


    '/// Factory methods
    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function
End Class
