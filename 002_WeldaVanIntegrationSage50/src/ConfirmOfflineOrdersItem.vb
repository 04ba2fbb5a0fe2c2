Imports WeldaVan.Data
Imports WeldaVan.Import
Imports WeldaVan.Integration.Models
Imports WeldaVan.Integration.Sage50.Factory
Imports WeldaVan.Integration.Sage50.Models

Public Class ConfirmOfflineOrdersItem
    Inherits ProcessListItem

    Private _connection As Object
    Private _header As OrderHeaderInformation
    Private _removedQuoteLines As List(Of Integer)
    Private _nominalCode As String
    Private _quote As Quote
    Private _integrationExtension As IntegrationExtension

    Private _orderHeaderFields As Dictionary(Of String, String)
    Private _orderLineFields As List(Of Dictionary(Of String, String))

    Public Sub New(app As WeldaVan.App, integrationExtension As IntegrationExtension)
        MyBase.New(app)
        _integrationExtension = integrationExtension
    End Sub

    Public Overrides Sub Finish()
        CleanupIntegrationItem()
        MyBase.Finish()
    End Sub

    Protected Overrides Sub CleanupIntegrationItem()
        If _connection IsNot Nothing Then
            ' The reference is cleared after release so the next CreateOrder opens a new
            ' connection.
            If Runtime.InteropServices.Marshal.IsComObject(_connection) Then Runtime.InteropServices.Marshal.FinalReleaseComObject(_connection)
            _connection = Nothing
        End If
        _removedQuoteLines = Nothing
        MyBase.CleanupIntegrationItem()
    End Sub

    Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
        Return New DataWindow.DataStore("d_accimp_sage_offlineorders", SageImportItem.GetLibraryLocation(), AppObject)
    End Function

    Public Overrides Function GetSourceArgs() As Object()
        Return {OperatingCompany}
    End Function

    Public Overrides Function GetTitle() As String
        Return "Confirm Offline Orders"
    End Function

    ''' <summary>
    ''' Retrieve the quote and throw an appropriate exception when this fails, ending processing of the current row.
    ''' </summary>
    ''' <param name="quoteId"></param>
    ''' <returns>Quote record.</returns>
    Private Function GetQuote(quoteId As Integer) As Quote
        ' Contact, division addresses and currency are expanded because SetContactInfo and
        ' SetCurrencyInfo read them from this quote.
        Dim expandQuery As String = "?$Expand=Contact($expand=Address),Division($expand=Address),ForeignCurrency"
        Dim quote As Quote = AppObject.ODataHelper.GetRequest(Of Quote)("Quotes", quoteId, expandQuery).Value.FirstOrDefault()
        If quote Is Nothing Then Throw New ArgumentException($"The quote number {quoteId} could not be loaded.")
        Return quote
    End Function

    Private Function GetExpectedLedger(quoteId As Integer) As String
        Dim expectedLedgerUriString As String = $"Quotes({quoteId})/GetExpectedLedger()"
        Return AppObject.ODataHelper.GetRequestValue(Of String)(expectedLedgerUriString).Value
    End Function

    Public Overrides Function ProcessRow(ai_row As Integer) As Long
        Dim quoteId As String = SourceReport.GetItem(ai_row, "quotehdr_quoteno")
        Try
            ' The entity is set first so that a failure inside CreateOrder is recorded against
            ' this quote.
            ScheduleItem.SetEntity("Quote", quoteId)
            OnMessage("Confirmed quote " & quoteId & " to order " & CreateOrder(quoteId))
        Catch ex As Exception
            ScheduleItem.HandleOrderConfirmationFailure(quoteId, ex)
            OnError(ex)
        End Try
    End Function

    Public Function CreateOrder(quoteId As Integer) As Integer

        _quote = GetQuote(quoteId)

        ' To avoid collision with ProcessOrder (EntityProcessors/OrderProcessor.vb)
        ' set new Status Id temporarily, to 10, so the new order trigger:
        '   [x_eodata_new_order_trigger]  which runs:
        '       [x_eo_order_processing]   (BEFORE INSERT and BEFORE UPDATE)
        ' Does not process until we get ProcessOrder running on the record
        AppObject.ODataHelper.PatchRequest(Of Quote)("Quotes", quoteId, New With {.StatusId = 10})

        Dim expectedLedger As String = GetExpectedLedger(quoteId)

        Dim salesLedger As SalesLedger = GetSalesLedger(expectedLedger)

        ' A missing ledger fails the row before any Sage connection is made or order started.
        If salesLedger Is Nothing Then
            Throw New ApplicationException($"Sales ledger '{expectedLedger}'cannot be loaded (processing quote {quoteId}).")
        End If

        CreateOrUpdateLedgerIfRequired(expectedLedger)

        ' The connection is opened once and reused for later rows until CleanupIntegrationItem
        ' releases it.
        If _connection Is Nothing Then
            _connection = InitConnection.InitialiseSageConnection(OperatingCompany, Database.ConnectionModule.Sales, AppObject)
        End If

        ' Both collections are recreated for each quote so that fields from the previous row are
        ' never sent again.
        _orderHeaderFields = New Dictionary(Of String, String)()
        _orderLineFields = New List(Of Dictionary(Of String, String))()
        ' The header must be built before SetDeliveryOptions, which reads its nominal code.
        _header = GetOrderHeader()
        SetDeliveryOptions()
        Dim currencyDecimals As Integer = SetCurrencyInfo()
        AddOrderHeaderField("CUST_ORDER_NUMBER", _header.CustomerOrderNumber)
        SetContactInfo(salesLedger)
        ' The trailing space makes each value non-empty, so AddOrderHeaderField always sends these
        ' fields even when the quote's value is blank.
        AddOrderHeaderField("DELIVERY_NAME", _header.DeliveryInfo.Name & " ")
        AddOrderHeaderField("DEL_ADDRESS_1", _header.DeliveryInfo.Address1 & " ")
        AddOrderHeaderField("DEL_ADDRESS_2", _header.DeliveryInfo.Address2 & " ")
        AddOrderHeaderField("DEL_ADDRESS_3", _header.DeliveryInfo.Address3 & " ")
        AddOrderHeaderField("DEL_ADDRESS_4", _header.DeliveryInfo.Address4 & " ")
        AddOrderHeaderField("DEL_ADDRESS_5", _header.DeliveryInfo.Postcode & " ")
        AddOrderHeaderField("NOTES_1", _header.Notes1)
        AddOrderHeaderField("NOTES_2", _header.Notes2)
        AddOrderHeaderField("NOTES_3", _header.Notes3)
        AddOrderHeaderField("TAKEN_BY", _header.TakenBy)
        AddOrderHeaderField("DESPATCH_DATE", _header.DespatchDate)
        ' Value throws when the quote has no discount or settlement value, which fails the row
        ' before anything reaches Sage.
        AddOrderHeaderField("CUST_DISC_RATE", _quote.OverallDiscountPercentage.Value)
        AddOrderHeaderField("SETTLEMENT_DUE_DAYS", _quote.SettlementDays1.Value)
        AddOrderHeaderField("SETTLEMENT_DISC_RATE", _quote.SettlementDiscountPercentage1.Value)
        AddOrderHeaderField("GLOBAL_DEPT_NUMBER", _header.Department)
        ConfigureQuoteLines(currencyDecimals, salesLedger)
        ' The order is written to Sage before the quote is patched. A failed patch therefore
        ' leaves a Sage order behind, and the error reports its number.
        Dim orderNumber As Integer = WriteOrderFromStoredData(expectedLedger)

        _quote.OrderNumber = orderNumber
        _quote.StatusId = 2

        Try
            Dim patchQuoteModel As New QuoteOrderConfirmationUpdate() With {
                .OrderNumber = orderNumber,
                .StatusId = 2,
                .SalesLedgerOrderPlacedOnId = expectedLedger
            }

            AppObject.ODataHelper.PatchRequest(Of QuoteOrderConfirmationUpdate)("Quotes", _quote.QuoteId.Value, patchQuoteModel)
        Catch ex As Exception
            ' The original exception is replaced, so only this message reaches ProcessRow.
            Throw New ApplicationException("Failed to update quote " & quoteId & " with order number " & orderNumber)
        End Try
        Return orderNumber
    End Function

    Private Function GetOrderHeader() As OrderHeaderInformation
        Dim header As New OrderHeaderInformation()
        header.CustomerOrderNumber = _quote.CustomerOrderReference
        header.Notes1 = _quote.DeliveryNotes1
        header.Notes2 = _quote.DeliveryNotes2
        header.TakenBy = _quote.OrderedBy

        If _quote.OrderDueDate.HasValue Then

            'Order delivery date stored in UTC. Sage ONLY accepts dates in server's local timezone 
            Dim tzId As String = AppObject.GetPsSystem().GetSystemOption("system timezone")
            ' This throws when the configured timezone id is not known to the system.
            Dim tzInfo As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(tzId)
            Dim utcDate As DateTime = DateTime.SpecifyKind(_quote.OrderDueDate.Value, DateTimeKind.Utc)

            header.DespatchDate = TimeZoneInfo.ConvertTimeFromUtc(utcDate, tzInfo)
        Else
            ' With no due date, the despatch date is today's date on the machine running this.
            header.DespatchDate = Today
        End If

        header.DeliveryInfo.NominalCode = _nominalCode
        header.DeliveryChargeLinesAlreadyProcessed = False
        header.DeliveryInfo.Name = _quote.DeliveryName
        header.DeliveryInfo.Address1 = _quote.DeliveryAddressLine1
        header.DeliveryInfo.Address2 = _quote.DeliveryAddressLine2
        header.DeliveryInfo.Address3 = _quote.DeliveryAddressLine3
        header.DeliveryInfo.Address4 = _quote.DeliveryAddressLine4
        header.DeliveryInfo.Postcode = _quote.DeliveryPostcode
        Return header
    End Function

    ''' <summary>
    ''' Get the discount percentage/amount for each product line to properly adjust pricings when calling GetStandardDiscount method
    ''' </summary>
    ''' <param name="lines">Quote lines on the quote that contain the product line information to get prices for each</param>
    ''' <returns>Standard discount amounts and percentages for each product linen specified on the quote</returns>
    Private Function GetStandardDiscount(lines As List(Of QuoteLine)) As List(Of ProductPrice)
        Dim req As New PricingRequest()
        req.Products = New List(Of ProductPricingRequest)()
        req.OperatingCompanyCode = _quote.OperatingCompanyCode
        req.QuoteId = _quote.QuoteId.Value
        For Each line In (From x In lines Where Not String.IsNullOrWhiteSpace(x.ProductItemId))
            ' Only one price request is made for each distinct product and quantity. Lines without
            ' a product code are skipped entirely.
            If req.Products.FirstOrDefault(Function(c) c.Quantity = line.DecimalQuantity AndAlso c.ProductReference.ToLower = line.ProductItemId.ToLower) IsNot Nothing Then
                Continue For
            End If
            Dim prodReq As New ProductPricingRequest() With {
                .ProductReference = line.ProductItemId,
                .Quantity = line.DecimalQuantity.Value
            }
            req.Products.Add(prodReq)
        Next

        Dim expectedLedgerUriString As String = $"ProductItems/GetPrices()"
        Dim response As WeldaVan.Models.ODataResponseValue(Of List(Of ProductPrice)) = AppObject.ODataHelper.PostRequest(Of WeldaVan.Models.ODataResponseValue(Of List(Of ProductPrice)))("ProductItems/GetPrices()", req)
        For i As Integer = 0 To response.Value.Count - 1
            ' Quantities are copied back by position, so the price service must return its entries
            ' in the same order as req.Products. The lookup in ConfigureQuoteLines depends on
            ' these quantities.
            response.Value(i).Quantity = req.Products(i).Quantity
        Next
        Return response.Value
    End Function

    Private Function GetSalesLedger(sledgerId As String) As SalesLedger
        Dim params As New Dictionary(Of String, Object)
        params.Add("OperatingCompanyCode", _quote.OperatingCompanyCode)
        params.Add("SalesLedgerId", sledgerId)
        Return AppObject.ODataHelper.GetRequest(Of SalesLedger)("SalesLedgers", params).Value.FirstOrDefault()
    End Function

    Private Sub CreateOrUpdateLedgerIfRequired(sledgerId As String)
        Using slFactory As New Factory.SalesLedgerFactory(_integrationExtension, _connection)
            ' The ledger is pushed to Sage only when it appears in the new-or-modified list. The
            ' id is compared case-insensitively.
            If slFactory.GetListOfNewOrModifiedLedgers(OperatingCompany).Where(Function(x) LCase(x.SalesLedgerId) = LCase(sledgerId)).FirstOrDefault IsNot Nothing Then
                slFactory.UpsertSalesLedger(OperatingCompany, sledgerId)
            End If
        End Using
    End Sub

    Private Sub ConfigureQuoteLines(currencyDecimals As Integer, salesLedger As SalesLedger)
        Using productFactory As New Factory.ProductFactory(_integrationExtension, _connection)
            ' Deleted lines are excluded, and ordering by Sequence keeps the Sage lines in quote
            ' order. The product's Department is expanded for the department fallback.
            Dim expectedLedgerUriString As String = $"QuoteLines?$Expand=ProductItem($Select=Department)&$Filter=QuoteId eq {_quote.QuoteId} AND StatusFlag ne 'D'&$orderby=Sequence"
            Dim quoteLines As List(Of QuoteLine) = AppObject.ODataHelper.GetRequest(Of QuoteLine)(expectedLedgerUriString).Value.ToList()
            ' A quote with no lines fails here, before any order is started in Sage.
            If quoteLines.Count <= 0 Then
                Throw New ApplicationException($"No lines on the quote {_quote.QuoteId}.")
            End If

            Dim standardDiscount As List(Of ProductPrice) = GetStandardDiscount(quoteLines)

            For Each line As QuoteLine In quoteLines

                StartNewRow()

                Dim quantity As Decimal? = line.DecimalQuantity
                Dim code As String = line.ProductItemId
                Dim fixedCode As Boolean

                If String.IsNullOrWhiteSpace(code) Then
                    ' A line without a product code is sent under the fixed code M with quantity
                    ' 0. It gets no product upsert and no tax, price or discount fields.
                    code = "M"
                    quantity = 0
                    fixedCode = True
                Else
                    fixedCode = False

                    ' Ensure that the product can be found - this will create it if required
                    Call productFactory.UpsertProduct(OperatingCompany, code)
                End If

                Dim description As String = line.ExtendedDescription
                If String.IsNullOrWhiteSpace(description) Then description = ""

                AddOrderLineField("TEXT", description)
                ' COMMENT_1 holds the first 60 characters and COMMENT_2 the next 60 at most. For
                ' example, a 150-character text fills both, and characters 120 to 149 are kept
                ' only in TEXT.
                AddOrderLineField("COMMENT_1", description.Substring(0, Math.Min(description.Length, 60)))

                If description.Length > 60 Then
                    AddOrderLineField("COMMENT_2", description.Substring(60, Math.Min(description.Length - 60, 60)))
                End If

                ' Option 1 uses the line's department, 2 the product's and 3 the header's. Any
                ' other value, a blank or a non-number uses the fallback chain below. The option
                ' is read again for every line.
                Dim deptOption As String = AppObject.ODataHelper.GetSystemOption("x_rber_sage_departmentcode_override", OperatingCompany, "")
                Dim deptCode As Integer = 0
                If String.IsNullOrEmpty(deptOption) OrElse Not Integer.TryParse(deptOption, deptCode) Then
                    deptCode = 0
                End If

                Dim department As String
                Select Case deptCode
                    Case 1 ' Line
                        ' Use the line dept
                        department = line.Department
                    Case 2 ' Product
                        ' Use the product dept
                        department = line.ProductItem?.Department
                    Case 3 ' Global
                        ' Use the global dept of the header (the quote)
                        department = _header.Department
                    Case Else ' Default
                        ' First try the line dept, then the product dept, then the global.
                        department = line.Department
                        If Trim(department) = "" Then
                            department = line.ProductItem?.Department
                            If Trim(department) = "" Then
                                department = _header.Department
                            End If
                        End If
                End Select

                ' An empty department is skipped by AddOrderLineField, so DEPT_NUMBER is then not
                ' sent at all.
                AddOrderLineField("DEPT_NUMBER", department)
                AddOrderLineField("DESCRIPTION", line.Description)
                AddOrderLineField("PRODUCT_REF", code)
                ' This throws for a product line whose quantity is null; free-text lines were
                ' already set to 0.
                AddOrderLineField("QUANTITY", quantity.Value)
                If fixedCode = False Then
                    AddOrderLineField("TAX_CODE", line.TaxCode)
                    AddOrderLineField("TAX_RATE", line.VatPercentage)
                    AddOrderLineField("TAX_FLAG", 0)
                    AddOrderLineField("DELIVERY_DATE", _header.DespatchDate)
                    AddOrderLineField("UNIT_PRICE", line.DecimalForeignPrice.Value)
                    AddOrderLineField("NET_AMOUNT", line.DecimalForeignNetValue)


                    Dim lineDiscount As Decimal = line.DecimalDiscountPercentage.Value
                    Dim overallDiscount As Decimal = IIf(salesLedger.OverallDiscount.HasValue, salesLedger.OverallDiscount.GetValueOrDefault(), 0)
                    ' The lookup key is quantity plus the product reference compared
                    ' case-insensitively. This is the same key GetStandardDiscount uses to drop
                    ' duplicate requests, so repeated lines share one price.
                    Dim standardDiscountLine As ProductPrice = standardDiscount.FirstOrDefault(Function(x) x.Quantity = line.DecimalQuantity AndAlso x.ProductReference.ToLower = line.ProductItemId.ToLower)
                    ' Each value is derived from the standard discount. For example, with a
                    ' standard discount of 15, a ledger overall discount of 5 and a line discount
                    ' of 20, DISCOUNT_RATE is 10, ADD_DISC_RATE is 5 (20 minus the 15 standard)
                    ' and DISCOUNT_AMOUNT is 20. When no standard price matches, the standard
                    ' discount counts as 0.
                    Dim productDiscounts As Object = IIf(standardDiscountLine IsNot Nothing, standardDiscountLine?.Discount, 0) - overallDiscount
                    Dim customerDiscounts As Object = productDiscounts + overallDiscount
                    Dim additionalDiscount As Object = lineDiscount - customerDiscounts

                    AddOrderLineField("DISCOUNT_RATE", productDiscounts)
                    AddOrderLineField("DISCOUNT_AMOUNT", lineDiscount)
                    AddOrderLineField("ADD_DISC_RATE", additionalDiscount)
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Check to see if the current selected ledger account is a cash account.
    ''' </summary>
    ''' <returns>true if account is cash, otherwise false</returns>
    Private Function IsCashAccount(salesLedger As SalesLedger) As Boolean
        If salesLedger Is Nothing Then Return False

        ' A null cash flag is not treated as true, so the account falls through to the option
        ' list.
        Dim cashAccount As Boolean? = salesLedger?.IsCashAccount = 1

        Return (cashAccount OrElse IsSalesLedgerInCashAccountsOptionList(salesLedger))

    End Function

    Private Function IsSalesLedgerInCashAccountsOptionList(salesLedger As SalesLedger)

        Dim option_value As String = AppObject.ODataHelper.GetSystemOption("Cash Accounts List", OperatingCompany, "")
        If String.IsNullOrWhiteSpace(option_value) = False Then
            Dim sa_accounts() As String = option_value.Split(",")
            If sa_accounts.Length > 0 Then
                For i As Integer = 0 To sa_accounts.Length - 1
                    Dim s_account As String = sa_accounts(i).Trim()
                    If String.IsNullOrEmpty(s_account) = False Then
                        'Substitute in all special wildcards
                        s_account = Replace(s_account, "[", "[[]")
                        s_account = Replace(s_account, "?", "[?]")
                        s_account = Replace(s_account, "#", "[#]")
                        s_account = Replace(s_account, "*", "[*]")
                        s_account = Replace(s_account, "%", "*")

                        'Check to see if the account is matching
                        If salesLedger.SalesLedgerId Like s_account Then
                            Return True
                        End If
                    End If
                Next
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Check if the ledger is a B2C or B2B account.
    ''' </summary>
    ''' <returns>true if contact is an individual, false if contact is business</returns>
    Private Function IsB2C(contact As Contact) As Boolean

        Dim isIndividual As Boolean? = contact.Individual = 1

        Return isIndividual

    End Function

    ''' <summary>
    ''' Set the foreign currency information (currency code, exchange rate, net and tax values)
    ''' are collected from quote, stored in order header, and returned.
    ''' </summary>
    ''' <returns>Foreign currency number of decimals</returns>
    Private Function SetCurrencyInfo() As Integer
        Dim foreignCurrencyCode As String = _quote.ForeignCurrency.CurrencyCode
        Dim foreignCurrencyNumber As Integer? = GetForeignCurrencyNumber(foreignCurrencyCode)
        Dim foreignCurrencyDecimals As Decimal = _quote.ForeignCurrencyDecimals.Value
        Dim foreignNet As Decimal = _quote.DecimalForeignNetValue.Value
        Dim foreignTax As Decimal = _quote.DecimalForeignTaxValue.Value
        ' The exchange rate is stored scaled by 10000, so a stored 12500 gives a rate of 1.25.
        Dim foreignRate As Double = Decimal.Divide(_quote.ForeignExchangeRate.Value, 10000)
        Dim fCurr As Integer = foreignCurrencyNumber.GetValueOrDefault()

        AddOrderHeaderField("CURRENCY", fCurr)
        AddOrderHeaderField("CURRENCY_USED", fCurr)
        AddOrderHeaderField("FOREIGN_RATE", foreignRate)
        AddOrderHeaderField("ITEMS_NET", foreignNet)
        AddOrderHeaderField("ITEMS_TAX", foreignTax)

        Return CType(foreignCurrencyDecimals, Integer)
    End Function

    ''' <summary>
    ''' Populate name and address from contact if ledger is a cash account
    ''' </summary>
    ''' <param name="salesLedger"></param>
    Private Sub SetContactInfo(salesLedger As SalesLedger)
        If IsCashAccount(salesLedger) Then

            ' if the customer is a business in a cash account, set name & address to quote ship to for creating order
            If _quote.Contact IsNot Nothing AndAlso IsB2C(_quote.Contact) Then
                ' The nested Trim calls stop a missing title or forename from leaving extra
                ' spaces. For example, a blank title with forename "A" and surname "B" gives "A
                ' B".
                Dim fName As String = Trim(Trim(Trim(_quote.Contact.Title) & " " & Trim(_quote.Contact.Forename)) & " " & Trim(_quote.Contact.Surname))
                PushName(fName)
                PushAddress(_quote.Contact.Address)
            Else
                PushName(_quote.Division.Name)
                PushAddress(_quote.Division.Address)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets name in cash account
    ''' </summary>
    ''' <param name="name"></param>
    Private Sub PushName(name As String)
        ' The " " default means the name is always sent for cash accounts, even when it is blank.
        AddOrderHeaderField("NAME", name, " ")
    End Sub

    ''' <summary>
    ''' Sets the required address lines for the order header.
    ''' </summary>
    Private Sub PushAddress(address As Address)
        AddOrderHeaderField("ADDRESS_1", address.AddressLine1, " ")
        AddOrderHeaderField("ADDRESS_2", address.AddressLine2, " ")
        AddOrderHeaderField("ADDRESS_3", address.AddressLine3, " ")
        AddOrderHeaderField("ADDRESS_4", address.AddressLine4, " ")
        AddOrderHeaderField("ADDRESS_5", address.Postcode, " ")
    End Sub

    ''' <summary>
    ''' Set the delivery charge information for the order.
    ''' </summary>
    Private Sub SetDeliveryOptions()
        Dim nominalCode As String = ""
        ' Carriage is added only when the quote has a delivery charge. The nominal code comes from
        ' the header, otherwise from the global option, and it is omitted if both are blank.
        If _quote.DeliveryChargeValue.HasValue Then
            AddOrderHeaderField("CARR_NET", _quote.DeliveryChargeValue.Value)
            nominalCode = _header.DeliveryInfo.NominalCode

            If String.IsNullOrWhiteSpace(nominalCode) Then
                nominalCode = AppObject.ODataHelper.GetSystemOption("x_rber_sage_carriage_nominalcode", "", "")
            End If

            If Not String.IsNullOrWhiteSpace(nominalCode) Then
                AddOrderHeaderField("CARR_NOM_CODE", nominalCode)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Convert a SBS currency code to an integer to be passed to Sage
    ''' </summary>
    ''' <returns>int</returns>
    Private Function GetCurrencyNumber(code As String) As Integer
        Dim accountsId As String = _quote.ForeignCurrency.AccountsId
        If IsNumeric(accountsId) Then Return CInt(accountsId)
        Return 1
    End Function

    ''' <summary>
    ''' Get the foreign currency; if multicurrency, ensure customer currency matches order
    ''' </summary>
    ''' <param name="fCurr"></param>
    ''' <returns>the appropriate currency number from foreign currency selection</returns>
    Private Function GetForeignCurrencyNumber(fCurr As String) As Integer?
        Dim currencyNumber? As Integer = Nothing

        Dim number As Integer
        ' The lookup only runs when the code is non-empty and not itself an integer. In every
        ' other case the function returns Nothing, so CURRENCY and CURRENCY_USED are sent as 0.
        If Not String.IsNullOrEmpty(fCurr) Then
            If Not Integer.TryParse(fCurr, number) Then
                currencyNumber = GetCurrencyNumber(fCurr)
            End If
        End If

        Dim checkCurrency As Boolean
        Dim customerCurrency As Object

        checkCurrency = False

        If currencyNumber IsNot Nothing Then
            ' The accounts id is shifted down by one before it is used as the Sage currency
            ' number, so AccountsId "3" becomes 2 and a non-numeric id (1) becomes 0. With Foreign
            ' Trader the shifted number is returned. Otherwise the customer's CURRENCY in Sage
            ' must parse and be 0, as must the shifted order number, and the result is Nothing,
            ' which SetCurrencyInfo sends as 0.
            currencyNumber -= 1
            ' This needs a live Sage connection, which is why CreateOrder opens the connection
            ' before calling SetCurrencyInfo.
            If _connection.ForeignTrader Then
                GetForeignCurrencyNumber = currencyNumber
            Else
                customerCurrency = _connection.GetCustomerField("CURRENCY")
                If Integer.TryParse(customerCurrency, number) Then
                    If number = 0 AndAlso currencyNumber = 0 Then
                        GetForeignCurrencyNumber = Nothing
                    Else
                        Throw New ApplicationException("This order is in a foreign currency and your current Sage setup does not support foreign currency orders. You need to activate the Foreign Trader module in Sage to post orders in foreign currencies.")
                    End If
                Else
                    Throw New ApplicationException("Unable to retrieve customers default currency value from Sage.")
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Add an arbitrary header field if value is specified.
    ''' </summary>
    ''' <param name="field"></param>
    ''' <param name="value"></param>
    ''' <param name="defaultValue"></param>
    Private Sub AddOrderHeaderField(field As String, value As String, Optional defaultValue As String = Nothing)
        ' An empty value with no default leaves the field out. Repeating a key overwrites its
        ' earlier value.
        If String.IsNullOrEmpty(value) Then
            If defaultValue Is Nothing Then
                Exit Sub
            Else
                value = defaultValue
            End If
        End If
        If _orderHeaderFields Is Nothing Then
            _orderHeaderFields = New Dictionary(Of String, String)()
        End If
        _orderHeaderFields(field) = value
    End Sub

    ''' <summary>
    ''' Add an arbitrary line field to the last row created by this class using StartNewLine
    ''' </summary>
    ''' <param name="field"></param>
    ''' <param name="value"></param>
    Private Sub AddOrderLineField(ByRef field As String, ByRef value As String)
        ' Empty values are never sent. A numeric 0 becomes "0" and is still sent. StartNewRow must
        ' be called before the first field of each line.
        If String.IsNullOrEmpty(value) Then
            Exit Sub
        End If
        If _orderLineFields Is Nothing OrElse _orderLineFields.Count = 0 Then
            Throw New ApplicationException("No active order line dictionary. Call StartNewRow first.")
        End If
        Dim line As Dictionary(Of String, String) = _orderLineFields.Last()
        line(field) = value
    End Sub

    ''' <summary>
    ''' Starts a new row in the array of order lines; no field can be set until StartNewRow is called.
    ''' </summary>
    Private Sub StartNewRow()
        If _orderLineFields Is Nothing Then
            _orderLineFields = New List(Of Dictionary(Of String, String))()
        End If
        _orderLineFields.Add(New Dictionary(Of String, String))
    End Sub

    ''' <summary>
    ''' Take everything stored in this class and give it to Sage as a new order
    ''' </summary>
    ''' <param name="salesLedgerId"></param>
    ''' <returns>An integer; the order number of the new order</returns>
    Private Function WriteOrderFromStoredData(salesLedgerId As String) As Integer
        ' Sage is called in a fixed order: start the order, add header fields, then for each line
        ' start the product line and add its remaining fields, and finally write the order. Any
        ' call that returns False aborts with Sage's error message.
        If Not _connection.StartNewOrder(salesLedgerId, "SO") Then
            Throw New ApplicationException($"Unable to start order for sales ledger '{salesLedgerId}': " & _connection.ErrorMessage)
        End If

        For Each kvp In _orderHeaderFields
            If Not _connection.AddHeaderField(kvp.Key, kvp.Value) Then
                Throw New ApplicationException("Could not add order header field '" & kvp.Key & "': " & _connection.ErrorMessage)
            End If
        Next

        For Each fieldSet As Dictionary(Of String, String) In _orderLineFields
            ' These defaults apply when a line has no reference or quantity stored, which matches
            ' what free-text lines use.
            Dim productRef As String = If(fieldSet.ContainsKey("PRODUCT_REF"), fieldSet("PRODUCT_REF"), "M")
            Dim quantity As String = If(fieldSet.ContainsKey("QUANTITY"), fieldSet("QUANTITY"), "0")
            If Not _connection.StartNewProductLine(productRef, quantity) Then
                Throw New ApplicationException("Could not start new product line: " & _connection.ErrorMessage)
            End If
            For Each kvp In fieldSet
                ' PRODUCT_REF and QUANTITY are skipped here because they were already given to
                ' StartNewProductLine.
                If kvp.Key = "PRODUCT_REF" OrElse kvp.Key = "QUANTITY" Then
                    Continue For
                End If
                If Not _connection.AddLineField(kvp.Key, kvp.Value) Then
                    Throw New ApplicationException("Could not add order line field '" & kvp.Key & "': " & _connection.ErrorMessage)
                End If
            Next
        Next
        If Not _connection.WriteOrder() Then
            Throw New ApplicationException("Could not write order: " & _connection.ErrorMessage)
        End If
        Return _connection.OrderNumber

    End Function

End Class
