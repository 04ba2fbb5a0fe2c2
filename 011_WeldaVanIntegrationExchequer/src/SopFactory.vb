' Turns a quote, loaded through the OData helper, into an Exchequer sales order through the
' Enterprise04 toolkit. It then writes the new order reference, totals and status back to the
' quote and, for card-paid quotes, records a payment receipt and posts it. ProcessOrder drives the
' whole run: it reads system options through a one-hour memory cache, upserts the sales ledger and
' every product, checks for an existing order, fills the header, adds lines and saves once. A
' customer-name option switches on extra per-customer field mappings read by SQL, and a Finally
' block releases the COM objects the method held.
Imports WeldaVan.Integration.Exchequer.Models
Imports Newtonsoft.Json
Imports WeldaVan.Models
Imports Newtonsoft.Json.Linq
Imports Enterprise04
Imports System.Runtime.Caching

''' <summary>
''' Holds the operating company, schedule item and integration extension given at construction. Each
''' call to ProcessOrder confirms one quote for that company, and every private helper reads options
''' and lookups for that same company through the shared option cache.
''' </summary>
Public Class SopFactory
    Inherits BaseObject

    ''' <summary>
    ''' The customer-name constants are compared as whole strings with the 'sopfactory temp customer
    ''' name' system option, and a match switches on that customer's extra SQL lookups for line and
    ''' header fields. This one selects the generic mapping, in which a SQL resource returns rows
    ''' that each pair a header user-field name with its value.
    ''' </summary>
    Private Const COMPANY_NAME_STANDARD As String = "Standard SOP UDF"
    Private Const COMPANY_NAME_VALDANIX As String = "VALDANIX"
    Private Const COMPANY_NAME_WELVEZA As String = "Welveza Ltd"
    Private Const COMPANY_NAME_OBSARIO As String = "OBSARIO"
    Private Const COMPANY_NAME_RENMETOR As String = "RENMETOR"
    Private Const COMPANY_NAME_TELBETIA As String = "TELBETIA"
    Private Const COMPANY_NAME_RALDATRO As String = "RALDATRO"
    Private Const COMPANY_NAME_SPACE_CATERING As String = "SPACE-CATERING"
    Private Const COMPANY_NAME_AIRFLOW As String = "Airflow Developments Ltd"
    Private Const COMPANY_NAME_EVVEREL As String = "EvveRel UK Ltd"
    Private Const COMPANY_NAME_DRAVAREX As String = "DravaRex"
    Private Const COMPANY_NAME_OBTELIO As String = "Obtelio Power Products"
    Private Const COMPANY_NAME_TELNOMEX As String = "Telnomex"
    Private Const COMPANY_NAME_FLINT As String = "ElveTec"
    Private Const COMPANY_NAME_VELLERIX As String = "Vellerix Engineering"
    Private Const COMPANY_NAME_BRABEBEX As String = "BrabeBex Engineering Ltd"
    Private Const COMPANY_NAME_VALROVO As String = "VALROVO Hygiene"
    Private Const COMPANY_NAME_IXVEVIO As String = "Ixvevio"
    Private Const COMPANY_NAME_DORDATOR As String = "Dordator Plant Co Ltd"
    Private Const COMPANY_NAME_TORVETEC As String = "Torvetec Independent Papers Ltd"
    ''' <summary>
    ''' Section name passed with every log line this class writes, including option cache hits and
    ''' misses, line building details and description splitting.
    ''' </summary>
    Private Const LOG_SECTION As String = "exchequerorderconfirmation"

    ''' <summary>
    ''' Extension passed in by the caller; it is used only to build the SalesLedgerFactory that
    ''' checks whether the order's ledger is new or modified.
    ''' </summary>
    Private _integrationExtension As IntegrationExtension

    ''' <summary>
    ''' Company code used in every OData filter, option lookup and factory call in this class.
    ''' </summary>
    Private Property OperatingCompany As String
    ''' <summary>
    ''' Kept only to hand on to ReceiptFactory when a card receipt is created after the order is
    ''' saved.
    ''' </summary>
    Private Property ScheduleItem As ScheduleItem
    ''' <summary>
    ''' Maps the operating company code to the cache its options are read from. The constructor adds
    ''' the single entry, pointing at the process-wide MemoryCache.Default, so values cached by one
    ''' instance are seen by later instances; the cache key is the option name as given.
    ''' </summary>
    Private OperatingCompaniesDict As New Dictionary(Of String, System.Runtime.Caching.ObjectCache)

    ''' <summary>
    ''' Stores the collaborators and registers the company in the option-cache dictionary.
    ''' GetSystemOption reads that entry by key, so it must exist before any option is read, and
    ''' this constructor is what makes that hold.
    ''' </summary>
    Public Sub New(ByVal appObject As App, ByVal operatingCompany As String, ByVal scheduleItem As ScheduleItem, ByVal integrationExtension As IntegrationExtension)
        MyBase.New(appObject)
        Me.OperatingCompany = operatingCompany
        Me.ScheduleItem = scheduleItem
        Me._integrationExtension = integrationExtension

        If Not OperatingCompaniesDict.ContainsKey(operatingCompany) Then
            OperatingCompaniesDict.Add(operatingCompany, MemoryCache.Default)
        End If
    End Sub

    ''' <summary>
    ''' Returns an option's value for this operating company, calling the OData service only on a
    ''' cache miss. A miss stores the fetched value with an absolute expiry one hour from now, so an
    ''' edited option can take up to an hour to be seen here. Each hit and miss is logged under
    ''' LOG_SECTION.
    ''' </summary>
    Private Function GetSystemOption(ByVal optionName As String) As String
        ' Contains tests the option name alone; the operating company only selects which cache
        ' object is searched.
        If OperatingCompaniesDict.Item(OperatingCompany).Contains(optionName) Then
            Me.AppObject.GetLogger().WriteLine($"Cache hit for opco {OperatingCompany}, option: {optionName}", LOG_SECTION)
            Return CStr(OperatingCompaniesDict.Item(OperatingCompany).Item(optionName))
        Else
            ' The empty third argument is passed as given to the helper together with the option
            ' name and company.
            Dim optionValue As String = Me.AppObject.ODataHelper.GetSystemOption(optionName, OperatingCompany, "")
            OperatingCompaniesDict.Item(OperatingCompany).Set(optionName, optionValue, DateTimeOffset.UtcNow.AddHours(1))
            Me.AppObject.GetLogger().WriteLine($"Cache miss for opco {OperatingCompany}, option: {optionName}", LOG_SECTION)
            Return optionValue
        End If
    End Function

    ''' <summary>
    ''' Last fallback for the order's warehouse, used when neither the quote nor the customer
    ''' account supplies one.
    ''' </summary>
    Private Function GetDefaultWarehouse() As String
        Return GetSystemOption("sales order default warehouse code")
    End Function

    ''' <summary>
    ''' Maps a currency code to its slot number in the Exchequer system setup by comparing it with
    ''' each slot's symbol; -1 means not found. A blank code or a non-multi-currency system gives 1.
    ''' The Euro version searches slots 1 to 89 and multi-currency slots 1 to 2; any other version
    ''' leaves the count at 0, so the loop is skipped and only the symbol retry can succeed.
    ''' Example: with the count at 2 and only slot 2 matching, the result is 2.
    ''' </summary>
    Private Function GetExchCurrencyNumber(ByVal aole_connection As Toolkit, ByVal as_currencycode As String) As Integer
        Dim concount As Integer
        Dim counter As Integer

        'Find the currency number for the given currency code.  (This is the record
        'number in the currency table.)  -1 indicates not found.  If as_currencycode
        'is null or empty, return 1 (which is the correct value for non-multi-currency
        'Exchequer versions).

        If String.IsNullOrWhiteSpace(as_currencycode) Then
            'v5.00 patch.
            Return 1
        End If

        ' The three currency versions are tested in turn against the live setup; the first that
        ' matches sets concount or returns straight away.
        If aole_connection.SystemSetup.ssCurrencyVersion = TEnterpriseCurrencyVersion.ciVersionEuro Then
            'Euro version - up to v1000 currencies (>= v5.00).
            concount = 89
        ElseIf aole_connection.SystemSetup.ssCurrencyVersion = TEnterpriseCurrencyVersion.ciVersionMultiCurrency Then
            'Multi-currency version - up to v30 currencies (>= v3.00).
            concount = 2
        ElseIf aole_connection.SystemSetup.ssCurrencyVersion = TEnterpriseCurrencyVersion.ciVersionNonMC Then
            'Non-multi-currency version (v1.xx).
            Return 1
        End If

        'Compare the currency code to the symbol of each used currency.
        If Asc(as_currencycode) = 163 Then
            '2 ways of inputting the UK currency sign!!!

            Dim currency = GetExchCurrencyNumber(aole_connection, Char.ConvertFromUtf32(&H153))
            ' Reached only when the code's first character has character code 163; the whole
            ' lookup is first retried with an alternative one-character symbol, a found slot is
            ' returned, and otherwise the loop below still compares the original code.
            If currency > -1 Then
                Return currency
            End If

        End If
        ' Slots are 1-based and the first slot whose symbol equals the code wins, so with a symbol
        ' repeated in two slots the lower slot number is returned.
        For counter = 1 To concount
            If aole_connection.SystemSetup.ssCurrency(counter).scSymbol = as_currencycode Then
                Return counter
            End If
        Next counter

        'as_currencycode not found.
        Return -1
    End Function

    ''' <summary>
    ''' Loads a quote with its active lines (StatusFlag 'A') and their product items, the contact
    ''' and division with addresses, and the foreign currency. The lines are then fetched again
    ''' through the QuoteLines set, following each NextLink until the service returns none, and the
    ''' fetched pages replace the expanded collection. Throws ArgumentException when the service
    ''' returns no quote.
    ''' </summary>
    Private Function GetQuote(ByVal quoteId As Integer) As WeldaVan.Integration.Exchequer.Models.Quote
        Dim orderByProperties As String = "?$Expand=Quotelines($filter=StatusFlag eq 'A';$expand=ProductItem;$count=true),Contact($expand=Address),Division($expand=Address),ForeignCurrency"

        Dim quote As Quote = Me.AppObject.ODataHelper.GetRequest(Of Quote)("Quotes", quoteId, orderByProperties).Value.FirstOrDefault

        ' The reload runs whenever the header's LineCount is at least the number of lines the
        ' expansion returned; a missing quote skips it and is caught by the check below.
        If quote IsNot Nothing AndAlso quote.LineCount >= quote.QuoteLines.Count Then
            Dim quoteLines As New List(Of QuoteLine)

            ' Uses the same active-line filter and product expansion as the expand clause, so the
            ' reloaded lines have the same shape as the expanded ones.
            Dim request As String = $"QuoteLines()?$filter=StatusFlag eq 'A' AND QuoteId eq {quote.QuoteId}&$expand=ProductItem&count=true"
            Dim lineResponse As WeldaVan.Models.ODataResponse(Of QuoteLine) = Me.AppObject.ODataHelper.GetRequest(Of QuoteLine)(request)

            quoteLines.AddRange(lineResponse.Value)

            Dim nextLink As String = lineResponse.NextLink

            Do Until nextLink Is Nothing
                ' NextLink is an absolute URL; only its path and query go to the helper, which
                ' applies its own base address to each further page.
                lineResponse = Me.AppObject.ODataHelper.GetRequest(Of QuoteLine)(New Uri(nextLink).PathAndQuery)

                quoteLines.AddRange(lineResponse.Value)

                nextLink = lineResponse.NextLink
            Loop

            quote.QuoteLines = quoteLines
        End If

        ' An empty result from the service becomes an ArgumentException naming the quote id, which
        ' stops ProcessOrder before any Exchequer work.
        If quote Is Nothing Then
            Throw New ArgumentException($"The quote number {quoteId} could not be loaded.")
        End If

        Return quote

    End Function

    ''' <summary>
    ''' Calls the service's GetExpectedLedger function bound to the quote to learn which sales
    ''' ledger the order should be placed on; ProcessOrder aborts when this comes back blank.
    ''' </summary>
    Private Function GetExpectedLedger(ByVal quoteId As Integer) As String
        Dim expand As String = $"/GetExpectedLedger()"
        Return Me.AppObject.ODataHelper.GetRequestValue(Of String)("Quotes", quoteId, expand).Value
    End Function

    ''' <summary>
    ''' Finds the payment-type record for this company, payment type and internal currency code; its
    ''' GeneralLedgerCode is the bank account for card receipts. Single quotes are doubled as OData
    ''' string literals require, so A'B is sent as A''B, and a Nothing value leaves the literal
    ''' empty. Returns Nothing when no record matches.
    ''' </summary>
    Private Function GetPaymentTypeCurrency(ByVal typecode As String, currencyCode As String) As PaymentTypeCurrency
        Dim request = $"PaymentTypeCurrencies?$filter=TypeCode eq '{typecode?.Replace("'", "''")}' AND OperatingCompanyCode eq '{OperatingCompany}' AND CurrencyCode eq '{currencyCode?.Replace("'", "''")}'"
        Return Me.AppObject.ODataHelper.GetRequest(Of PaymentTypeCurrency)(request).Value.FirstOrDefault()
    End Function

    ''' <summary>
    ''' Resolves an ISO currency code to this company's foreign-currency record, whose CurrencyCode
    ''' is the value GetPaymentTypeCurrency filters on; returns Nothing when no record matches.
    ''' </summary>
    Private Function GetPaymentIsoCurrency(ByVal isoCode As String) As ForeignCurrency
        Dim request = $"ForeignCurrencies?$filter=IsoCode eq '{isoCode?.Replace("'", "''")}' AND OperatingCompanyCode eq '{OperatingCompany}'"
        Return Me.AppObject.ODataHelper.GetRequest(Of ForeignCurrency)(request).Value.FirstOrDefault()
    End Function

    ''' <summary>
    ''' Pushes the sales ledger to Exchequer only when it appears in the factory's list of new or
    ''' modified ledgers for this company, compared after lower-casing both sides, so 'ABC01'
    ''' matches 'abc01'. An unchanged ledger is left alone, and the factory is disposed once the
    ''' check ends.
    ''' </summary>
    Private Sub CreateOrUpdateLedgerIfRequired(ByVal sledgerId As String)
        Using salesLedgerFactory = New SalesLedgerFactory(_integrationExtension)
            ' FirstOrDefault returns Nothing when no listed ledger matches, which skips the
            ' upsert.
            If salesLedgerFactory.GetListOfNewOrModifiedLedgers(OperatingCompany).Where(Function(x) LCase(x.SalesLedgerId) = LCase(sledgerId)).FirstOrDefault() IsNot Nothing Then
                salesLedgerFactory.UpsertSalesLedger(Me.OperatingCompany, sledgerId)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Confirms one quote as an Exchequer sales order. The function result is only assigned when
    ''' the 'convert to order' option has no mapping, giving -1, and every other failure is raised
    ''' as an exception. The steps run in a fixed order: options and quote are read, the ledger is
    ''' upserted, the toolkit is connected, products are upserted, duplicate and status checks run,
    ''' the header is filled, lines are added, and the header is saved before notes, the quote
    ''' update and the receipt.
    ''' </summary>
    Public Function ProcessOrder(ByVal quoteId As Integer) As Integer
        Dim oLineTotals As Decimal
        Dim oVatAmount As Decimal

        ' Starts as a fresh object holding only the quote id; after a successful save it is given
        ' the order reference, totals, status and ledger and sent as the PATCH body for the quote.
        Dim quote As Quote = New Quote() With {
                    .QuoteId = quoteId}

        Dim glLineNumber As Long
        Dim productReference As String
        ' Ledger account for description-only lines. A blank option gives 0, and a non-numeric
        ' value makes CLng throw before the Try block, so nothing has been written anywhere at
        ' that point.
        Dim productItemCodes As String = GetSystemOption("exch desc only glcode")
        glLineNumber = If(String.IsNullOrWhiteSpace(productItemCodes), 0, CLng(productItemCodes)) 'This is the account used for Description Only lines.
        Dim items As New List(Of QuoteLine)

        Dim productItem As ProductItem

        Dim salesLedgerId As String
        Dim descriptionLine As String

        Dim orderNumber As String
        Dim status As Integer
        Dim temp_customer_name As String

        Dim warehouseCode As String
        Dim jobText As String
        Dim jobText2 As String

        Dim exchAPI_Ver As String
        Dim exchSumm_UseLocations As Boolean
        Dim exchSumm_UseCCDept As Boolean
        Dim exchSumm_VATDotCount As Integer
        Dim exchSumm_QtyDotCount As Integer
        Dim exchTransaction As Enterprise04.ITransaction = Nothing
        Dim billingAccount As Enterprise04.IAccount = Nothing
        Dim toolkit As IToolkit = Nothing
        Dim systemOptions As String
        Dim trans_header_doctype As Integer
        Dim line As Enterprise04.ITransactionLine = Nothing

        Dim tr_header As Enterprise04.ITransaction = Nothing
        Dim tr_header_note As Enterprise04.INotes = Nothing

        Dim ex_stock As Enterprise04.IStock = Nothing
        Dim exchGLCC As String

        Dim ex_stocklocation As Enterprise04.IStockLocation
        Dim accodes As Boolean

        Dim udf_organisation_number As String
        Dim udf_tradestyle As String
        Dim udf_node As String
        Dim udf_branch As String
        Dim udf_classification As String
        Dim udf_bank_account_type As String
        Dim udf_card_processed As String

        Dim exch_budget As String
        Dim exch_userfield1 As String
        Dim exch_userfield2 As String

        ' Selects which customer-specific branches run in the rest of this method; every branch
        ' compares this value with one of the COMPANY_NAME constants.
        Dim exchequer_customer_name As String = GetSystemOption("sopfactory temp customer name")
        If exchequer_customer_name = COMPANY_NAME_VELLERIX Then
            ' For one customer, a SQL resource run with the quote id supplies the first column of
            ' its first row as udf_classification before the order is built.
            Dim sql1 As String = My.Resources.SQL_Vellerix_SalesOrder_UDF
            Dim reader As IDataReader = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(sql1, New Object() {quoteId})
            If reader.Read Then
                udf_classification = GetString(reader.GetValue(0))
            End If
        End If

        Dim exchequer_reference As String

        Dim vatDecimals As Integer
        Dim qtyDecimals As Integer
        Dim lineTotal As Long
        Dim vatTotal As Long
        Dim transTotal As Double

        Dim ldec_VATRate As Decimal

        ' Both totals are kept as Long values in hundredths and are filled only after the header
        ' has been saved.
        lineTotal = 0
        vatTotal = 0

        'Set up connection to Exchequer.
        Try
            'Find out whether on-stop accounts' should display a warning to the user, then connect to Toolkit.
            Dim suppressOnStopWarning As String = UCase(GetSystemOption("supress account status warnings"))

            Dim defaultWarehouse As String
            defaultWarehouse = GetDefaultWarehouse()

            Dim salesOrder As Quote
            ' GetQuote throws when the quote cannot be loaded, so everything below can rely on
            ' salesOrder being set.
            salesOrder = GetQuote(quoteId)
            ' Status captured at load time; StatusId is compared with it before the header is
            ' created and again before the lines, and a value of 2 at either point cancels the
            ' confirmation.
            status = salesOrder.StatusId


            Dim countryCode As String
            Dim countryId As Integer
            Dim ec As Integer

            ' VAT by delivery address applies only when the option is exactly '1' and the quote
            ' type is WEB in any case. Then accodes switches on the per-line zero-VAT override and
            ' the delivery country drives the VAT country lookup.
            If GetSystemOption("vat by del address") = "1" And UCase(salesOrder.QuoteType) = "WEB" Then
                countryCode = salesOrder.DeliveryCountry
                accodes = True
            Else
                countryCode = ""
            End If

            If countryCode <> "" Then
                ' The VAT country is matched on country name rather than ISO code, for this
                ' company only; of the selected fields only VatHome and EcMember are used.
                Dim request As String = $"VatCountries?$Select=VatHome,EcMember,VatRegistered,IsoCountryCode&$filter=IsoCountry/CountryName eq '{countryCode.Replace("'", "''")}' and OperatingCompanyCode eq '{OperatingCompany}'"
                Dim response = Me.AppObject.ODataHelper.GetRequest(Of VatCountry)(request).Value.FirstOrDefault()

                If response IsNot Nothing Then
                    countryId = response.VatHome
                    ec = response.EcMember
                End If

            End If

            ' Picks the VAT code for zero-rated web lines: '' for the home country (VatHome 1),
            ' '4' for an EC member (EcMember 1), otherwise 'E'. With no lookup both values stay 0
            ' and the choice is 'E', but it is only applied when accodes is True.
            Dim countryAccCode As String
            If countryId = 1 Then
                countryAccCode = ""
            ElseIf ec = 1 Then
                countryAccCode = "4"
            Else
                countryAccCode = "E"
            End If

            ' Maps the 'convert to order' option to the document type string given to
            ' Transaction.Add. '0' becomes '7' and '1' becomes '8'. '2' first resolves by quote
            ' status, with status 1 giving '1' and status 4 giving '0'. Example: option '2' on a
            ' quote with status 4 gives '0' and then '7'.
            orderNumber = GetSystemOption("convert to order")

            If orderNumber = "2" Then
                Select Case salesOrder.StatusId
                    Case 1
                        orderNumber = "1"
                    Case 4
                        orderNumber = "0"
                End Select
            End If

            Select Case orderNumber
                Case "0"
                    orderNumber = "7"
                Case "1"
                    orderNumber = "8"
                Case Else
                    ' Only the function result changes here; processing carries on and the
                    ' unmapped option value reaches Transaction.Add as it stands.
                    ProcessOrder = -1
            End Select

            ' The ledger is resolved and upserted before the toolkit connection, so the account
            ' lookup below can find it.
            salesLedgerId = GetExpectedLedger(quoteId)
            If String.IsNullOrWhiteSpace(salesLedgerId) Then
                Throw New System.ApplicationException($"No sales ledger id for quote no. {quoteId}")
            End If

            CreateOrUpdateLedgerIfRequired(salesLedgerId)

            ' The toolkit connection lives for this Using block; any connection result other than
            ' 1 aborts with that result code in the message.
            Using exchequerToolkit = New ExchequerToolkit(Me.AppObject)
                Dim connectionResult = exchequerToolkit.ConnectExchequerTransaction(OperatingCompany)

                If connectionResult <> 1 Then
                    Throw New System.ApplicationException($"Failed to connect to Exchequer for opco {OperatingCompany}, result: {connectionResult}")
                End If

                toolkit = exchequerToolkit.Toolkit

                'Get the key system summary details from the SystemSetup record.
                exchAPI_Ver = ExchequerImportItem.GetExchVersion(toolkit)

                ' The setup is refreshed before its locations, cost-centre/department and
                ' quantity-decimal flags are read.
                toolkit.SystemSetup.Refresh()

                exchSumm_UseLocations = toolkit.SystemSetup.ssUseLocations
                exchSumm_UseCCDept = toolkit.SystemSetup.ssUseCCDept
                qtyDecimals = toolkit.SystemSetup.ssQtyDecimals
                ' Holds the company code here and is passed as such to the product and ledger
                ' factories; after a failed save the same variable is reused for the toolkit's
                ' error text.
                systemOptions = OperatingCompany

                'Prepare create queue for products
                Dim productCreateFactory = New ExchequerIntegrationExtension(Me.AppObject)
                Dim productFactory = New ProductFactory(productCreateFactory)
                Dim productItemId As String
                ' Each quote line's product is upserted before any transaction is built; a line
                ' without a product passes an empty id.
                For Each item In salesOrder.QuoteLines
                    productItemId = If(item.ProductItem IsNot Nothing, item.ProductItem.ProductItemId, "")

                    productFactory.UpsertProduct(systemOptions, productItemId)
                Next

                ' Transaction object taken from the toolkit and used for the duplicate search, for
                ' creating the header and later for finding the saved order to attach notes.
                exchTransaction = toolkit.Transaction

                ' The duplicate and status checks run only when this option is blank or '0'; any
                ' other value goes straight to creating the header.
                Dim unusedRef As String = GetSystemOption("Disable checks for existing orders")
                If String.IsNullOrWhiteSpace(unusedRef) Or unusedRef = "0" Then

                    ' Searches on the long 'your reference', which this method sets to the quote
                    ' id on each order it creates, so earlier orders for the same quote are found.
                    exchTransaction.Index = TTransactionIndex.thIdxLongYourRef
                    Dim quoteReference As String = CStr(quoteId)
                    Dim find_ok As Long
                    find_ok = exchTransaction.GetEqual(exchTransaction.BuildLongYourRefIndex(quoteReference))

                    If find_ok = 0 Then
                        'We have an existing reference so we need to check header file for actual order and invoice types
                        Dim invoice_order_exists As Boolean = False
                        Dim invoice_order_numbers As String = ""

                        ' Walks matching records forward until the reference changes or GetNext
                        ' fails. Document types 0 to 10 count as an existing order or invoice, and
                        ' their 'our reference' values are gathered as 'A, B, '.
                        Do
                            If Trim(exchTransaction.thLongYourRef) <> quoteReference Then
                                Exit Do
                            End If

                            If (CType(exchTransaction.thDocType, Integer) >= 0) And (CType(exchTransaction.thDocType, Integer) <= 10) Then
                                'Quote matches
                                invoice_order_numbers = $"{invoice_order_numbers}{exchTransaction.thOurRef}, "
                                invoice_order_exists = True
                            End If
                        Loop While exchTransaction.GetNext() = 0

                        If invoice_order_exists Then
                            ' Removes the trailing comma and space, so 'A, B, ' becomes 'A, B' in
                            ' the message.
                            invoice_order_numbers = Left(invoice_order_numbers, Len(invoice_order_numbers) - 2)

                            Throw New System.ApplicationException("Warning: An order for this quotation already appears to exist in the Exchequer system." + Chr(13) + Chr(10) + "It is possible that a problem occurred when previously confirming the order which has prevented it from being marked as confirmed in Prospect 365. If this is the case then continuing to confirm the order will cause a duplicate to be created in your Exchequer system.  In order to progress this order you will need to process this quote individually. " + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "The order number(s) that appear to be duplicates are as follows:" + Chr(13) + Chr(10) + invoice_order_numbers)

                        End If

                    End If


                    ' Cancels when the quote already has status 2 or its status differs from the
                    ' value read at load.
                    Select Case salesOrder.StatusId
                        Case 2
                            Throw New System.ApplicationException($"This quotation (no. {quoteId}) is already confirmed or the status of this quotation has been modified while processing." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "The order confirmation will be cancelled.")
                        Case Else
                            If salesOrder.StatusId <> status Then
                                Throw New System.ApplicationException($"This quotation (no. {quoteId}) is already confirmed or the status of this quotation has been modified while processing." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "The order confirmation will be cancelled.")
                            End If
                    End Select

                End If

                ' Creates the new header for the chosen document type; every field below is filled
                ' before the single Save near the end.
                tr_header = exchTransaction.Add(orderNumber)

                ' The header account is set to the expected ledger id before ImportDefaults is
                ' called.
                tr_header.thAcCode = salesLedgerId

                'ABSEXCH-24953
                Dim currentDate As String
                ' Uses the quote's order date when it parses as a date, otherwise today; either
                ' way it is written as yyyyMMdd.
                currentDate = salesOrder.OrderDate

                If Not IsDate(currentDate) Then
                    currentDate = Today.ToString("yyyyMMdd")
                Else
                    currentDate = CDate(currentDate).ToString("yyyyMMdd")
                End If
                tr_header.thTransDate = currentDate

                'ABSEXCH-21180 moved so only called once
                tr_header.ImportDefaults()

                ' Resolved after ImportDefaults, so the currency assigned below is the value left
                ' on the header; -1 means the quote's currency symbol is not in the setup and the
                ' confirmation stops.
                Dim currencyNumber As Long
                currencyNumber = GetExchCurrencyNumber(toolkit, salesOrder.CurrencyCode)
                If currencyNumber = -1 Then
                    Throw New System.ApplicationException($"The currency used for this quotation (no. {quoteId}) does not appear to exist in the Exchequer " &
                                                  $"accounting system.{vbCrLf}Try performing a foreign currency import and then re-create the quotation.")
                End If

                'Check if the Exchequer version is Non-Multi Currency
                If (toolkit.SystemSetup.ssCurrencyVersion <> TEnterpriseCurrencyVersion.ciVersionNonMC) Then
                    ' Non-multi-currency systems keep whatever header currency the toolkit set.
                    tr_header.thCurrency = currencyNumber
                End If

                Dim integerQuoteId As Integer = quoteId
                ' The quote id becomes the long 'your reference'; the duplicate check above
                ' searches on exactly this value.
                tr_header.thLongYourRef = integerQuoteId

                ' Loads the customer account for the ledger id; find_status 0 means it was found,
                ' and that gates the status checks, the warehouse fallback and the ledger upsert
                ' below.
                billingAccount = toolkit.Customer
                billingAccount.Index = TAccountIndex.acIdxCode
                ' Trims the ledger id before building the account key; the ledger id itself stays
                ' as returned by the service.
                Dim acCode = billingAccount.BuildCodeIndex(Trim(salesLedgerId))
                Dim find_status As Integer = billingAccount.GetEqual(acCode)

                'Check whether the 'on-stop' warning needs to be displayed.
                trans_header_doctype = 0
                ' trans_header_doctype and temp_customer_name serve here only as an on-hold marker
                ' and the word shown in the refusal message.
                temp_customer_name = ""

                Dim suppressStatusWarning As String = GetSystemOption("allow orders confirmation to on-stop accounts")

                ' The on-stop option must be numeric; '0' blocks orders to accounts on hold and
                ' any other number allows them.
                If Not (IsNumeric(suppressStatusWarning)) Then
                    Throw New System.ApplicationException($"Error reading from the Options Table for profile {Me.AppObject.ODataHelper.AppObject.GetProfile()}")
                End If

                ' A found account on hold sets the marker, a closed account cancels the
                ' confirmation, and an open account passes unchanged. These tests use And rather
                ' than AndAlso, so acAccStatus is read even when the account was not found.
                If (find_status = 0) And billingAccount.acAccStatus = TAccountStatus.acOnHold Then
                    temp_customer_name = "on hold"
                    trans_header_doctype = 1


                ElseIf (find_status = 0) And billingAccount.acAccStatus = TAccountStatus.acClosed Then
                    Throw New System.ApplicationException($"The sales ledger account is currently closed. The order confirmation was cancelled (quote no. {quoteId}).")

                ElseIf (find_status = 0) And billingAccount.acAccStatus = TAccountStatus.acOpen Then

                End If

                ' Example: with the account on hold and the option '0' the order is refused, while
                ' the option '1' lets it continue.
                If trans_header_doctype = 1 AndAlso suppressStatusWarning = "0" Then
                    Throw New System.ApplicationException($"Unable to confirm the order (no. {quoteId}). This account ({acCode}) is currently " & temp_customer_name & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "If you wish to be able to confirm orders to accounts that are " & LCase(temp_customer_name) & ", please contact your Database Administrator for an adjustment to PSCRM System Options.")
                End If


                'V5.55 ST043 - Ensure a head or delivery warehouse is set
                'v5.55 - ST-083 - If we don't have a warehouse code, but we do have a live account setup then default the warehouse to the one from the customer account
                If (find_status = 0) Then

                    ' Warehouse fallback for a found account: the quote's warehouse, then the
                    ' account's location, then the default warehouse option. A blank result or the
                    ' marker '*NOTSET*' ends as Nothing. Example: a blank quote warehouse and an
                    ' account location 'WH2' give 'WH2'.
                    warehouseCode = salesOrder.WarehouseCode

                    If String.IsNullOrWhiteSpace(warehouseCode) Then
                        warehouseCode = billingAccount.acLocation
                    End If

                    If String.IsNullOrWhiteSpace(warehouseCode) Then
                        warehouseCode = defaultWarehouse
                    End If

                    If String.IsNullOrWhiteSpace(warehouseCode) OrElse warehouseCode = "*NOTSET*" Then
                        warehouseCode = Nothing
                    End If

                    Dim department As String
                    department = Trim(billingAccount.acDepartment)
                    Dim costCentre As String
                    costCentre = Trim(billingAccount.acCostCentre)

                Else
                    ' When the account was not found, the ledger is upserted using the account
                    ' object's KeyString; warehouseCode is not assigned here, so lines fall back
                    ' to their own location rules.
                    Dim salesLedgerFactory = New SalesLedgerFactory(productCreateFactory)
                    salesLedgerFactory.UpsertSalesLedger(systemOptions, billingAccount.KeyString)
                End If

                'Set the order due date if it is available (or use today's date).
                Dim orderDueDateDays As String
                Dim orderDueDate As Date
                ' A numeric 'Order due date days ahead' replaces any quote due date with today
                ' plus that many days, so '3' gives three days from today. Otherwise the quote's
                ' due date, or today when it has none, is used but never earlier than today.
                orderDueDateDays = GetSystemOption("Order due date days ahead")

                If salesOrder.OrderDueDate.HasValue Then
                    orderDueDate = salesOrder.OrderDueDate
                Else
                    orderDueDate = Today
                End If

                If IsNumeric(orderDueDateDays) Then
                    orderDueDate = Today.AddDays(CInt(orderDueDateDays))
                Else
                    If Not (IsDate(orderDueDate)) Then
                        orderDueDate = Today
                    End If
                    If (orderDueDate < Today) Then
                        orderDueDate = Today
                    End If
                End If

                ' The due date is treated as UTC and converted to the zone named by 'system
                ' timezone'; FindSystemTimeZoneById throws when that name is not a known time
                ' zone, before any line is added.
                Dim localTimeZone As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(GetSystemOption("system timezone"))
                orderDueDate = TimeZoneInfo.ConvertTimeFromUtc(DateTime.SpecifyKind(orderDueDate, DateTimeKind.Utc), localTimeZone)

                ' Card receipt flag. It stays True only when the quote has a card value and its
                ' payment type has a usable bank ledger code, and it decides whether a receipt is
                ' recorded after the order is saved.
                Dim create_pre_101_cashtrans As Boolean = True

                Dim paidAmount As Decimal
                ' A missing card value counts as 0, which means no card payment and no receipt.
                paidAmount = If(salesOrder.CardValue Is Nothing, 0, salesOrder.CardValue)

                Dim companyInfo As HomeCurrency
                ' Home currency record for this company; its country code is compared with the
                ' delivery country's code further down.
                companyInfo = Me.AppObject.ODataHelper.GetRequest(Of HomeCurrency)($"HomeCurrencies?$select=OperatingCompanyCode,Description,Code,IsoCode&$filter=OperatingCompanyCode eq '{OperatingCompany}'").Value.FirstOrDefault

                'If they didn't use a credit card, then no receipt will be created.
                If paidAmount = 0.0 Then
                    create_pre_101_cashtrans = False
                Else

                    Dim staxAcCode_prepost_flag As String

                    'Get the Nominal code for the card transaction. First we get the iso currency in it's OpCo format. We use that to get the tax flag on the payment type record.
                    udf_card_processed = ""

                    Dim cardTransactionRef = salesOrder.CardTransactionReference
                    Dim cardChargeDate As DateTime = salesOrder.CardTransactionDate
                    Dim paymentCurrencyISO As String
                    paymentCurrencyISO = salesOrder.IsoPaymentCurrency
                    Dim orderCurrencyISO = companyInfo.IsoCode
                    Dim opCo As String
                    opCo = OperatingCompany
                    Dim paymentTypeCode As String
                    paymentTypeCode = salesOrder.PaymentType
                    Dim base_curr As HomeCurrency
                    Dim revaper As ForeignCurrency
                    Dim currconv As CurrencyConverter
                    Dim paymenttypecurr As PaymentTypeCurrency

                    currconv = New CurrencyConverter(toolkit, Nothing, "")

                    ' Turns the quote's ISO payment currency into this company's currency code,
                    ' then finds the payment-type record for that code; a missing record at either
                    ' step leaves the ledger code empty.
                    Dim cc_paymentCurrency = GetPaymentIsoCurrency(paymentCurrencyISO)
                    Dim currencyCode As String = If((cc_paymentCurrency IsNot Nothing), cc_paymentCurrency.CurrencyCode, "")

                    Dim paymenttypecurrency = GetPaymentTypeCurrency(paymentTypeCode, currencyCode)

                    ' The bank ledger code decides the outcome: blank aborts the whole
                    ' confirmation, 'DO NOT PROCESS' in any case skips the receipt but keeps the
                    ' order, and anything else must be numeric.
                    Dim nomcode = If((paymenttypecurrency IsNot Nothing), paymenttypecurrency.GeneralLedgerCode, "")

                    'ABSEXCH-19964 No nominal code, no record created
                    If String.IsNullOrWhiteSpace(nomcode) Then
                        Throw New System.ApplicationException($"A bank account has not been set for this receipt (card trans. ref. {cardTransactionRef}). Please review the currency admin tables for processing credit card transactions." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "This receipt will not be posted to the accounts system and will need to be manually posted.")

                    ElseIf UCase(nomcode) = "DO NOT PROCESS" Then
                        create_pre_101_cashtrans = False
                    Else
                        If Not (IsNumeric(nomcode)) Then
                            Throw New System.ApplicationException($"The general ledger code '{nomcode}' must be a number for Exchequer (processing card trans. ref. {cardTransactionRef}).")
                        End If
                    End If

                    ' Checked only when a receipt will be created: the code must exist in the
                    ' general ledger and be of type 1.
                    If (create_pre_101_cashtrans) Then
                        'ABSEXCH-21658
                        Dim glCode_val As Long
                        Dim ldec_GLCode_int As Integer
                        Dim ac_code As String

                        'Get nominal and physical codes.
                        Dim generalLedger As Object = toolkit.GeneralLedger
                        ' Index 0 is set on the late-bound ledger object; the search returns the
                        ' first code at or after nomcode, so an exact match is tested next.
                        generalLedger.Index = 0
                        Dim GLIndex As Integer
                        GLIndex = generalLedger.GetGreaterThanOrEqual(generalLedger.BuildCodeIndex(nomcode))
                        ' Accepts the code only when the search succeeded and the found code
                        ' equals nomcode as a number, so '0100' matches code 100; the account must
                        ' also have type 1, which the message calls Balance Sheet. And is used
                        ' rather than AndAlso, so the glCode conversion runs even after a failed
                        ' search.
                        If GLIndex = 0 And CLng(generalLedger.glCode) = CLng(Trim(nomcode)) Then
                            If generalLedger.glType <> 1 Then
                                Throw New System.ApplicationException($"The general ledger code '{nomcode}' is not set up in Exchequer as a Balance Sheet (processing card trans. ref. {cardTransactionRef}).")
                            End If
                        Else
                            Throw New System.ApplicationException($"The general ledger code '{nomcode}' for this currency is not set up in Exchequer (processing card trans. ref. {cardTransactionRef}).")
                        End If
                    End If

                End If

                ' Records the ledger the order was placed on, read back from the account object,
                ' for the quote update and the receipt.
                salesOrder.SalesLedgerOrderPlacedOnId = Trim(billingAccount.acCode)

                'If they want delivery name over-written when POSTED (this occurs when posting, not when converted) -
                Dim postDeliveryName As Boolean
                ' Only the exact value '0' turns off posting the delivery name; blank or any other
                ' value turns it on.
                If GetSystemOption("post delivery name") = "0" Then
                    postDeliveryName = False
                Else
                    postDeliveryName = True
                End If

                'Default Job and Analysis Code.
                Dim default_job_code As String
                Dim default_job_analysis_code As String

                default_job_code = salesOrder.DefaultJobCode
                default_job_analysis_code = salesOrder.DefaultJobAnalysisCode


                ' A comparison with '' is True for any non-empty code, so blank job and analysis
                ' codes leave the imported header defaults in place.
                If (default_job_code > "") Then
                    tr_header.thJobCode = default_job_code
                End If

                If (default_job_analysis_code > "") Then
                    tr_header.thAnalysisCode = default_job_analysis_code
                End If


                'Set the order due date if it is available (or use today's date).
                tr_header.thDueDate = orderDueDate.ToString("yyyyMMdd")

                'Set the customer's PO number (if there is one).

                tr_header.thYourRef = salesOrder.CustomerOrderReference

                'If build delivery address from individual address elements ... (ie zone 1 = add1 etc...)
                If postDeliveryName Then
                    tr_header.thDelAddress.Street1 = salesOrder.DeliveryName
                    tr_header.thDelAddress.Street2 = salesOrder.DeliveryAddressLine1
                    tr_header.thDelAddress.Town = salesOrder.DeliveryAddressLine2
                    tr_header.thDelAddress.County = salesOrder.DeliveryAddressLine3
                    tr_header.thDelAddress.PostCode = salesOrder.DeliveryAddressLine4
                Else
                    tr_header.thDelAddress.Street1 = salesOrder.DeliveryAddressLine1
                    tr_header.thDelAddress.Street2 = salesOrder.DeliveryAddressLine2
                    tr_header.thDelAddress.Town = salesOrder.DeliveryAddressLine3
                    tr_header.thDelAddress.County = salesOrder.DeliveryAddressLine4
                    tr_header.thDelAddress.PostCode = salesOrder.DeliveryAddressLine5
                End If

                ' The delivery postcode field is set separately from the five address slots above.
                tr_header.thDeliveryPostcode = salesOrder.DeliveryPostcode

                Dim cou_code As String
                Dim cou_ok As String
                Dim succeed_check As String
                Dim cou_index As Integer
                Dim cou_ansi As String

                ' Home company country code, compared below with the code found for the delivery
                ' country.
                cou_code = companyInfo.CountryCode

                ' The CWED 7.0.7 version only required the country code field to be set
                ' with the Exchequer Country Code. With CWED 8 there is a requirement now
                ' for the Country Index, which is based on the CountryList array. This can
                ' be derived from the Country Code.
                Me.AppObject.GetLogger().WriteLine("Delivery Country: " & salesOrder.DeliveryCountry, LOG_SECTION)

                ' Resolves the delivery country's name to its country code; no match leaves cou_ok
                ' as Nothing.
                Dim countryRequest = $"Countries?$select=CountryCode,CountryName&$filter=CountryName eq '{salesOrder.DeliveryCountry?.Replace("'", "''")}'"
                cou_ok = Me.AppObject.ODataHelper.GetRequest(Of Country)(countryRequest).Value.FirstOrDefault()?.CountryCode

                Me.AppObject.GetLogger().WriteLine("Delivery Code: " & cou_ok, LOG_SECTION)

                Me.AppObject.GetLogger().WriteLine("Version: " & exchAPI_Ver, LOG_SECTION)

                ' CWED 7.0.7 is v700 so should not come down this path.
                If Not String.IsNullOrWhiteSpace(cou_code) Or Not String.IsNullOrWhiteSpace(cou_ok) Or cou_code <> cou_ok Then

                    ' The condition above joins its tests with Or, so it passes whenever either
                    ' code is non-blank or the two differ. For API version 800 or above the code
                    ' is looked up in the setup's country list and the address country is set only
                    ' for an index above 0; from 707 the delivery country name is written into the
                    ' postcode slot; older versions leave the country alone. CLng throws when the
                    ' version string is not numeric.
                    If CLng(exchAPI_Ver) >= 800 Then

                        cou_index = toolkit.SystemSetup.ssCountryList.IndexOf(0, cou_ok)
                        Me.AppObject.GetLogger().WriteLine("Country Index: " & cou_index, LOG_SECTION)

                        If cou_index > 0 Then
                            tr_header.thDelAddress.Country = toolkit.SystemSetup.ssCountryList.clCountry(cou_index)
                        End If

                    ElseIf CLng(exchAPI_Ver) >= 707 Then
                        'We can only store English or 'blank' in the database as anything else will cause problems with
                        'the automatic conversion.
                        tr_header.thDelAddress.PostCode = salesOrder.DeliveryCountry

                    Else
                        'ABSEXCH-21184 Don't store this address country information for other versions of Exchequer.
                    End If

                End If

                'Find the exchange rate which was used for the prices -
                If currencyNumber > 1 Then
                    ' The stored rate is divided by 10000, so 12500 gives 1.25; only currency
                    ' slots above 1 receive a daily rate.
                    tr_header.thDailyRate = CDec(salesOrder.ForeignExchangeRate) / 10000
                End If

                ' Second status check, with the same rule as the first, made just before any line
                ' is written.
                Select Case salesOrder.StatusId
                    Case 2
                        Throw New System.ApplicationException($"This quotation (no. {quoteId}) is already confirmed or the status of this quotation has been modified while processing." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "The order confirmation will be cancelled.")
                    Case Else
                        If salesOrder.StatusId <> status Then
                            Throw New System.ApplicationException($"This quotation (no. {quoteId}) is already confirmed or the status of this quotation has been modified while processing." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "The order confirmation will be cancelled.")
                        End If
                End Select

                'Add a transaction line for each item in the quote
                Dim quoteLineCostCentre As String
                Dim quoteLineDepartment As String

                ' Lines are written in Sequence order; each product line may be followed by BOM
                ' lines or by up to five description lines linked to it.
                For Each salesOrderLine In salesOrder.QuoteLines.OrderBy(Function(ql) ql.Sequence)
                    line = tr_header.thLines.Add

                    ' Non-multi-currency systems leave the line currency as the toolkit set it;
                    ' the others take the header's currency slot.
                    If (toolkit.SystemSetup.ssCurrencyVersion <> TEnterpriseCurrencyVersion.ciVersionNonMC) Then
                        line.tlCurrency = currencyNumber
                    End If

                    ' Description-only lines have no product; a blank or whitespace id becomes ''.
                    productReference = Trim(If(salesOrderLine.ProductItem IsNot Nothing, salesOrderLine.ProductItem.ProductItemId, ""))

                    If String.IsNullOrWhiteSpace(productReference) Then
                        productReference = ""
                    End If
                    ' v6.30.004.010 Set line details from stock item code
                    If (productReference = "") Then
                        ' Description-only lines take the ledger code from 'exch desc only glcode'
                        ' after defaults are imported, so the option overrides whatever
                        ' ImportDefaults set.
                        line.ImportDefaults()
                        line.tlGLCode = glLineNumber
                    Else
                        ' Product lines set the stock code and location first, and defaults are
                        ' imported only after both are in place.
                        line.tlStockCode = productReference

                        ' With locations in use, a blank or '*NOTSET*' line warehouse clears the
                        ' location. Without locations only '*NOTSET*' clears it, and any other
                        ' value, blank included, is copied across.
                        If (exchSumm_UseLocations = True) Then
                            If String.IsNullOrWhiteSpace(salesOrderLine.WarehouseCode) OrElse salesOrderLine.WarehouseCode = "*NOTSET*" Then
                                line.tlLocation = Nothing
                            Else
                                line.tlLocation = salesOrderLine.WarehouseCode
                            End If

                        ElseIf salesOrderLine.WarehouseCode = "*NOTSET*" Then
                            line.tlLocation = Nothing

                        Else
                            line.tlLocation = salesOrderLine.WarehouseCode
                        End If
                    End If
                    ' v5.60 ABSEXCH-7890
                    ' Set the location before reading the stock item -
                    ' v6.30.004.010 This is important because the location in the order can be different to the default location on the
                    ' item record, and we need to take this into account

                    line.ImportDefaults()

                    ' A location still blank after defaults takes the header warehouse chosen
                    ' earlier from the quote, the account or the option.
                    If String.IsNullOrWhiteSpace(line.tlLocation) Then
                        line.tlLocation = warehouseCode
                    End If

                    'Set the line delivery date -
                    If Not salesOrderLine.DeliveryDue.HasValue OrElse salesOrderLine.DeliveryDue < Today Then
                        ' A missing or past delivery date becomes the order due date; the quote
                        ' line object is updated as well as the transaction line.
                        salesOrderLine.DeliveryDue = orderDueDate
                    End If
                    ' Written as yyyyMMdd, the same layout as the header dates.
                    line.tlLineDate = salesOrderLine.DeliveryDue.Value.ToString("yyyyMMdd")

                    ' Convert the qty part at a time.
                    ' v6.30.004.010 Stock has already been loaded in by ImportDefaults
                    Dim qtyMultiplier As Decimal = line.tlQtyMul
                    Dim stockQty As Decimal
                    ' StockConverter turns the quote quantity, with its type, decimals and factor,
                    ' into the Exchequer stock quantity and returns it through stockQty.
                    Dim stockConverter = New StockConverter(toolkit, LOG_SECTION, Me.AppObject)
                    stockConverter.Qty_WeldaVanToExch(productReference,
                                                        salesOrderLine.Quantity,
                                                        salesOrderLine.QuantityType,
                                                        salesOrderLine.QuantityDecimals,
                                                        salesOrderLine.QuantityFactor,
                                                        stockQty)

                    line.tlQty = stockQty
                    ' The discount goes in as a percentage flag holding a fraction, so 12.5 on the
                    ' quote becomes 0.125.
                    line.tlDiscFlag = "%"
                    line.tlDescr = salesOrderLine.Description
                    line.tlDiscount = salesOrderLine.DecimalDiscountPercentage / 100

                    quoteLineCostCentre = ""
                    quoteLineDepartment = ""

                    'Get the cost centre and department code for this transaction line.
                    If exchSumm_UseCCDept = True Then
                        ' Cost centre and department are written only when the helper returns 1
                        ' and the codes are non-blank; otherwise the line keeps its imported
                        ' defaults.
                        If GetCostCentreAndDepartment(toolkit, salesLedgerId, productReference, quoteLineCostCentre, quoteLineDepartment, warehouseCode) = 1 Then
                            If quoteLineCostCentre > "" Then
                                line.tlCostCentre = quoteLineCostCentre
                            End If
                            If quoteLineDepartment > "" Then
                                line.tlDepartment = quoteLineDepartment
                            End If
                        End If
                    End If

                    'The PS Transaction Line price is in the foreign currency of the order,
                    'so just convert it to a string.

                    Dim stockLinePrice As Decimal
                    ' Foreign price and sell decimals are passed to the converter as Long values,
                    ' and it returns the decimal net value for the line.
                    Dim linePrice As Long = salesOrderLine.ForeignCurrencyPrice
                    Dim sellDec As Long = salesOrderLine.ForeignSellDecimals
                    stockConverter.Price_WeldaVanToExch(productReference, linePrice, sellDec, stockLinePrice)
                    line.tlNetValue = stockLinePrice

                    Me.AppObject.GetLogger().WriteLine("Decimal Cost Price: " & salesOrderLine.DecimalCostPrice, LOG_SECTION)

                    ' Cost price is copied straight from the quote line without conversion; both
                    ' values are logged to show what the toolkit stored.
                    line.tlCost = salesOrderLine.DecimalCostPrice

                    Me.AppObject.GetLogger().WriteLine("Transaction Cost Price: " & line.tlCost, LOG_SECTION)


                    'Get the VAT code to use from the Accounts table.  (If account codes are in operation, we should use the code -
                    'for the customer's country rather than the home country code in the Toolkit record.)
                    If salesOrderLine.TaxCode > "" Then
                        ' A quote tax code replaces the imported VAT code before CalcVATAmount
                        ' works out the line's VAT.
                        line.tlVATCode = salesOrderLine.TaxCode
                    End If

                    'Float cast exception with float fix ABSEXCH-23302
                    line.CalcVATAmount()

                    'Cast invalid exception ABSEXCH-18629
                    If UCase(salesOrderLine.TaxCode) <> "I" Then ' Post VAT not included check udf for UK version
                        ldec_VATRate = CDec(salesOrderLine.TaxValue) / 100

                        ' The override applies when VAT by delivery address is on and the quote
                        ' line says zero VAT while the toolkit calculated some. Example: toolkit
                        ' VAT 2.00 is 200 in hundredths against a TaxValue of 0, so the VAT is
                        ' cleared and the line takes the country code, such as 'E' outside the EC.
                        If (accodes = True) And (salesOrderLine.TaxValue <> CLng(line.tlVATAmount * 100)) And salesOrderLine.TaxValue = 0 Then
                            line.tlVATAmount = 0
                            If Not String.IsNullOrWhiteSpace(countryAccCode) Then
                                line.tlVATCode = countryAccCode
                            End If
                        End If
                    Else
                        ' For tax code 'I' the toolkit's VAT is copied back onto the quote line in
                        ' hundredths, so 3.45 becomes 345.
                        salesOrderLine.TaxValue = CLng(line.tlVATAmount * 100)
                    End If

                    ' Running VAT sum over product lines only, taken after any override; after the
                    ' save it becomes the quote's Tax in hundredths.
                    oVatAmount = oVatAmount + line.tlVATAmount

                    ' The quote line id, also the parameter for the per-customer queries below.
                    Dim comments As String = CStr(salesOrderLine.LineId)

                    ' Line-level job and analysis codes replace the header defaults only when
                    ' non-blank.
                    If salesOrderLine.JobCode > "" Then
                        line.tlJobCode = salesOrderLine.JobCode
                    End If

                    If salesOrderLine.JobAnalysisCode > "" Then
                        line.tlAnalysisCode = salesOrderLine.JobAnalysisCode
                    End If

                    ' Per-customer changes made before the product line is saved: a ledger code
                    ' from a SQL expression over the line's extra fields, cost centre and
                    ' department from line or quote extras, a user field from a custom text
                    ' column, all ten line user fields from a resource query, or a cost centre
                    ' from a query keyed by quote id. A Nothing result leaves the field unchanged.
                    If exchequer_customer_name = COMPANY_NAME_VALDANIX Then
                        Dim sqlGetGlCodes As String = "SELECT 
                                                                ISNULL(CAST(IF ISNULL(""dba"".""quote_xtra"".""rber_demoequip"",0) = 1 THEN
		                                                            (SELECT TOP 1
			                                                            ""lookuplistitemdescription""
		                                                            FROM
			                                                            ""dba"".""lookuplistitem""
		                                                            WHERE
			                                                            SUBSTRING(""lookuplistitem"" ,7,3) = ""dba"".""division"".""account_mgr""
                                                                    ORDER BY ""lookuplistitem"")
	                                                            ELSE
		                                                            IF TRIM(ISNULL(CAST((SELECT TOP 1 ""glcode"" FROM ""dba"".""x_rber_sogl_parts_exceptions"" WHERE ""dba"".""x_rber_sogl_parts_exceptions"".""opco"" = ""dba"".""quotelne"".""opco_code"" AND ""dba"".""x_rber_sogl_parts_exceptions"".""prodref"" = ""dba"".""quotelne"".""cn_ref"" ORDER BY ""glcode"") AS INTEGER),-1)) <> -1 THEN 
			                                                            TRIM(ISNULL(CAST((SELECT TOP 1 ""glcode"" FROM ""dba"".""x_rber_sogl_parts_exceptions"" WHERE ""dba"".""x_rber_sogl_parts_exceptions"".""opco"" = ""dba"".""quotelne"".""opco_code"" AND ""dba"".""x_rber_sogl_parts_exceptions"".""prodref"" = ""dba"".""quotelne"".""cn_ref"" ORDER BY ""glcode"") AS INTEGER),-1)) 
		                                                            ELSE 
			                                                            CAST((SELECT TOP 1 ""glcode"" FROM ""dba"".""x_rber_sogl_parts_repairclass"" WHERE ""dba"".""x_rber_sogl_parts_repairclass"".""repairclass"" = ""dba"".""quote_xtra"".""rber_udf5"" ORDER BY ""glcode"") AS INTEGER) 
		                                                            ENDIF 
	                                                            ENDIF AS INTEGER),(SELECT IF ""salesanalysis"" IS NULL THEN ""salesanalysis"" ELSE CAST(""salesanalysis"" AS INTEGER) ENDIF FROM ""dba"".""proditem"" WHERE ""dba"".""proditem"".""opco_code"" = ""dba"".""quotelne"".""opco_code"" AND ""dba"".""proditem"".""prodref"" = ""dba"".""quotelne"".""cn_ref"")) AS ""value""
                                                            FROM
	                                                            ""dba"".""quotelne""
	                                                            JOIN ""dba"".""quote_xtra"" ON ""dba"".""quote_xtra"".""quoteno"" = ""dba"".""quotelne"".""quoteno""
	                                                            JOIN ""dba"".""quotehdr"" ON ""dba"".""quotehdr"".""quoteno"" = ""dba"".""quotelne"".""quoteno""
	                                                            JOIN ""dba"".""contact"" ON ""dba"".""quotehdr"".""contno"" = ""dba"".""contact"".""contno""
	                                                            JOIN ""dba"".""division"" ON ""dba"".""division"".""divno"" = ""dba"".""contact"".""divno""
                                                            WHERE
	                                                            ""dba"".""quotelne"".""lineid"" = ?"

                        ' A Nothing scalar result keeps the ledger code the line already had.
                        Dim valdanixVal = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(sqlGetGlCodes, {salesOrderLine.LineId})
                        If valdanixVal IsNot Nothing Then
                            line.tlGLCode = valdanixVal.ToString()
                        End If
                    ElseIf exchequer_customer_name = COMPANY_NAME_WELVEZA Then
                        ' The line-level value is preferred over the quote-level one, and rows
                        ' where both are blank are filtered out so a blank code never replaces the
                        ' line's existing one.
                        Dim costCentreSql As String = "SELECT 
                                                                ISNULL(""dba"".""quoteline_xtra"".""costcentre"",""dba"".""quote_xtra"".""costcentre"")
                                                            FROM
	                                                            ""dba"".""quoteline_xtra""
                                                                JOIN ""dba"".""quotelne"" ON ""dba"".""quotelne"".""lineid"" = ""dba"".""quoteline_xtra"".""lineid""
                                                                JOIN ""dba"".""quotehdr"" ON ""dba"".""quotehdr"".""quoteno"" = ""dba"".""quotelne"".""quoteno""
	                                                            JOIN ""dba"".""quote_xtra"" ON ""dba"".""quote_xtra"".""quoteno"" = ""dba"".""quotelne"".""quoteno""
                                                            WHERE
                                                                COALESCE(""dba"".""quoteline_xtra"".""costcentre"",""dba"".""quote_xtra"".""costcentre"",'') > '' AND
	                                                            ""dba"".""quoteline_xtra"".""lineid"" = ?"

                        ' Cost centre and department come from two separate queries with the same
                        ' line id.
                        Dim costCentre = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(costCentreSql, {salesOrderLine.LineId})
                        If costCentre IsNot Nothing Then
                            line.tlCostCentre = costCentre.ToString()
                        End If

                        Dim departmentSql As String = "SELECT 
                                                                ISNULL(""dba"".""quoteline_xtra"".""department"",""dba"".""quote_xtra"".""department"")
                                                            FROM
	                                                            ""dba"".""quoteline_xtra""
                                                                JOIN ""dba"".""quotelne"" ON ""dba"".""quotelne"".""lineid"" = ""dba"".""quoteline_xtra"".""lineid""
                                                                JOIN ""dba"".""quotehdr"" ON ""dba"".""quotehdr"".""quoteno"" = ""dba"".""quotelne"".""quoteno""
	                                                            JOIN ""dba"".""quote_xtra"" ON ""dba"".""quote_xtra"".""quoteno"" = ""dba"".""quotelne"".""quoteno""
                                                            WHERE
                                                                COALESCE(""dba"".""quoteline_xtra"".""department"",""dba"".""quote_xtra"".""department"",'') > '' AND
	                                                            ""dba"".""quoteline_xtra"".""lineid"" = ?"

                        Dim department = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(departmentSql, {salesOrderLine.LineId})
                        If department IsNot Nothing Then
                            line.tlDepartment = department.ToString()
                        End If
                    ElseIf exchequer_customer_name = COMPANY_NAME_OBSARIO Then
                        ' The line's first custom text column goes to line user field 9.
                        Dim kampanote2sql As String = "select x_365_custom_text_1 from dba.quoteline_xtra where lineid = ?"
                        Dim kampanote2 = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(kampanote2sql, {salesOrderLine.LineId})
                        If kampanote2 IsNot Nothing Then
                            line.tlUserField9 = kampanote2.ToString()
                        End If
                    ElseIf exchequer_customer_name = COMPANY_NAME_BRABEBEX Then

                        ' Columns 0 to 9 of the first row go in order to line user fields 1 to 10;
                        ' with no row they are left unchanged.
                        Dim exchequer_customer_sql_quoteline As String = My.Resources.SQL_BrabebexQuoteLine
                        Dim reader As IDataReader = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(exchequer_customer_sql_quoteline, {salesOrderLine.LineId})
                        If reader.Read Then

                            line.tlUserField1 = GetString(reader.GetValue(0))
                            line.tlUserField2 = GetString(reader.GetValue(1))
                            line.tlUserField3 = GetString(reader.GetValue(2))
                            line.tlUserField4 = GetString(reader.GetValue(3))
                            line.tlUserField5 = GetString(reader.GetValue(4))
                            line.tlUserField6 = GetString(reader.GetValue(5))
                            line.tlUserField7 = GetString(reader.GetValue(6))
                            line.tlUserField8 = GetString(reader.GetValue(7))
                            line.tlUserField9 = GetString(reader.GetValue(8))
                            line.tlUserField10 = GetString(reader.GetValue(9))


                        End If
                    ElseIf exchequer_customer_name = COMPANY_NAME_DORDATOR Then

                        Dim sqlGetCostCentre As String = My.Resources.SQL_Dordator_UDF
                        ' This query is keyed by the quote id rather than the line id, so every
                        ' line of the order receives the same cost centre.
                        Dim reader As IDataReader = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(sqlGetCostCentre, {salesOrder.QuoteId})
                        If reader.Read Then
                            Dim costCentre As String = GetString(reader.GetValue(0))
                            If (costCentre IsNot Nothing) Then
                                line.tlCostCentre = costCentre
                            End If
                        End If

                    End If


                    'The line object is now valid for saving.
                    line.Save()

                    Dim expl_bom As Boolean
                    Dim bom_control_file As String
                    ' Read once per line but served from the option cache after the first read.
                    bom_control_file = GetSystemOption("explode bom on exchequer orders")
                    expl_bom = False

                    'Check if the bill of materials needs exploding.
                    If bom_control_file = "1" Then
                        If Trim(line.tlStockCode) <> "" Then
                            ' BOM explosion needs the option '1', a stock code and a stock type of
                            ' '3'; once exploded, the extended-description lines below are skipped
                            ' so they are not repeated for each component.
                            If CStr(line.tlStockCodeI.stType) = "3" Then
                                line.ExplodeBOM()
                                expl_bom = True
                            End If
                        End If
                    End If

                    'Make sure the description only lines are added to the correct BoM.
                    Dim line_ID As Long
                    ' Link id for the description lines: the stock folio for product lines, the
                    ' line's own folio for description-only lines.
                    If productReference <> "" Then
                        line_ID = line.tlStockCodeI.stFolioNum
                    Else
                        line_ID = line.tlFolioNum
                    End If

                    Dim tlLineType As Integer
                    ' Description lines copy the parent line's type.
                    tlLineType = line.tlLineType

                    ' only add (potentially) multiple description lines from the description
                    ' if we have NOT already done a bom explosion,
                    ' otherwise they get repeated for each item in the BoM!
                    If expl_bom = True Or salesOrderLine.ExtendedDescription = "" Then
                    Else
                        Dim remaining_desc As String
                        remaining_desc = salesOrderLine.ExtendedDescription
                        Dim line_counter As Integer
                        line_counter = 1
                        Dim follow_desc As String
                        Dim charPos As Integer

                        Dim allDescLines = New List(Of String)()

                        AppObject.GetLogger().WriteLine("Extended Description: " & remaining_desc, LOG_SECTION)

                        ' Cuts the extended description into chunks of at most 55 characters and
                        ' keeps up to five. A newline within the first 55 characters ends the
                        ' chunk just after it; with no newline the text is cut at 55; with a
                        ' newline further on, the chunk breaks after the last space in the first
                        ' 55 unless character 56 is already a space. Example: 70 characters
                        ' without a newline give chunks of 55 and 15.
                        Do While remaining_desc.Length > 0
                            charPos = remaining_desc.IndexOf(Chr(10))
                            AppObject.GetLogger().WriteLine("New Line Index: " & charPos.ToString(), LOG_SECTION)

                            ' Example: a newline at index 60 and the last early space at index 40
                            ' give a 41-character chunk ending in that space, and the rest starts
                            ' at index 41; with no space at all the chunk is a hard cut of 55.
                            If charPos > 54 Then
                                follow_desc = Left(remaining_desc, 55)
                                If Left(remaining_desc.Substring(55), 1) = " " Then
                                    remaining_desc = remaining_desc.Substring(55)
                                Else
                                    charPos = follow_desc.LastIndexOf(" ")
                                    If charPos < 0 Then
                                        follow_desc = Left(follow_desc, 55)
                                        remaining_desc = remaining_desc.Substring(55)
                                    Else
                                        follow_desc = Left(follow_desc, charPos + 1)
                                        remaining_desc = remaining_desc.Substring(follow_desc.Length)
                                    End If
                                End If
                                AppObject.GetLogger().WriteLine("Longer than a single line: " & follow_desc, LOG_SECTION)
                            ElseIf charPos < 0 Then
                                follow_desc = Left(remaining_desc, 55)
                                remaining_desc = If(remaining_desc.Length > 55, remaining_desc.Substring(55), "")
                                AppObject.GetLogger().WriteLine("no new line: " & follow_desc, LOG_SECTION)
                            Else
                                ' The newline stays at the end of the chunk, so a newline at index
                                ' 10 gives an 11-character chunk.
                                follow_desc = Left(remaining_desc, charPos + 1)
                                remaining_desc = remaining_desc.Substring(charPos + 1)
                                AppObject.GetLogger().WriteLine("new line in range: " & follow_desc, LOG_SECTION)
                            End If

                            ' For one customer, carriage returns and line feeds are removed from
                            ' each chunk.
                            If exchequer_customer_name = COMPANY_NAME_IXVEVIO Then
                                follow_desc = follow_desc.Replace(vbCr, "").Replace(vbLf, "")
                            End If

                            allDescLines.Add(follow_desc)

                            ' Stops after the fifth chunk, and any text left over is dropped.
                            If allDescLines.Count >= 5 Then
                                AppObject.GetLogger().WriteLine("too many lines", LOG_SECTION)
                                Exit Do
                            End If
                        Loop

                        For Each descLine In allDescLines
                            ' Each chunk becomes a new line that is saved at once; it gets zero
                            ' quantity and no discount and is tied to its parent through
                            ' tlBOMKitLink.
                            line = tr_header.thLines.Add

                            line.ImportDefaults()

                            line.tlLineType = tlLineType
                            line.tlDescr = descLine
                            line.tlBOMKitLink = line_ID
                            line.tlQty = 0.0
                            line.tlDiscount = 0.0
                            line.tlDiscFlag = ""

                            AppObject.GetLogger().WriteLine("Adding Line: " & descLine, LOG_SECTION)

                            line.Save()

                            line_counter = line_counter + 1
                        Next

                    End If

                    ' Second round of per-customer changes, made after the product line and any
                    ' description lines were saved; it acts on the object that line currently
                    ' refers to, which is the last description line when any were added.
                    If exchequer_customer_name = COMPANY_NAME_VALDANIX Then
                        Dim sqlGetGlCodes As String = "SELECT 
                                                                ISNULL(CAST(IF ISNULL(""dba"".""quote_xtra"".""rber_demoequip"",0) = 1 THEN
		                                                            (SELECT TOP 1
			                                                            ""lookuplistitemdescription""
		                                                            FROM
			                                                            ""dba"".""lookuplistitem""
		                                                            WHERE
			                                                            SUBSTRING(""lookuplistitem"" ,7,3) = ""dba"".""division"".""account_mgr""
                                                                    ORDER BY ""lookuplistitem"")
	                                                            ELSE
		                                                            IF TRIM(ISNULL(CAST((SELECT TOP 1 ""glcode"" FROM ""dba"".""x_rber_sogl_parts_exceptions"" WHERE ""dba"".""x_rber_sogl_parts_exceptions"".""prodref"" = ""dba"".""quotelne"".""cn_ref"" ORDER BY ""glcode"") AS INTEGER),-1)) <> -1 THEN 
			                                                            TRIM(ISNULL(CAST((SELECT TOP 1 ""glcode"" FROM ""dba"".""x_rber_sogl_parts_exceptions"" WHERE ""dba"".""x_rber_sogl_parts_exceptions"".""prodref"" = ""dba"".""quotelne"".""cn_ref"" ORDER BY ""glcode"") AS INTEGER),-1)) 
		                                                            ELSE 
			                                                            CAST((SELECT TOP 1 ""glcode"" FROM ""dba"".""x_rber_sogl_parts_repairclass"" WHERE ""dba"".""x_rber_sogl_parts_repairclass"".""repairclass"" = ""dba"".""quote_xtra"".""rber_udf5"" ORDER BY ""glcode"") AS INTEGER) 
		                                                            ENDIF 
	                                                            ENDIF AS INTEGER),(SELECT IF ""salesanalysis"" IS NULL THEN ""salesanalysis"" ELSE CAST(""salesanalysis"" AS INTEGER) ENDIF FROM ""dba"".""proditem"" WHERE ""dba"".""proditem"".""prodref"" = ""dba"".""quotelne"".""cn_ref"")) AS ""value""
                                                            FROM
	                                                            ""dba"".""quotelne""
	                                                            JOIN ""dba"".""quote_xtra"" ON ""dba"".""quote_xtra"".""quoteno"" = ""dba"".""quotelne"".""quoteno""
	                                                            JOIN ""dba"".""quotehdr"" ON ""dba"".""quotehdr"".""quoteno"" = ""dba"".""quotelne"".""quoteno""
	                                                            JOIN ""dba"".""contact"" ON ""dba"".""quotehdr"".""contno"" = ""dba"".""contact"".""contno""
	                                                            JOIN ""dba"".""division"" ON ""dba"".""division"".""divno"" = ""dba"".""contact"".""divno""
                                                            WHERE
	                                                            ""dba"".""quotelne"".""lineid"" = ?"

                        Dim valdanixVal = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(sqlGetGlCodes, {salesOrderLine.LineId})
                        If valdanixVal IsNot Nothing Then
                            line.tlGLCode = valdanixVal.ToString()
                        End If
                    ElseIf exchequer_customer_name = COMPANY_NAME_AIRFLOW Then
                        Dim costCentreSql As String = "SELECT 
                                                                ISNULL(""dba"".""quoteline_xtra"".""costcentre"",""dba"".""quote_xtra"".""costcentre"")
                                                            FROM
	                                                            ""dba"".""quoteline_xtra""
                                                                JOIN ""dba"".""quotelne"" ON ""dba"".""quotelne"".""lineid"" = ""dba"".""quoteline_xtra"".""lineid""
                                                                JOIN ""dba"".""quotehdr"" ON ""dba"".""quotehdr"".""quoteno"" = ""dba"".""quotelne"".""quoteno""
	                                                            JOIN ""dba"".""quote_xtra"" ON ""dba"".""quote_xtra"".""quoteno"" = ""dba"".""quotelne"".""quoteno""
                                                            WHERE
                                                                COALESCE(""dba"".""quoteline_xtra"".""costcentre"",""dba"".""quote_xtra"".""costcentre"",'') > '' AND
	                                                            ""dba"".""quoteline_xtra"".""lineid"" = ?"

                        Dim costCentre = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(costCentreSql, {salesOrderLine.LineId})
                        If costCentre IsNot Nothing Then
                            line.tlCostCentre = costCentre.ToString()
                        End If

                        ' For this customer, a line still without a location is given the literal
                        ' 'WH1'.
                        If String.IsNullOrWhiteSpace(line.tlLocation) Then
                            line.tlLocation = "WH1"
                        End If

                        Dim departmentSql As String = "SELECT 
                                                                ISNULL(""dba"".""quoteline_xtra"".""department"",""dba"".""quote_xtra"".""department"")
                                                            FROM
	                                                            ""dba"".""quoteline_xtra""
                                                                JOIN ""dba"".""quotelne"" ON ""dba"".""quotelne"".""lineid"" = ""dba"".""quoteline_xtra"".""lineid""
                                                                JOIN ""dba"".""quotehdr"" ON ""dba"".""quotehdr"".""quoteno"" = ""dba"".""quotelne"".""quoteno""
	                                                            JOIN ""dba"".""quote_xtra"" ON ""dba"".""quote_xtra"".""quoteno"" = ""dba"".""quotelne"".""quoteno""
                                                            WHERE
                                                                COALESCE(""dba"".""quoteline_xtra"".""department"",""dba"".""quote_xtra"".""department"",'') > '' AND
	                                                            ""dba"".""quoteline_xtra"".""lineid"" = ?"

                        Dim department = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(departmentSql, {salesOrderLine.LineId})
                        If department IsNot Nothing Then
                            line.tlDepartment = department.ToString()
                        End If
                    ElseIf exchequer_customer_name = COMPANY_NAME_FLINT Then
                        ' Fixed codes written for this customer: cost centre 'DEP' and department
                        ' 'AAA'.
                        Dim exchGLCode As String = "AAA"
                        Dim exchDept = "DEP"
                        line.tlCostCentre = exchDept.ToString()
                        line.tlDepartment = exchGLCode.ToString()
                    End If
                Next
                ' A delivery charge adds one more line with quantity 1 and the quote's charge
                ' value. Its VAT code and amount are taken from the quote, not calculated, and are
                ' not added to oVatAmount.
                If Not String.IsNullOrWhiteSpace(salesOrder.DeliveryChargeProductItemId) Then
                    Dim deliveryLine As Enterprise04.ITransactionLine = tr_header.thLines.Add

                    If toolkit.SystemSetup.ssCurrencyVersion <> TEnterpriseCurrencyVersion.ciVersionNonMC Then
                        deliveryLine.tlCurrency = currencyNumber
                    End If

                    deliveryLine.tlStockCode = salesOrder.DeliveryChargeProductItemId

                    ' Defaults are imported after the stock code is set and before the location
                    ' fallback, the same order the product lines use.
                    deliveryLine.ImportDefaults()

                    If String.IsNullOrWhiteSpace(deliveryLine.tlLocation) Then
                        deliveryLine.tlLocation = warehouseCode
                    End If

                    deliveryLine.tlDescr = salesOrder.DeliveryChargeDescription

                    ' Convert the qty part at a time.
                    deliveryLine.tlQty = 1

                    deliveryLine.tlNetValue = salesOrder.DeliveryChargeValue

                    If Not String.IsNullOrWhiteSpace(salesOrder.DeliveryChargeTaxCode) Then
                        deliveryLine.tlVATCode = salesOrder.DeliveryChargeTaxCode
                    End If

                    ' The quote's delivery VAT amount is assigned directly, with no CalcVATAmount
                    ' call.
                    deliveryLine.tlVATAmount = salesOrder.DeliveryChargeTaxValue

                    If exchequer_customer_name = COMPANY_NAME_FLINT Then
                        Dim exchGLCode As String = "AAA"
                        Dim exchDept = "DEP"
                        deliveryLine.tlCostCentre = exchDept.ToString()
                        deliveryLine.tlDepartment = exchGLCode.ToString()
                    End If
                    deliveryLine.tlDiscount = 0.0

                    'The line object is now valid for saving.
                    deliveryLine.Save()

                End If

                ' Header-level per-customer fields, all set before the single header save.
                If exchequer_customer_name = COMPANY_NAME_OBSARIO Then
                    If salesOrder.OrderDueDate IsNot Nothing Then
                        'The due date is required as part of the RH_date line to make the display better on docs.
                        'Exch udf 1
                        tr_header.thUserField1 = salesOrder.OrderDueDate.Value.ToString("dd/MM/yyyy")
                    End If

                    'If no county then set to delivery country
                    'Exch udf 2
                    Dim sql_alt_del_postcode As String = If(String.IsNullOrWhiteSpace(salesOrder.DeliveryAddressLine4), salesOrder.DeliveryCountry, salesOrder.DeliveryAddressLine4)
                    If sql_alt_del_postcode IsNot Nothing Then
                        tr_header.thDelAddress.County = sql_alt_del_postcode
                    End If
                    'Set exch udf 3 to the alternate telephone
                    'Set exch udf 5 to the alternate invoice date
                    'Get value for exch udf 3 and exch udf 5 from PSCRM Quotexrtra table
                    Dim request As String = $"?$select=QuoteId,AlternateInvoiceDate,AlternateTelephone"
                    ' Quote extras fetched by quote id; the telephone fills user field 3 and the
                    ' invoice date, as dd/MM/yyyy, fills user field 5.
                    Dim quoteExtra As ObsarioQuoteXtra = Me.AppObject.ODataHelper.GetRequest(Of ObsarioQuoteXtra)("QuoteXtras", salesOrder.QuoteId, request).Value.FirstOrDefault()

                    If quoteExtra IsNot Nothing Then
                        tr_header.thUserField3 = quoteExtra.AlternateTelephone
                        If quoteExtra.AlternateInvoiceDate IsNot Nothing Then
                            tr_header.thUserField5 = quoteExtra.AlternateInvoiceDate.Value.ToString("dd/MM/yyyy")
                        End If
                    End If

                ElseIf exchequer_customer_name = COMPANY_NAME_RENMETOR Then
                    ' The delivery postcode replaces the address slot and the division name goes
                    ' to user field 10.
                    tr_header.thDelAddress.PostCode = salesOrder.DeliveryPostcode
                    tr_header.thUserField10 = salesOrder.Division.Name

                    Dim contact_add As String
                    contact_add = "SELECT isnull(dba.sledger.onstop,0) as onstop,
                                            cast(isnull(dba.sledger_xtra.rber_acuserdef2, '') as varchar(30)) as ac_userdef2,
                                            dba.sledger_xtra.rber_acarea,
                                            dba.sledger_xtra.rber_acuserDef1,
                                            dba.sledger_xtra.rber_actheiracc
                                                FROM dba.contact,   
                                                     dba.division,   
                                                     dba.quotehdr,   
                                                     dba.sledger,   
                                                     dba.sledger_xtra  
                                               WHERE ( dba.division.divno = dba.contact.divno ) and  
                                                     ( dba.quotehdr.contno = dba.contact.contno ) and  
                                                     ( dba.sledger_xtra.opco = dba.sledger.opco ) and  
                                                     ( dba.sledger_xtra.sledgerid = dba.sledger.sledgerid ) and  
                                                     ( dba.sledger.sledgerid = dba.division.oprano ) and  
                                                     (( dba.quotehdr.quoteno = ?))"
                    ' Reads the ledger's onstop flag, defaulted to 0, into the hold flag and four
                    ' ledger extras into user fields 9, 1, 2 and 4; the result of Read is not
                    ' tested, so with no row the field reads raise an exception.
                    Using reader As IDataReader = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(contact_add, New Object() {salesOrder.QuoteId})
                        reader.Read()
                        tr_header.thHoldFlag = reader("onstop")
                        tr_header.thUserField9 = reader("ac_userdef2").ToString()
                        tr_header.thUserField1 = reader("rber_acarea").ToString()
                        tr_header.thUserField2 = reader("rber_acuserDef1").ToString()
                        tr_header.thUserField4 = reader("rber_actheiracc").ToString()

                        reader.Close()
                    End Using
                ElseIf exchequer_customer_name = COMPANY_NAME_RALDATRO Then
                    If salesOrder.Description <> "" Then
                        'add name on label to exch udf 1
                        tr_header.thUserField1 = salesOrder.Description
                    End If
                ElseIf exchequer_customer_name = COMPANY_NAME_TELBETIA Then
                    ' The salesperson's user name and the lead source description each fall back
                    ' to 'Web' when their join finds nothing, and go to user fields 1 and 2.
                    Dim userName As String = "SELECT isnull(""user"".username,'Web') as value 
                                                FROM dba.quotehdr LEFT OUTER JOIN dba.""user"" ON dba.quotehdr.salesperson = ""user"".usercode 
                                                WHERE dba.quotehdr.quoteno = ?"
                    Dim leadSource As String = "SELECT  isnull(dba.leadsrc.srcdesc,'Web') as value 
                                                FROM dba.quotehdr LEFT OUTER JOIN dba.leadsrc ON dba.quotehdr.enquirysource = dba.leadsrc.leadsrccd     
                                                WHERE dba.quotehdr.quoteno = ?"


                    Dim nameResult As Object = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(userName, {salesOrder.QuoteId})
                    Dim sourceResult As Object = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(leadSource, {salesOrder.QuoteId})

                    If nameResult IsNot Nothing Then
                        tr_header.thUserField1 = nameResult.ToString()
                    End If
                    If sourceResult IsNot Nothing Then
                        tr_header.thUserField2 = sourceResult.ToString()
                    End If
                ElseIf exchequer_customer_name = COMPANY_NAME_VALDANIX Then
                    Dim sql_udf3 As String
                    sql_udf3 = "SELECT 
                                                        ""dba"".""quote_xtra"".""rber_udf3""      
                                                     FROM
	                                                    ""dba"".""quote_xtra""
                                                     WHERE
	                                                    ""dba"".""quote_xtra"".""quoteno"" = ?"

                    ' Three separate scalar queries on the quote extras fill user fields 3, 5 and
                    ' 6; each Nothing result leaves its field unchanged.
                    Dim udf3val = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(sql_udf3, {salesOrder.QuoteId})
                    If udf3val IsNot Nothing Then
                        tr_header.thUserField3 = udf3val.ToString()
                    End If

                    Dim sql_udf5 As String
                    sql_udf5 = "SELECT 
                                                        ""dba"".""quote_xtra"".""rber_udf5""            
                                                     FROM
	                                                    ""dba"".""quote_xtra""
                                                     WHERE
	                                                    ""dba"".""quote_xtra"".""quoteno"" = ?"

                    Dim udf5val = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(sql_udf5, {salesOrder.QuoteId})
                    If udf5val IsNot Nothing Then
                        tr_header.thUserField5 = udf5val.ToString()
                    End If
                    Dim sql_udf6 As String
                    sql_udf6 = "SELECT 
                                                        ""dba"".""quote_xtra"".""rber_udf6""            
                                                     FROM
	                                                    ""dba"".""quote_xtra""
                                                     WHERE
	                                                    ""dba"".""quote_xtra"".""quoteno"" = ?"

                    Dim udf6val = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(sql_udf6, {salesOrder.QuoteId})
                    If udf6val IsNot Nothing Then
                        tr_header.thUserField6 = udf6val.ToString()
                    End If
                ElseIf exchequer_customer_name = COMPANY_NAME_SPACE_CATERING Then
                    Dim pm As String = "SELECT isnull(pm.description, '') as value FROM dba.quotehdr
                                                JOIN dba.lead_xtra as lx ON quotehdr.leadno = lx.leadno
                                                JOIN dba.x_rber_cl_projectmanager as pm ON lx.project_manager = pm.code
                                                WHERE quotehdr.quoteno = ?"
                    Dim salesManager As String = "SELECT isnull(username, '') as value FROM dba.quotehdr q join ""dba"".""user"" u on q.orderedby = u.usercode  WHERE q.quoteno = ?"
                    Dim bookingSize As String = "select sizedesc from dba.quotehdr 
                                                join dba.lead on quotehdr.leadno = lead.leadno 
                                                join dba.leadsize on lead.leadsizecd = leadsize.leadsizecd 
                                                WHERE quotehdr.quoteno = ?"

                    ' Project manager, sales manager and booking size go to user fields 6, 7 and
                    ' 8.
                    Dim pmVal = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(pm, {salesOrder.QuoteId})
                    Dim salesManagerVal = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(salesManager, {salesOrder.QuoteId})
                    Dim bookingSizeVal = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(bookingSize, {salesOrder.QuoteId})

                    If pmVal IsNot Nothing Then
                        tr_header.thUserField6 = pmVal.ToString()
                    End If

                    If salesManagerVal IsNot Nothing Then
                        tr_header.thUserField7 = salesManagerVal.ToString()
                    End If

                    If bookingSizeVal IsNot Nothing Then
                        tr_header.thUserField8 = bookingSizeVal.ToString()
                    End If

                    ' The quote id is also written as text to user field 5.
                    tr_header.thUserField5 = salesOrder.QuoteId.ToString()

                ElseIf exchequer_customer_name = COMPANY_NAME_AIRFLOW Then

                    Dim postcodeSql As String
                    postcodeSql = "SELECT ""dba"".""quotehdr"".""deliverypostcode"" 
                                                            FROM  ""dba"".""contact"",   
                                                                  ""dba"".""division"",   
                                                                  ""dba"".""quotehdr""  
                                                            WHERE ""dba"".""division"".""divno"" = ""dba"".""contact"".""divno"" and  
                                                                  ""dba"".""quotehdr"".""contno"" = ""dba"".""contact"".""contno"" and  
                                                                  ""dba"".""quotehdr"".""quoteno"" = ?"

                    ' Returns the division's ledger id, matched on the division's operating
                    ' company, for the quote's contact.
                    Dim warehouseId As String
                    warehouseId = "  SELECT ""dba"".""division"".""oprano"" as ""value""  
        
    FROM ""dba"".""division"" 
								JOIN ""dba"".""sledger"" ON ""dba"".""sledger"".""sledgerid"" = ""dba"".""division"".""oprano"" AND ""dba"".""division"".""opcompany"" = ""dba"".""sledger"".""opco""
								JOIN ""dba"".""contact"" ON ""dba"".""division"".""divno"" = ""dba"".""contact"".""divno""
								JOIN ""dba"".""quotehdr"" ON ""dba"".""contact"".""contno"" = ""dba"".""quotehdr"".""contno"" 

WHERE ""dba"".""quotehdr"".""quoteno"" = ?"

                    ' The quote header's delivery postcode replaces the address postcode, and the
                    ' ledger id from the query above goes to user field 5.
                    Dim postcodeVal = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(postcodeSql, {salesOrder.QuoteId})
                    Dim warehouseVal = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(warehouseId, {salesOrder.QuoteId})

                    If postcodeVal IsNot Nothing Then
                        tr_header.thDelAddress.PostCode = postcodeVal.ToString()
                    End If

                    If warehouseVal IsNot Nothing Then
                        tr_header.thUserField5 = warehouseVal.ToString()
                    End If

                ElseIf exchequer_customer_name = COMPANY_NAME_EVVEREL Then
                    ' Columns 0 to 3 of the first row go to user fields 1, 3, 4 and 6.
                    Dim sqlGetUdf1 As String = My.Resources.SQL_EvveRel_UDF
                    Dim reader As IDataReader = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(sqlGetUdf1, {salesOrder.QuoteId})
                    If reader.Read Then
                        tr_header.thUserField1 = GetString(reader.GetValue(0))
                        tr_header.thUserField3 = GetString(reader.GetValue(1))
                        tr_header.thUserField4 = GetString(reader.GetValue(2))
                        tr_header.thUserField6 = GetString(reader.GetValue(3))
                    End If
                ElseIf exchequer_customer_name = COMPANY_NAME_DRAVAREX Then
                    ' Columns 0 to 7 of the first row go to user fields 1, 2, 3, 6, 7, 8, 9 and
                    ' 10.
                    Dim sqlGetUdf1 As String = My.Resources.SQL_DravaRex_UDF
                    Dim reader As IDataReader = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(sqlGetUdf1, {salesOrder.QuoteId})
                    If reader.Read Then
                        tr_header.thUserField1 = GetString(reader.GetValue(0))
                        tr_header.thUserField2 = GetString(reader.GetValue(1))
                        tr_header.thUserField3 = GetString(reader.GetValue(2))
                        tr_header.thUserField6 = GetString(reader.GetValue(3))
                        tr_header.thUserField7 = GetString(reader.GetValue(4))
                        tr_header.thUserField8 = GetString(reader.GetValue(5))
                        tr_header.thUserField9 = GetString(reader.GetValue(6))
                        tr_header.thUserField10 = GetString(reader.GetValue(7))
                    End If
                ElseIf exchequer_customer_name = COMPANY_NAME_TELNOMEX Then
                    'Set Exch UDF 2 to PSCRM SO name - single text field (CRM)
                    Dim sqlGetUdf1 As String = My.Resources.SQL_Telnomex_UDF
                    ' Column 0 of the first row goes to user field 2.
                    Dim reader As IDataReader = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(sqlGetUdf1, {salesOrder.QuoteId})
                    If reader.Read Then
                        tr_header.thUserField2 = GetString(reader.GetValue(0))
                    End If
                ElseIf exchequer_customer_name = COMPANY_NAME_FLINT Then
                    ' Columns 0 to 6 of the first row fill user fields 1 to 7. GetString never
                    ' returns Nothing, so each IsNot Nothing test passes and blank columns write
                    ' ''. Column 7 is read here too, and the same query runs again after saving to
                    ' build notes.
                    Dim sqlGetUDF As String = My.Resources.SQL_FLINT_UDF
                    Dim reader As IDataReader = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(sqlGetUDF, {salesOrder.QuoteId})
                    Dim exchCost As String
                    Dim exchQty As String
                    Dim exchDesc As String
                    Dim exchProduct As String
                    Dim exchUDF5 As String
                    Dim exchUDF6 As String
                    Dim exchUDF7 As String
                    Dim exchClient_email As String
                    Dim exchClient_phone As String
                    Dim exchClient_Cost As String
                    Dim exchOperator_1 As String
                    Dim exchOperator_2 As String
                    Dim exchOperator_3 As String

                    If reader.Read Then
                        exchProduct = GetString(reader.GetValue(0))
                        exchDesc = GetString(reader.GetValue(1))
                        exchCost = GetString(reader.GetValue(2))
                        exchQty = GetString(reader.GetValue(3))
                        exchUDF5 = GetString(reader.GetValue(4))
                        exchUDF6 = GetString(reader.GetValue(5))
                        exchUDF7 = GetString(reader.GetValue(6))
                        exchClient_email = GetString(reader.GetValue(7))

                        If exchProduct IsNot Nothing Then
                            tr_header.thUserField1 = exchProduct.ToString()
                        End If
                        If exchDesc IsNot Nothing Then
                            tr_header.thUserField2 = exchDesc.ToString()
                        End If
                        If exchCost IsNot Nothing Then
                            tr_header.thUserField3 = exchCost.ToString()
                        End If
                        If exchQty IsNot Nothing Then
                            tr_header.thUserField4 = exchQty.ToString()
                        End If
                        If exchUDF5 IsNot Nothing Then
                            tr_header.thUserField5 = exchUDF5.ToString()
                        End If
                        If exchUDF6 IsNot Nothing Then
                            tr_header.thUserField6 = exchUDF6.ToString()
                        End If
                        If exchUDF7 IsNot Nothing Then
                            tr_header.thUserField7 = exchUDF7.ToString()
                        End If
                    End If
                ElseIf exchequer_customer_name = COMPANY_NAME_VELLERIX Then
                    Dim sqlGetUdf1 As String = My.Resources.SQL_Vellerix_SalesOrder_UDF
                    Dim reader As IDataReader = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(sqlGetUdf1, {salesOrder.QuoteId})
                    ' Column 0 of the first row goes to header user field 2.
                    If reader.Read Then
                        tr_header.thUserField2 = GetString(reader.GetValue(0))
                    End If
                ElseIf exchequer_customer_name = COMPANY_NAME_VALROVO Then
                    Dim exchGLCode As String = "088"
                    Dim exchGLCodeProliac As String = "091"
                    ' Columns 0 and 1 of the first row go to header user fields 1 and 2.
                    Dim sqlGetUdf1 As String = My.Resources.SQL_VALROVO_UDF
                    Dim reader As IDataReader = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(sqlGetUdf1, {salesOrder.QuoteId})
                    If reader.Read Then
                        tr_header.thUserField1 = GetString(reader.GetValue(0))
                        tr_header.thUserField2 = GetString(reader.GetValue(1))
                    End If

                ElseIf exchequer_customer_name = COMPANY_NAME_BRABEBEX Then

                    ' Columns 0 to 9 are written to the user fields of the object that line
                    ' currently refers to, not to the header.
                    Dim exchequer_customer_sql_quoteline As String = My.Resources.SQL_BrabebexQuote
                    Dim reader As IDataReader = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(exchequer_customer_sql_quoteline, {salesOrder.QuoteId})
                    If reader.Read Then

                        line.tlUserField1 = GetString(reader.GetValue(0))
                        line.tlUserField2 = GetString(reader.GetValue(1))
                        line.tlUserField3 = GetString(reader.GetValue(2))
                        line.tlUserField4 = GetString(reader.GetValue(3))
                        line.tlUserField5 = GetString(reader.GetValue(4))
                        line.tlUserField6 = GetString(reader.GetValue(5))
                        line.tlUserField7 = GetString(reader.GetValue(6))
                        line.tlUserField8 = GetString(reader.GetValue(7))
                        line.tlUserField9 = GetString(reader.GetValue(8))
                        line.tlUserField10 = GetString(reader.GetValue(9))


                    End If

                ElseIf exchequer_customer_name = COMPANY_NAME_IXVEVIO Then
                    ' Columns 0 to 3 fill user fields 1, 7, 8 and 9, and column 4 replaces the
                    ' delivery postcode.
                    Dim exchequer_customer_sql_quoteline As String = My.Resources.SQL_Ixvevio_QuoteUDF
                    Dim reader As IDataReader = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(exchequer_customer_sql_quoteline, {salesOrder.QuoteId})
                    If reader.Read Then
                        tr_header.thUserField1 = GetString(reader.GetValue(0))
                        tr_header.thUserField7 = GetString(reader.GetValue(1))
                        tr_header.thUserField8 = GetString(reader.GetValue(2))
                        tr_header.thUserField9 = GetString(reader.GetValue(3))
                        tr_header.thDelAddress.PostCode = GetString(reader.GetValue(4))
                    End If

                ElseIf exchequer_customer_name = COMPANY_NAME_TORVETEC Then
                    ' The quote's delivery postcode replaces the address postcode slot.
                    tr_header.thDelAddress.PostCode = salesOrder.DeliveryPostcode

                ElseIf exchequer_customer_name = COMPANY_NAME_STANDARD Then
                    ' Each row names a header user field in column 0 and gives its value in column
                    ' 1. Names other than thUserField1 to thUserField10 are ignored, and a later
                    ' row for the same field overwrites an earlier one.
                    Dim sqlGetUdf1 As String = My.Resources.SQL_Standard_header_UDF
                    Dim reader As IDataReader = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(sqlGetUdf1, {salesOrder.QuoteId})

                    While reader.Read
                        If (GetString(reader.GetValue(0)) = "thUserField1") Then
                            tr_header.thUserField1 = GetString(reader.GetValue(1))
                        End If
                        If (GetString(reader.GetValue(0)) = "thUserField2") Then
                            tr_header.thUserField2 = GetString(reader.GetValue(1))
                        End If
                        If (GetString(reader.GetValue(0)) = "thUserField3") Then
                            tr_header.thUserField3 = GetString(reader.GetValue(1))
                        End If
                        If (GetString(reader.GetValue(0)) = "thUserField4") Then
                            tr_header.thUserField4 = GetString(reader.GetValue(1))
                        End If
                        If (GetString(reader.GetValue(0)) = "thUserField5") Then
                            tr_header.thUserField5 = GetString(reader.GetValue(1))
                        End If
                        If (GetString(reader.GetValue(0)) = "thUserField6") Then
                            tr_header.thUserField6 = GetString(reader.GetValue(1))
                        End If
                        If (GetString(reader.GetValue(0)) = "thUserField7") Then
                            tr_header.thUserField7 = GetString(reader.GetValue(1))
                        End If
                        If (GetString(reader.GetValue(0)) = "thUserField8") Then
                            tr_header.thUserField8 = GetString(reader.GetValue(1))
                        End If
                        If (GetString(reader.GetValue(0)) = "thUserField9") Then
                            tr_header.thUserField9 = GetString(reader.GetValue(1))
                        End If
                        If (GetString(reader.GetValue(0)) = "thUserField10") Then
                            tr_header.thUserField10 = GetString(reader.GetValue(1))
                        End If
                    End While
                End If

                Dim trans_save_status As Integer
                ' Saves the header together with its lines; 0 means success, and every later step
                ' depends on that result.
                trans_save_status = tr_header.Save(True)

                If trans_save_status = 0 Then
                    'The new order has been saved.

                    'Process any notes added.

                    Dim note_no As Integer
                    Dim note_4 As String
                    Dim note_5 As String
                    Dim trOrderRef As String
                    Dim find_ok As Long

                    ' The saved order's own reference, used to find the stored record again before
                    ' notes are added.
                    trOrderRef = tr_header.thOurRef

                    'Notes will now be used to store delivery instructions

                    If Len(salesOrder.DeliveryNotes1) > 0 Then
                        note_4 = salesOrder.DeliveryNotes1
                        If Len(salesOrder.DeliveryNotes2) > 0 Then
                            note_5 = salesOrder.DeliveryNotes2
                        Else
                            note_5 = ""
                        End If
                    ElseIf Len(salesOrder.DeliveryNotes2) > 0 Then
                        note_4 = salesOrder.DeliveryNotes2
                        note_5 = ""
                    Else
                        note_4 = ""
                        note_5 = ""
                    End If

                    If Len(note_4) > 0 Then
                        ' Notes are attached to the record found again by 'our reference', not to
                        ' tr_header; if that search fails, no note is added.
                        exchTransaction.Index = TTransactionIndex.thIdxOurRef
                        find_ok = exchTransaction.GetEqual(exchTransaction.BuildOurRefIndex(trOrderRef))

                        If find_ok = 0 Then
                            tr_header_note = exchTransaction.thNotes.Add
                            tr_header_note.ntLineNo = 1
                            tr_header_note.ntText = note_4
                            tr_header_note.Save()

                            If Len(note_5) > 0 Then
                                tr_header_note = exchTransaction.thNotes.Add
                                tr_header_note.ntLineNo = 2
                                tr_header_note.ntText = note_5
                                tr_header_note.Save()
                            End If
                        End If

                    End If

                    ' For one customer, up to three dated notes and one general note are added
                    ' from the same SQL resource as the header fields, each only when its value is
                    ' non-blank.
                    If exchequer_customer_name = COMPANY_NAME_FLINT Then
                        Dim temp_variable1 As String
                        Dim temp_variable2 As String
                        exchTransaction.Index = TTransactionIndex.thIdxOurRef
                        find_ok = exchTransaction.GetEqual(exchTransaction.BuildOurRefIndex(trOrderRef))

                        Dim sqlGetUDF2 As String = My.Resources.SQL_FLINT_UDF
                        Dim reader As IDataReader = Me.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(sqlGetUDF2, {salesOrder.QuoteId})
                        'String variables for SQL results
                        Dim SQLproduct As String
                        Dim SQLdesc As String
                        Dim SQLcost As String
                        Dim SQLqty As String
                        Dim SQLudf5 As String
                        Dim SQLudf6 As String
                        Dim SQLudf7 As String
                        Dim SQLclient_email As String
                        Dim SQLclient_phone As String
                        Dim SQLclient_cost As String
                        Dim SQLoperator_1 As String
                        Dim SQLoperator_2 As String
                        Dim SQLoperator_3 As String
                        ' Only the first row is read; with no row the values stay Nothing and the
                        ' blank tests below skip every note.
                        If reader.Read Then

                            SQLproduct = GetString(reader.GetValue(0))
                            SQLdesc = GetString(reader.GetValue(1))
                            SQLcost = GetString(reader.GetValue(2))
                            SQLqty = GetString(reader.GetValue(3))
                            SQLudf5 = GetString(reader.GetValue(4))
                            SQLudf6 = GetString(reader.GetValue(5))
                            SQLudf7 = GetString(reader.GetValue(6))
                            SQLclient_email = GetString(reader.GetValue(7))

                            AppObject.GetLogger().WriteLine("Email Address: " & SQLclient_email, LOG_SECTION)

                        End If

                        If find_ok = 0 Then
                            Dim exchLineNumber As Integer

                            'Each note gets the next line number
                            If Not String.IsNullOrWhiteSpace(SQLudf7) Then
                                ' A GetLast result of 0 means a last note exists, so the new note
                                ' takes its line number plus one; any other result starts
                                ' numbering at 1. IIf evaluates both branches before choosing.
                                note_no = exchTransaction.thNotes.GetLast
                                exchLineNumber = CInt(IIf(note_no = 0, exchTransaction.thNotes.ntLineNo + 1, 1))
                                Dim udf7Note As Enterprise04.INotes = exchTransaction.thNotes.Add
                                udf7Note.ntType = TNotesType.ntTypeDated
                                udf7Note.ntLineNo = exchLineNumber
                                udf7Note.ntText = SQLudf7.ToString()
                                udf7Note.Save()
                            End If

                            If Not String.IsNullOrWhiteSpace(SQLcost) Then
                                note_no = exchTransaction.thNotes.GetLast
                                exchLineNumber = CInt(IIf(note_no = 0, exchTransaction.thNotes.ntLineNo + 1, 1))
                                Dim costNote As Enterprise04.INotes = exchTransaction.thNotes.Add
                                costNote.ntType = TNotesType.ntTypeDated
                                costNote.ntLineNo = exchLineNumber
                                costNote.ntText = SQLcost.ToString()
                                costNote.Save()
                            End If

                            If Not String.IsNullOrWhiteSpace(SQLqty) Then
                                note_no = exchTransaction.thNotes.GetLast
                                exchLineNumber = CInt(IIf(note_no = 0, exchTransaction.thNotes.ntLineNo + 1, 1))
                                Dim qtyNote As Enterprise04.INotes = exchTransaction.thNotes.Add
                                qtyNote.ntType = TNotesType.ntTypeDated
                                qtyNote.ntLineNo = exchLineNumber
                                qtyNote.ntText = SQLqty.ToString()
                                qtyNote.Save()
                            End If

                            If Not String.IsNullOrWhiteSpace(SQLclient_email) Then
                                'Client email as a general note
                                note_no = exchTransaction.thNotes.GetLast
                                exchLineNumber = CInt(IIf(note_no = 0, exchTransaction.thNotes.ntLineNo + 1, 1))
                                ' The collection's note type is switched to general before this
                                ' note is added, unlike the dated notes above.
                                exchTransaction.thNotes.ntType = TNotesType.ntTypeGeneral
                                Dim emailNote As Enterprise04.INotes = exchTransaction.thNotes.Add
                                emailNote.ntType = TNotesType.ntTypeGeneral
                                emailNote.ntLineNo = exchLineNumber
                                emailNote.ntText = SQLclient_email.ToString()
                                emailNote.Save()
                            End If

                        End If
                    End If

                End If

                ' Calculate the totals
                ' ABSEXCH-17186. only if no error
                If trans_save_status = 0 Then
                    ' Net total and VAT sum are stored in hundredths as Long, and the conversion
                    ' rounds, so a net of 123.456 gives 12346.
                    lineTotal = lineTotal + (tr_header.thTotals(TTransTotalsType.ttNetValue) * 100)
                    vatTotal = vatTotal + (oVatAmount * 100)
                End If

                'Remember the details of the new transaction to return later.
                If trans_save_status = 0 Then
                    ' Marks the quote with the new order reference, totals in hundredths and
                    ' status 2, then sends the update.
                    quote.OrderNumber = tr_header.thOurRef
                    quote.Tax = vatTotal
                    quote.GrossValue = lineTotal

                    'ABSEXCH-22812 - Possible issue when order posting
                    quote.StatusId = 2 'Converted to order (updated to stop possible issue with posting order later, see ABSEXCH-22812 for more information)

                    quote.SalesLedgerOrderPlacedOnId = salesOrder.SalesLedgerOrderPlacedOnId

                    Me.AppObject.ODataHelper.PatchRequest(Of Quote)("Quotes", quote.QuoteId, quote)
                    'API Update Actions for Order Confirmation
                    If create_pre_101_cashtrans Then

                        ' The flag is True only when no receipt existed for the quote; in that
                        ' case a new receipt with Status 1 is posted, while an existing one is
                        ' patched by its PaymentId.
                        Dim receiptExists As Boolean = False

                        Dim receiptRequest As String = $"PaymentReceipts?$filter=QuoteId eq {salesOrder.QuoteId}"
                        Dim salesOrderPayment As PaymentReceipt = Me.AppObject.ODataHelper.GetRequest(Of PaymentReceipt)(receiptRequest).Value.FirstOrDefault()

                        If salesOrderPayment Is Nothing Then
                            receiptExists = True
                            salesOrderPayment = New PaymentReceipt() With {
                                .QuoteId = quoteId,
                                .Status = 1
                            }
                        End If

                        ' Card details, ledger, codes and the new order reference are copied onto
                        ' the receipt either way.
                        salesOrderPayment.ReceiptTransactionReference = salesOrder.ReceiptTransactionReference
                        salesOrderPayment.SalesLedgerId = salesOrder.SalesLedgerOrderPlacedOnId
                        salesOrderPayment.CardAuthorisationCode = salesOrder.CardAuthorisationCode
                        salesOrderPayment.CardTransactionRef = salesOrder.CardTransactionReference
                        salesOrderPayment.CardTransactionDate = salesOrder.CardTransactionDate
                        salesOrderPayment.CardTransactionInfo = salesOrder.CardTransactionInfo
                        salesOrderPayment.IsoCurrency = salesOrder.IsoPaymentCurrency
                        salesOrderPayment.Value = salesOrder.CardValue
                        salesOrderPayment.OperatingCompanyCode = salesOrder.OperatingCompanyCode
                        salesOrderPayment.DefaultJobCode = salesOrder.DefaultJobCode
                        salesOrderPayment.DefaultJobAnalysis = salesOrder.DefaultJobAnalysisCode
                        salesOrderPayment.CustomerReference = salesOrder.CustomerOrderReference
                        salesOrderPayment.OrderNumber = tr_header.thOurRef
                        salesOrderPayment.TypeId = salesOrder.PaymentType

                        If receiptExists Then
                            salesOrderPayment = Me.AppObject.ODataHelper.PostRequest(Of PaymentReceipt)("PaymentReceipts()", salesOrderPayment)
                        Else
                            Me.AppObject.ODataHelper.PatchRequest(Of PaymentReceipt)("PaymentReceipts", salesOrderPayment.PaymentId, salesOrderPayment)
                        End If

                        ' A receipt with a PaymentId is then posted to Exchequer through
                        ' ReceiptFactory. A result other than 1, or no id at all, raises an error
                        ' saying it must be posted by hand, although the order itself is already
                        ' saved.
                        If salesOrderPayment IsNot Nothing AndAlso salesOrderPayment.PaymentId > 0 Then
                            Dim receiptFactory As ReceiptFactory = New ReceiptFactory(Me.AppObject, Me.OperatingCompany, Me.ScheduleItem)
                            Dim result As Integer = receiptFactory.CreateReceipt(salesOrderPayment.PaymentId)
                            If result <> 1 Then
                                Throw New ApplicationException($"Failed to create Receipt in Exchequer. This receipt will not be posted to the accounts system and will need to be manually posted." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & $"(Receipt trans. ref. {salesOrderPayment.ReceiptTransactionReference}, order number {salesOrderPayment.OrderNumber})")
                            End If
                        Else
                            Throw New ApplicationException($"Could not find payment id when creating Receipt, this receipt will need manually creating." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & $"(Receipt trans. ref. {salesOrderPayment.ReceiptTransactionReference}, order number {salesOrderPayment.OrderNumber})")
                        End If

                    End If

                Else

                    'Save failed.  Return the error string.
                    systemOptions = toolkit.LastErrorString
                    ' Adds advice when the toolkit error mentions a cost centre or department;
                    ' since the test is IndexOf > 0, a match at the very first character is not
                    ' counted.
                    Dim lc_sys_opts As String = LCase(systemOptions)
                    If lc_sys_opts.IndexOf("cost center") > 0 = True Or lc_sys_opts.IndexOf("department") > 0 = True Or lc_sys_opts.IndexOf("dept") > 0 = True Or lc_sys_opts.IndexOf("costcenter") > 0 = True Then
                        systemOptions = systemOptions & $"{vbCrLf}Either add a default cost centre and/or department to the product item or " &
                                                "account in Exchequer, or select a cost centre and/or department when " &
                                                "you next try to confirm this order. You can also set the defaults in the System Options."
                    End If

                    ' The toolkit's error text, with any advice added, becomes the exception
                    ' message.
                    Throw New System.ApplicationException(systemOptions)

                End If
            End Using
        Finally
            ' Runs whether or not an exception was thrown. Each COM reference the method may still
            ' hold is released and set to Nothing, starting with the transaction and account
            ' objects taken from the toolkit, and a garbage collection is forced at the end.
            If exchTransaction IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(exchTransaction)
                exchTransaction = Nothing
            End If

            If billingAccount IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(billingAccount)
                billingAccount = Nothing
            End If


            If toolkit IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(toolkit)
                toolkit = Nothing
            End If


            If line IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(line)
                line = Nothing
            End If

            If tr_header IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(tr_header)
                tr_header = Nothing
            End If

            If tr_header_note IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(tr_header_note)
                tr_header_note = Nothing
            End If

            If ex_stock IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(ex_stock)
                ex_stock = Nothing
            End If

            GC.Collect()

        End Try

    End Function

    ''' <summary>
    ''' Fills cost centre and department for a line by walking the priority string from 'exchequer
    ''' dept/costcentre priority' (default 'PS') one letter at a time: P reads location and product,
    ''' S reads the customer account, other letters are skipped. A step only fills codes still
    ''' blank, and the walk stops once both are set; anything still blank afterwards takes the
    ''' option defaults. Every return gives 1; missing records throw instead. Example: 'SP' prefers
    ''' the account's codes.
    ''' </summary>
    Private Function GetCostCentreAndDepartment(ByVal toolkit As IToolkit,
                                                as_sledgerid As String,
                                                as_prodref As String,
                                                ByRef as_costcentre As String,
                                                ByRef as_department As String,
                                                as_location As String) As Object

        Dim need_to_check_location As Boolean
        Dim ls_stocklocation_code As String
        Dim ll_stocklocation_index As Integer
        Dim ls_stocklocation_costcentre As String
        Dim ls_stocklocation_department As String

        Dim ls_exchequer_codes_method As String


        'For both the product and the customer, see if a cost centre
        'and department are defined.  If so, they will override those
        'used in the system defaults.  If all needed codes are found,
        'exit the function.
        need_to_check_location = False

        ' v6.30.004.010 Make sure Cost Centre and Department are initialised before attempting to read product and account
        If String.IsNullOrWhiteSpace(as_costcentre) Then as_costcentre = ""
        ' Nothing or whitespace inputs become '' so the blank tests below behave the same for
        ' both.
        If String.IsNullOrWhiteSpace(as_department) Then as_department = ""

        ' Upper-cased, so 'ps' works like 'PS'.
        ls_exchequer_codes_method = UCase(GetSystemOption("exchequer dept/costcentre priority"))

        If String.IsNullOrWhiteSpace(ls_exchequer_codes_method) Then
            ls_exchequer_codes_method = "PS"
        End If

        For index = 1 To Len(ls_exchequer_codes_method)

            If Mid(ls_exchequer_codes_method, index, 1) = "P" Then

                ' v5.55 - ST-083 - Get the location cost centre and department override details
                If Not String.IsNullOrWhiteSpace(as_location) Then
                    ' A given location must exist in Exchequer; its override flag makes the
                    ' product's per-location codes win outright.
                    Dim exLocation As ILocation2 = toolkit.Location
                    exLocation.Index = TLocationIndex.loIdxCode

                    If exLocation.GetGreaterThanOrEqual(exLocation.BuildCodeIndex(as_location)) = 0 And Trim(exLocation.loCode) = Trim(as_location) Then
                        need_to_check_location = exLocation.loOverrideCCDept
                    Else
                        Throw New System.ApplicationException("Location " + as_location + " doesn't exist in Exchequer.")
                    End If
                End If

                ' Product cost centre and department code (if blank)
                ' get from product stock code record
                If Not (String.IsNullOrWhiteSpace(as_prodref)) Then
                    Dim exStock As IStock = toolkit.Stock
                    exStock.Index = TStockIndex.stIdxCode

                    ' An exact match is required after the greater-or-equal search; the stored
                    ' code is trimmed but the product reference is not.
                    If exStock.GetGreaterThanOrEqual(exStock.BuildCodeIndex(as_prodref)) = 0 And Trim(exStock.stCode) = as_prodref Then
                        If need_to_check_location Then
                            Dim stl = exStock.stLocationList

                            ' With the location override on, the product's codes for that location
                            ' replace any found so far and the method returns 1 at once, even when
                            ' that record is missing or blank, so the account and option defaults
                            ' are skipped.
                            If stl.GetGreaterThanOrEqual(stl.BuildCodeIndex(as_location)) = 0 And Trim(stl.slLocationCode) = as_location Then
                                If Not String.IsNullOrWhiteSpace(stl.slCostCentre) Then
                                    as_costcentre = Trim(stl.slCostCentre)
                                End If
                                If Not String.IsNullOrWhiteSpace(stl.slDepartment) Then
                                    as_department = Trim(stl.slDepartment)
                                End If
                            End If
                            Return 1
                        End If

                        ' Product-level codes only fill blanks left by earlier steps.
                        If as_costcentre = "" And Not String.IsNullOrWhiteSpace(exStock.stCostCentre) Then as_costcentre = Trim(exStock.stCostCentre)
                        If as_department = "" And Not String.IsNullOrWhiteSpace(exStock.stDepartment) Then as_department = Trim(exStock.stDepartment)

                    Else
                        Throw New System.ApplicationException("Product " + as_prodref + " doesn't exist in Exchequer.")
                    End If
                End If

                'If codes were found for both cost centre and department, exit function.
                If as_costcentre > "" And as_department > "" Then
                    ' Both codes found, so later letters in the priority string are not needed.
                    Return 1
                End If

            ElseIf Mid(ls_exchequer_codes_method, index, 1) = "S" Then

                ' The S step needs a ledger id and an exactly matching account; otherwise it
                ' throws.
                If Not (String.IsNullOrWhiteSpace(as_sledgerid)) Then
                    Dim exAccount = toolkit.Customer
                    exAccount.Index = TAccountIndex.acIdxCode

                    If exAccount.GetGreaterThanOrEqual(exAccount.BuildCodeIndex(as_sledgerid)) = 0 And Trim(exAccount.acCode) = as_sledgerid Then
                        ' Account-level codes only fill blanks left by earlier steps.
                        If as_costcentre = "" And Not String.IsNullOrWhiteSpace(exAccount.acCostCentre) Then as_costcentre = Trim(exAccount.acCostCentre)
                        If as_department = "" And Not String.IsNullOrWhiteSpace(exAccount.acDepartment) Then as_department = Trim(exAccount.acDepartment)

                    Else
                        Throw New System.ApplicationException("The sales ledger " + as_sledgerid + " doesn't exist in Exchequer.")
                    End If
                Else
                    Throw New System.ApplicationException("No sales ledger found when checking cost centre and department codes.")
                End If

                'If codes were found for both cost centre and department, exit function.

                If as_costcentre > "" And as_department > "" Then
                    Return 1
                End If

            End If
        Next

        'At this point, either one or both codes have not been set.  Set default codes for
        'whichever code(s) are still missing.

        If as_costcentre = "" Then
            ' Codes still blank after the walk take the system option defaults, with Nothing or
            ' whitespace turned into ''.
            as_costcentre = GetSystemOption("exchequer cost centre")

            If String.IsNullOrWhiteSpace(as_costcentre) Then
                as_costcentre = ""
            End If
        End If

        If as_department = "" Then
            as_department = GetSystemOption("exchequer department code")

            If String.IsNullOrWhiteSpace(as_department) Then
                as_department = ""
            End If
        End If

        Return 1

    End Function

    ''' <summary>
    ''' Converts a reader value to text: Nothing becomes '', and DBNull.Value also gives '' through
    ''' ToString.
    ''' </summary>
    Private Function GetString(obj As Object) As String
        If obj IsNot Nothing Then
            Return obj.ToString()
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Override required by BaseObject; this class returns Nothing.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function
End Class
