Imports WeldaVan.XmlApi

''' <summary>Provides commonly used helper methods for XmlApi objects</summary>
Public Module XmlApiExtensions

    ''' <summary>Retrieves an instance of the related QuoteXtra object</summary>
    ''' <param name="quote">The source object</param>
    Public Function GetXtra(quote As Quote) As QuoteXtra
        Dim quoteXtra = New QuoteXtra(quote.AppObject)
        ' Any Load result other than 1 is treated as failure and raises an exception, so a
        ' returned object has always loaded. CInt throws if the key field is not numeric.
        If quoteXtra.Load(CInt(quote.GetItem(1, "quotehdr_quoteno"))) <> 1 Then Throw New ApplicationException("Unable to load QuoteXtra object")
        Return quoteXtra
    End Function

    ''' <summary>Retrieves an instance of the related Contact object</summary>
    ''' <param name="quote">The source object</param>
    Public Function GetContact(quote As Quote) As Contact
        Dim contact = New Contact(quote.AppObject)
        If contact.Load(CInt(quote.GetItem(1, "quotehdr_contno"))) <> 1 Then Throw New ApplicationException("Unable to load Contact object")
        Return contact
    End Function

    ''' <summary>Retrieves an instance of the related Division object</summary>
    ''' <param name="contact">The source object</param>
    Public Function GetDivision(contact As Contact) As Division
        Dim division = New Division()
        If division.Load(CInt(contact.GetItem(1, "contact_divno"))) <> 1 Then Throw New ApplicationException("Unable to load Division object")
        Return division
    End Function

    ''' <summary>Retrieves an instance of the related Address object</summary>
    ''' <param name="division">The source object</param>
    Public Function GetAddress(division As Division) As Address
        Dim address = New Address()
        If address.Load(CInt(division.GetItem(1, "division_addrno"))) <> 1 Then Throw New ApplicationException("Unable to load Address object")
        Return address
    End Function

    ''' <summary>Retrieves an instance of the related Division object</summary>
    ''' <param name="quote">The source object</param>
    Public Function GetDivision(quote As Quote) As Division
        Dim division = New Division()
        If division.Load(CInt(quote.GetItem(1, "quotehdr_divno"))) <> 1 Then Throw New ApplicationException("Unable to load Division object")
        Return division
    End Function

    ''' <summary>Retrieves an instance of the related Address object</summary>
    ''' <param name="contact">The source object</param>
    Public Function GetAddress(contact As Contact) As Address
        Dim address = New Address(contact.AppObject)
        If address.Load(CInt(contact.GetItem(1, "contact_addrno"))) <> 1 Then Throw New ApplicationException("Unable to load Address object")
        Return address
    End Function

    ''' <summary>Retrieves an instance of the related Quote object</summary>
    ''' <param name="quoteLine">The source object</param>
    Public Function GetQuote(quoteLine As QuoteLine) As Quote
        Dim quote = New Quote()
        If quote.Load(CInt(quoteLine.GetItem(1, "quotelne_quoteno"))) <> 1 Then Throw New ApplicationException("Unable to load Quote object")
        Return quote
    End Function

    ''' <summary>Retrieves the quantity of this quote line</summary>
    ''' <param name="quoteLine">The source object</param>
    Public Function GetQuantity(quoteLine As QuoteLine) As Double
        Dim decimals As Integer
        Integer.TryParse(quoteLine.GetItem(1, "quotelne_qtydecimal"), decimals)
        Dim quantity As Integer
        Integer.TryParse(quoteLine.GetItem(1, "quotelne_qty"), quantity)
        ' Quantity is stored as a scaled whole number, so 1250 with 2 decimals gives 12.5. If
        ' a field is blank or not a whole number, TryParse leaves 0, so missing decimals mean
        ' whole units and a missing quantity gives 0.
        Return quantity / (10.0 ^ decimals)
    End Function

    ''' <summary>Gets the unit price of this quote line</summary>
    ''' <param name="quoteLine">The source object</param>
    ''' <param name="useForeignCurrency">Should the foreign currency price be used?</param>
    ''' <param name="currencyDecimals">The number of decimals in the currency. This is an optional value and only used if the decimals have not been explicitly specified in the quote line record</param>
    Public Function GetUnitPrice(quoteLine As QuoteLine, useForeignCurrency As Boolean, currencyDecimals As Integer) As Double
        Dim fieldName As String, fCurrDec As Integer = currencyDecimals
        ' Each currency reads its own price field and its own decimal count, so the price and
        ' its scale always come from the same side.
        If useForeignCurrency Then
            fieldName = "quotelne_fcurrprice"
            If Not Integer.TryParse(quoteLine.GetItem(1, "quotelne_fselldecimals"), fCurrDec) Then fCurrDec = currencyDecimals
        Else
            fieldName = "quotelne_price"
            If Not Integer.TryParse(quoteLine.GetItem(1, "quotelne_selldecimals"), fCurrDec) Then fCurrDec = currencyDecimals
        End If
        ' The raw price text is scaled by the decimal count chosen above.
        Return CDbl(XmlApiUtilities.CurrencyValueToDecimal(quoteLine.GetItem(1, fieldName), fCurrDec))
    End Function

    ''' <summary>Gets the value of this quote line (after discounts)</summary>
    ''' <param name="quoteLine">The source object</param>
    ''' <param name="unitPrice">The unit (each) value of an item/service</param>
    ''' <param name="quote">An optional parameter that can be specified for performance optimization if the quote has already been loaded prior to being passed into this method</param>
    Public Function GetDiscountedValue(quoteLine As QuoteLine, unitPrice As Double, Optional quote As Quote = Nothing) As Double
        ' Quantity is read before the quote is touched, so a bad quantity field simply gives 0
        ' and still returns a value.
        Dim quantity = GetQuantity(quoteLine)
        Dim quoteLoadedHere = False
        Try
            If quote Is Nothing Then
                quoteLoadedHere = True
                quote = GetQuote(quoteLine)
                quote.Load(CInt(quoteLine.GetItem(1, "quotelne_quoteno")))
            End If
            Dim discountPercent As Double = 0.0
            Double.TryParse(quoteLine.GetItem(1, "quotelne_discount"), discountPercent)
            discountPercent /= 100
            Return unitPrice * quantity * ((100 - discountPercent) / 100)
        Finally
            ' Only a quote created inside this method is disposed here. A quote passed in by
            ' the caller stays open, and the caller must dispose it.
            If quoteLoadedHere AndAlso quote IsNot Nothing Then quote.Dispose()
        End Try
    End Function

    ''' <summary>Gets the value of this quote line (after discounts)</summary>
    ''' <param name="quoteLine">The source object</param>
    ''' <param name="useForeignCurrency">Should the foreign currency price be used?</param>
    ''' <param name="currencyDecimals">The number of decimals in the currency. This is an optional value and only used if the decimals have not been explicitly specified in the quote line record</param>
    ''' <param name="quote">An optional parameter that can be specified for performance optimization if the quote has already been loaded prior to being passed into this method</param>
    Public Function GetDiscountedValue(quoteLine As QuoteLine, useForeignCurrency As Boolean, currencyDecimals As Integer, Optional quote As Quote = Nothing) As Double
        ' The price is worked out first, and the value is then computed from it by the
        ' overload that takes a unit price.
        Dim unitPrice = GetUnitPrice(quoteLine, useForeignCurrency, currencyDecimals)
        Return GetDiscountedValue(quoteLine, unitPrice, quote)
    End Function

End Module


Friend Class XmlApiUtilities

    ''' <summary>
    ''' Blank input returns 0. All other text must be numeric.
    ''' </summary>
    Friend Shared Function CurrencyValueToDecimal(ByRef rawValue As String, ByRef fCurrDec As Integer) As Decimal
        Dim value As Decimal
        ' A blank or whitespace amount counts as zero instead of failing the conversion.
        If String.IsNullOrWhiteSpace(rawValue) Then
            value = 0
        Else
            ' The stored amount is a whole number scaled by the decimal count, so "12345" with
            ' 2 decimals gives 123.45. Text that is not numeric makes the conversion to
            ' Decimal throw.
            value = CType(CType(rawValue, Decimal) / (10 ^ fCurrDec), Decimal)
        End If
        Return value
    End Function

End Class
