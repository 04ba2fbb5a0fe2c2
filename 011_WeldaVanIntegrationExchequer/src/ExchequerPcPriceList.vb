' Builds the source side of a price-list import from an Exchequer company: each customer's
' discount lines are read through the toolkit COM objects and flattened into rows of a DataWindow
' data store, one row per customer and stock code. The constructor marks the item as previewable,
' range-capable and merging, and makes the hashed customsort column the key that pairs source rows
' with target rows. LoadSourceFromExchequer hands the work to RetrieveCustomerDiscountLines. That
' method walks customers in code order and applies the From/To key range from the item settings.
' It converts prices, discounts and currency codes with the helper converters, then releases the
' COM objects and converters it still holds before returning.
Imports WeldaVan.Integration
Imports WeldaVan.Import

Public Class ExchequerPcPriceList
    Inherits ExchequerImportItem

    ''' <summary>
    ''' Section name passed to the converters and the logger so their messages are grouped under
    ''' this item.
    ''' </summary>
    Private Const LOG_SECTION As String = "pcpricelistimportitem"

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
        ' The import flags are combined with Or, so each one is a separate bit that can be tested
        ' on its own.
        Me.ImportProperties = WeldaVan.Import.ImportProperties.MergingSource Or WeldaVan.Import.ImportProperties.PreviewRequired _
            Or WeldaVan.Import.ImportProperties.RangesSupported
        ' customsort is the only target key; RetrieveCustomerDiscountLines fills it with a hash of
        ' company, product, customer code and currency, so rows from both sides pair up on that
        ' hash.
        Me.SetTargetPrimaryKeys("customsort")
    End Sub

#Region " Properties "
    Protected Overrides ReadOnly Property SourceAlreadySorted() As Boolean
        Get
            ' Source rows are inserted in customer-code order while their key is a hash, so they
            ' are not in key order when loading ends.
            Return False
        End Get
    End Property
    Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
        Get
            Return True
        End Get
    End Property
    Protected Overrides ReadOnly Property SourceRetrievalMethod() As WeldaVan.Import.RetrievalMethod
        Get
            Return WeldaVan.Import.RetrievalMethod.ByRowPosition
        End Get
    End Property
    Protected Overrides ReadOnly Property TargetRetrievalMethod() As WeldaVan.Import.RetrievalMethod
        Get
            Return WeldaVan.Import.RetrievalMethod.ByRowPosition
        End Get
    End Property
#End Region

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        ' Source and target use the same DataWindow definition, so both sides expose the same
        ' columns, including customsort and the ten quantity, price, discount and type slots.
        Return New WeldaVan.DataWindow.DataStore("d_accimp_exch_pcpricelist", GetLibraryLocation, Me.AppObject)
    End Function
    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Return New WeldaVan.DataWindow.DataStore("d_accimp_exch_pcpricelist", GetLibraryLocation, Me.AppObject)
    End Function
    Public Overrides Function GetTitle() As String
        Return "Product Category Price List"
    End Function

    Protected Overrides Overloads Function GetNewIntegrationItemSettings() As WeldaVan.Integration.IntegrationItemSettings
        ' Supplies the from/to settings type that the typed GetIntegrationItemSettings overload
        ' below casts to.
        Return New ExchFromToImportItemSettings(Me.AppObject)
    End Function

    Public Overloads Function GetIntegrationItemSettings() As WeldaVan.Integration.Exchequer.ExchFromToImportItemSettings
        ' Typed access to the settings; the retrieval loop reads RangeType, From and To through it
        ' for each customer, so the cast relies on the object built by
        ' GetNewIntegrationItemSettings.
        Return CType(MyBase.GetIntegrationItemSettings(), Integration.Exchequer.ExchFromToImportItemSettings)
    End Function

#Region " Exchequer Extraction "

    Protected Overrides Function LoadSourceFromExchequer() As Long

        Dim ll_RowCount As Long

        ' The running count starts at zero. The value returned is whatever
        ' RetrieveCustomerDiscountLines returns: -1 when no customer could be read, 1 when a stop
        ' was requested, otherwise the last row position it inserted.
        ll_RowCount = RetrieveCustomerDiscountLines(ll_RowCount)

        Return ll_RowCount

    End Function

#End Region


    ''' <summary>
    ''' Returns the connection module to be used with the toolkit which this item operates on.
    ''' </summary>
    Protected Overrides Function GetConnectionModule() As WeldaVan.Database.ConnectionModule
        Return Database.ConnectionModule.ProspectNETModule
    End Function

    ''' <summary>Retrieves the customer-price band link lines, which determine the stock
    ''' item prices for each customer.</summary>
    Protected Function RetrieveCustomerDiscountLines(ByVal al_countstart As Long) As Long

        ' Each array has ten slots, indexes 0 to 9, that map one-to-one onto the quantity1-10,
        ' qtyprice1-10, discount1-10 and disctype1-10 columns of a row; single-price lines use
        ' only slot 0.
        Dim ll_quantitybreaks(9) As Long, ll_pricepertenqty(9) As Long
        Dim ll_qtydiscount(9) As Long, li_return As Long
        Dim ls_message As String = "", ls_pricebreakque(9) As String, ll_pricelistrow As Long, i As Integer
        Dim ld_quantity As Decimal, ld_price As Decimal, ls_pricebandstk As String
        ' ld_decimals holds the sales decimal count read once from system setup and copied into
        ' each row's selldecimals.
        Dim ll_currcode As Long, ld_decimals As Long
        Dim ll_rowcount As Long
        Dim ll_nextok As Long, ll_rownextqty As Long
        ' Output variable for the price converter; it receives the converted value of single-price
        ' lines.
        Dim ll_firstrecok As Long
        Dim ls_product As String = ""
        Dim ls_pricegroup As String = "", ls_product_prev As String = ""
        Dim ls_currency As String
        Dim lb_canprocess As Boolean
        Dim ll_remainder As Long

        'COM objects
        Dim lobj_Product As Enterprise04.IStock5 = Nothing
        Dim lobj_Customer As Enterprise04.IAccount3 = Nothing
        Dim lobj_CustomerPriceBands As Enterprise04.IAccountDiscount2 = Nothing

        'The object for doing the price conversions.
        Dim lobj_PriceConverter As StockConverter = New StockConverter(Me.ExchequerToolkit, LOG_SECTION, AppObject)
        'The object for doing the currency code conversions.
        Dim lobj_CurrencyConverter As CurrencyConverter = New CurrencyConverter(Me.ExchequerToolkit, Me, LOG_SECTION)
        'The object used to handle date conversions.
        Dim lobj_DateConverter As DateConverter = New DateConverter(Me.ExchequerToolkit, Me, LOG_SECTION, AppObject)

        Try

            ' Stays 0 until the first insert, so a run with no qualifying lines returns 0.
            ll_pricelistrow = 0

            ' Counts rows reported to progress; it also goes up when a repeated line reuses the
            ' current row.
            ll_rowcount = al_countstart

            'Determine whether this version of Exchequer supports currency discounts
            Dim ai_version As Integer = GetExchVersion(Me.ExchequerToolkit)
            Dim lb_currenciessupported As Boolean
            ' Below toolkit version 66 each discount line goes straight to the product test; from
            ' 66 on, lines are filtered by effective dates or by repeated product.
            If ai_version >= 66 Then
                lb_currenciessupported = True
            Else
                lb_currenciessupported = False
            End If

            'Determine pence conversion factor from exchequer.
            Me.ExchequerToolkit.SystemSetup.Refresh()

            'Initialise the converters
            lobj_PriceConverter.AutoRefreshSystemSetup = False
            ' With automatic refresh off, the converters work from the system setup refreshed just
            ' above for the whole run instead of re-reading it.
            lobj_CurrencyConverter.AutoRefreshSystemSetup = False

            ld_decimals = Me.ExchequerToolkit.SystemSetup.ssSalesDecimals

            'Set the customer collection to accounts.
            lobj_Customer = Me.ExchequerToolkit.Customer
            ' Indexing by account code makes GetFirst/GetNext return customers in code order, the
            ' same order the key range test below compares in.
            lobj_Customer.Index = Enterprise04.TAccountIndex.acIdxCode

            ' A non-zero result means no first record. The toolkit's error text decides between an
            ' empty ledger and a real failure, and both end the run with -1.
            li_return = lobj_Customer.GetFirst

            If li_return <> 0 Then

                Dim ls_error As String = Me.ExchequerToolkit.LastErrorString

                ' Lower-cased before the check so the match does not depend on the toolkit's
                ' capitalisation.
                If LCase(ls_error).Contains("end of file reached") Then
                    OnMessage("No customer records found in the Exchequer data.")
                Else
                    Me.OnError(New InvalidOperationException(ls_error))
                End If

                Return -1

            Else

                While li_return = 0

                    ' The stop request is checked once per customer, so a stop takes effect only
                    ' between customers; the Finally block still runs its releases.
                    If Not ScheduleItem Is Nothing Then
                        If ScheduleItem.StopRequested Then
                            Return 1
                        End If
                    End If

                    ls_pricegroup = Trim(lobj_Customer.acCode)
                    ' Reset per customer so repeated-product detection never spans two customers.
                    ls_product_prev = ""

                    ' Customers pass when their status is below 3 and either no key range is set
                    ' or the trimmed code lies within From and To inclusive, by string order.
                    ' Example: From "A" and To "C" admit "B100" but not "C100", since "C100" sorts
                    ' after "C".
                    If lobj_Customer.acAccStatus < 3 And (GetIntegrationItemSettings.RangeType <> RangeType.KeyRange _
                                    OrElse (ls_pricegroup >= GetIntegrationItemSettings.From _
                                    And ls_pricegroup <= GetIntegrationItemSettings.To)) Then

                        'Get the collection of price band lines
                        lobj_CustomerPriceBands = lobj_Customer.acDiscounts

                        ' li_return is reused for the discount-line loop; the customer's GetNext
                        ' below overwrites it before the outer While tests it again.
                        li_return = lobj_CustomerPriceBands.GetFirst

                        'Customer found - loop through price bands
                        While li_return = 0

                            ' The stock object for the line can be Nothing when the code has no
                            ' stock record; that case is reported below instead of imported.
                            lobj_Product = lobj_CustomerPriceBands.adStockCodeI
                            ls_product = Trim(lobj_CustomerPriceBands.adStockCode)

                            ' Cleared per line so a previous line's converted price cannot carry
                            ' over.
                            ll_firstrecok = 0

                            If lb_currenciessupported Then

                                'Check if the action line is effective
                                If lobj_CustomerPriceBands.adUseEffectiveDates Then
                                    Dim lb_dateineffectiverange As Boolean
                                    ' A dated line is processed only when the date converter
                                    ' accepts its from/to range. Dated lines are not compared with
                                    ' the previous product, so several dated lines for one product
                                    ' can all pass.
                                    lb_dateineffectiverange = lobj_DateConverter.IsDateInEffectiveRange(lobj_CustomerPriceBands.adDateEffectiveFrom, lobj_CustomerPriceBands.adDateEffectiveTo, Me, ls_product, ls_pricegroup)
                                    If lb_dateineffectiverange Then
                                        lb_canprocess = True
                                    Else
                                        lb_canprocess = False
                                    End If
                                Else
                                    'On rare occasions, dual rows of the same stock code and customer exist due to loading past discounts into Exchequer.
                                    'Retrieve only one row for any given combination of customer and stock item.
                                    If ls_product = ls_product_prev Then
                                        lb_canprocess = False
                                    Else
                                        lb_canprocess = True
                                    End If
                                End If

                            Else
                                ' Older toolkits skip both checks, so every line reaches the
                                ' product test.
                                lb_canprocess = True
                            End If

                            If Not lobj_Product Is Nothing Then
                                ' Lines pass only when they cleared the checks above, the stock
                                ' type is 0 and the stock code is not empty; other lines are
                                ' dropped without a message.
                                If lb_canprocess And lobj_Product.stType = 0 And ls_product > "" Then
                                    'S/t is a stock option
                                    If ls_product = ls_product_prev Then
                                        ' A line with the same product as the last processed one
                                        ' writes into the row already inserted, so its values
                                        ' replace the earlier line's.
                                        ll_pricelistrow = ll_pricelistrow
                                    Else
                                        ll_pricelistrow = Me.SourceReport.InsertRow
                                    End If
                                    ' Updated only for processed lines, so skipped lines do not
                                    ' change what counts as the previous product.
                                    ls_product_prev = ls_product

                                    ' InsertRow gives a 1-based row position; anything below 1
                                    ' means the insert failed and the whole load stops with -1.
                                    If ll_pricelistrow < 1 Then
                                        Me.OnError(New InvalidOperationException("Error while inserting rows."))
                                        Return -1
                                    End If
                                    ' The slots are cleared for each processed line, so a reused
                                    ' row, or a line with fewer quantity breaks, gets zeros and
                                    ' blanks in unused slots rather than earlier values.
                                    For i = 0 To 9
                                        ll_quantitybreaks(i) = 0
                                        ll_pricepertenqty(i) = 0
                                        ll_qtydiscount(i) = 0
                                        ls_pricebreakque(i) = ""
                                    Next
                                    ll_nextok = 0
                                    ' Zero falls into the blank-currency branch below unless a
                                    ' case sets a currency.
                                    ll_currcode = 0

                                    'Add price list details for customer-based prices
                                    Me.SourceReport.SetItem(ll_pricelistrow, "opco", Me.OperatingCompany)
                                    Me.SourceReport.SetItem(ll_pricelistrow, "prodcateg", Trim(ls_product))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "pricegroup", Trim(ls_pricegroup))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "pricetype", "S")
                                    Me.SourceReport.SetItem(ll_pricelistrow, "prodcategdesc", lobj_Product.stDesc(1))
                                    ' adType picks how the line prices the product. Types 0 to 3
                                    ' fill only slot 0, with a type code starting with S. Type 4
                                    ' fills one slot per quantity break, with codes starting with
                                    ' Q. Any other type leaves all slots at their cleared values.
                                    Select Case CStr(lobj_CustomerPriceBands.adType)
                                        Case "0"
                                            ' Use curency price
                                            ls_pricebreakque(0) = "SF"
                                            ll_currcode = lobj_CustomerPriceBands.adCurrency
                                            ld_price = lobj_CustomerPriceBands.adPrice
                                            ' The converter writes its result into its third
                                            ' argument; ls_message collects its message text,
                                            ' which is not read here.
                                            lobj_PriceConverter.Price_ExchToWeldaVan(ls_product, ld_price, ll_firstrecok, ls_message)
                                            ll_pricepertenqty(0) = ll_firstrecok
                                        Case "1"
                                            ' Use Sales price band
                                            ll_currcode = lobj_Product.stSalesBands(lobj_CustomerPriceBands.adPriceBand).stCurrency
                                            If lobj_CustomerPriceBands.adDiscValue > 0 Then
                                                ' The band is appended to the type code, so for a
                                                ' band of A the code becomes "SVA".
                                                ls_pricebreakque(0) = "SV" & Trim(lobj_CustomerPriceBands.adPriceBand)
                                                ld_price = lobj_CustomerPriceBands.adDiscValue
                                                ' The value discount is converted against
                                                ' lobj_Product.stCode rather than the trimmed line
                                                ' code used for fixed prices.
                                                lobj_PriceConverter.Price_ExchToWeldaVan(lobj_Product.stCode, ld_price, ll_firstrecok, ls_message)
                                                ll_qtydiscount(0) = ll_firstrecok
                                            Else
                                                ls_pricebreakque(0) = "SP" & Trim(lobj_CustomerPriceBands.adPriceBand)
                                                ' Percentages are stored times 100 in a whole-number
                                                ' column; 12.5 becomes 1250.
                                                ll_qtydiscount(0) = lobj_CustomerPriceBands.adDiscPercent * 100
                                            End If

                                        Case "2"
                                            ' Both margin types take the currency of the product's
                                            ' cost price.
                                            ll_currcode = lobj_Product.stCostPriceCur
                                            ls_pricebreakque(0) = "SM"
                                            ll_qtydiscount(0) = lobj_CustomerPriceBands.adMarkupMarginPercent * 100
                                        Case "3"
                                            ll_currcode = lobj_Product.stCostPriceCur
                                            ls_pricebreakque(0) = "SU"
                                            ll_qtydiscount(0) = lobj_CustomerPriceBands.adMarkupMarginPercent * 100

                                        Case "4"
                                            'Quantity breaks
                                            'Retrieve the first record from the quantity breaks sub-collection
                                            ll_rownextqty = lobj_CustomerPriceBands.adQtyBreaks.GetFirst

                                            If ll_rownextqty = 0 Then
                                                'retrieve quantity-break rows until we reach the last record pointer.
                                                While ll_rownextqty = 0 And ll_nextok <= 9

                                                    ' Each break overwrites the currency, so the row
                                                    ' ends up with the currency of the last break read.
                                                    ll_currcode = lobj_CustomerPriceBands.adQtyBreaks.qbCurrency
                                                    ls_pricebandstk = lobj_CustomerPriceBands.adQtyBreaks.qbPriceBand
                                                    Select Case CStr(lobj_CustomerPriceBands.adQtyBreaks.qbType)
                                                        Case "0"
                                                            'Stk item code currency type
                                                            ld_price = lobj_CustomerPriceBands.adQtyBreaks.qbPrice
                                                            ' The converted price is written straight into this
                                                            ' slot's price element.
                                                            lobj_PriceConverter.Price_ExchToWeldaVan(ls_product, ld_price, _
                                                                                                    ll_pricepertenqty(ll_nextok), ls_message)
                                                            ld_quantity = lobj_CustomerPriceBands.adQtyBreaks.qbQuantityFrom
                                                            ' The from-quantity is stored in the Long array as a
                                                            ' whole number.
                                                            ll_quantitybreaks(ll_nextok) = ld_quantity
                                                            ls_pricebreakque(ll_nextok) = "QF"
                                                        Case "1"
                                                            If lobj_CustomerPriceBands.adQtyBreaks.qbDiscValue > 0 Then
                                                                ls_pricebreakque(ll_nextok) = "QV" & ls_pricebandstk
                                                                ld_price = lobj_CustomerPriceBands.adQtyBreaks.qbDiscValue
                                                                lobj_PriceConverter.Price_ExchToWeldaVan(lobj_Product.stCode, ld_price _
                                                                    , ll_qtydiscount(ll_nextok), ls_message)
                                                            Else
                                                                ll_qtydiscount(ll_nextok) = lobj_CustomerPriceBands.adQtyBreaks.qbDiscPercent * 100
                                                                ls_pricebreakque(ll_nextok) = "QP" & ls_pricebandstk
                                                            End If

                                                            ld_quantity = lobj_CustomerPriceBands.adQtyBreaks.qbQuantityFrom
                                                            ll_quantitybreaks(ll_nextok) = ld_quantity

                                                        Case "2"
                                                            ls_pricebreakque(ll_nextok) = "QM"
                                                            ll_qtydiscount(ll_nextok) = lobj_CustomerPriceBands.adQtyBreaks.qbMarkupMarginPercent * 100
                                                            ld_quantity = lobj_CustomerPriceBands.adQtyBreaks.qbQuantityFrom
                                                            ll_quantitybreaks(ll_nextok) = ld_quantity
                                                        Case "3"
                                                            ls_pricebreakque(ll_nextok) = "QU"
                                                            ll_qtydiscount(ll_nextok) = lobj_CustomerPriceBands.adQtyBreaks.qbMarkupMarginPercent * 100
                                                            ld_quantity = lobj_CustomerPriceBands.adQtyBreaks.qbQuantityFrom
                                                            ll_quantitybreaks(ll_nextok) = ld_quantity
                                                    End Select


                                                    ' Advancing before the limit check lets that check
                                                    ' tell whether an eleventh break exists.
                                                    ll_rownextqty = lobj_CustomerPriceBands.adQtyBreaks.GetNext


                                                    ' Reached only after slot 9 is filled and another
                                                    ' break is found. Example: a line with 12 breaks
                                                    ' fills slots 0 to 9, reports the message and
                                                    ' ignores the last two. A line with exactly 10
                                                    ' breaks ends normally once ll_nextok reaches 10.
                                                    If ll_nextok = 9 And ll_rownextqty = 0 Then
                                                        'Too many quantity break lines
                                                        OnMessage(String.Format("More than 10 quantity break lines exist for stock code ""{0}"".{1}A maximum of 10 have be imported.", Trim(ls_product), vbCrLf))
                                                        Exit While
                                                    End If

                                                    ll_nextok = ll_nextok + 1
                                                End While
                                            End If
                                    End Select

                                    'Set currency
                                    If ll_currcode <= 1 Then
                                        ls_currency = ""
                                    Else
                                        ls_currency = lobj_CurrencyConverter.Ps_currencycode_to_exch_currencyno(ll_currcode)
                                    End If

                                    ' Fixed widths keep the fields from running together before
                                    ' hashing. Product "AB" becomes "AB" plus 18 spaces, so within
                                    ' one company each field sits at a fixed offset. The same
                                    ' customer, product and currency yield the same key.
                                    Dim hashPriceKey As String = ImportItem.HashString(String.Concat(Me.OperatingCompany, ls_product.Trim.PadRight(20), ls_pricegroup.Trim.PadRight(25), ls_currency.PadRight(3)))

                                    'Add standard fields....primary key fields first
                                    Me.SourceReport.SetItem(ll_pricelistrow, "customsort", hashPriceKey)
                                    Me.SourceReport.SetItem(ll_pricelistrow, "currencycode", ls_currency)
                                    Me.SourceReport.SetItem(ll_pricelistrow, "selldecimals", ld_decimals)

                                    'Add remianing standard fields...
                                    Me.SourceReport.SetItem(ll_pricelistrow, "quantity1", ll_quantitybreaks(0))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "quantity2", ll_quantitybreaks(1))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "quantity3", ll_quantitybreaks(2))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "quantity4", ll_quantitybreaks(3))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "quantity5", ll_quantitybreaks(4))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "quantity6", ll_quantitybreaks(5))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "quantity7", ll_quantitybreaks(6))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "quantity8", ll_quantitybreaks(7))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "quantity9", ll_quantitybreaks(8))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "quantity10", ll_quantitybreaks(9))

                                    Me.SourceReport.SetItem(ll_pricelistrow, "qtyprice1", ll_pricepertenqty(0))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "qtyprice2", ll_pricepertenqty(1))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "qtyprice3", ll_pricepertenqty(2))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "qtyprice4", ll_pricepertenqty(3))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "qtyprice5", ll_pricepertenqty(4))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "qtyprice6", ll_pricepertenqty(5))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "qtyprice7", ll_pricepertenqty(6))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "qtyprice8", ll_pricepertenqty(7))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "qtyprice9", ll_pricepertenqty(8))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "qtyprice10", ll_pricepertenqty(9))

                                    Me.SourceReport.SetItem(ll_pricelistrow, "discount1", ll_qtydiscount(0))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "discount2", ll_qtydiscount(1))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "discount3", ll_qtydiscount(2))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "discount4", ll_qtydiscount(3))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "discount5", ll_qtydiscount(4))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "discount6", ll_qtydiscount(5))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "discount7", ll_qtydiscount(6))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "discount8", ll_qtydiscount(7))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "discount9", ll_qtydiscount(8))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "discount10", ll_qtydiscount(9))

                                    Me.SourceReport.SetItem(ll_pricelistrow, "disctype1", ls_pricebreakque(0))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "disctype2", ls_pricebreakque(1))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "disctype3", ls_pricebreakque(2))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "disctype4", ls_pricebreakque(3))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "disctype5", ls_pricebreakque(4))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "disctype6", ls_pricebreakque(5))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "disctype7", ls_pricebreakque(6))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "disctype8", ls_pricebreakque(7))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "disctype9", ls_pricebreakque(8))
                                    Me.SourceReport.SetItem(ll_pricelistrow, "disctype10", ls_pricebreakque(9))

                                    ll_rowcount = ll_rowcount + 1

                                    ' Progress is reported per processed line, text first, then
                                    ' the count.
                                    Me.OnSourceRetrieved("Loading " & CStr(ll_rowcount))
                                    Me.OnSourceRowRetrieved(ll_rowcount)


                                End If 'If lobj_Product.stType = 0

                            Else
                                ' Lines whose stock code has no stock record are reported and
                                ' skipped; the loop continues with the next line.
                                OnMessage("Discount lines exist for the customer """ & ls_pricegroup & """ with the stock code """ & Trim(ls_product) & """." & vbCrLf & _
                                          "However, this product/category does not exist in the Exchequer Database." & vbCrLf & _
                                          "It has not been imported - you may wish to delete this invalid line from exchequer.")
                            End If

                            ' Moving to the next line is the only way out of this loop, which ends
                            ' when GetNext returns non-zero.
                            li_return = lobj_CustomerPriceBands.GetNext

                        End While

                    End If

                    ' After each customer, a forced collection runs whenever the running count is
                    ' a multiple of 2000, including 0, so toolkit COM wrappers from earlier
                    ' customers can be reclaimed during long runs.
                    Math.DivRem(ll_rowcount, 2000, ll_remainder)
                    If ll_remainder = 0 Then
                        System.GC.Collect()
                    End If

                    li_return = lobj_Customer.GetNext
                End While
            End If

            ' The final count is passed as Integer; the function itself returns the last inserted
            ' row position.
            Me.OnSourceEndRetrieved(CInt(ll_rowcount))
            Return ll_pricelistrow

        Catch ex As Exception

            ' Logs the customer and stock code being processed when the exception was raised, then
            ' rethrows so callers still see the original exception.
            AppObject.GetLogger.WriteLine("Last details before crash: " & vbCrLf & _
                                          "Account: " & ls_pricegroup & vbCrLf & _
                                          "Prod Categ: " & ls_product, LOG_SECTION)

            Throw

        Finally

            'Release the COM objects
            If (Not lobj_Product Is Nothing) Then
                ' Only the objects still referenced when the method ends are released here;
                ' references replaced on earlier passes of the loops are not.
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lobj_Product)
                lobj_Product = Nothing
            End If

            If (Not lobj_Customer Is Nothing) Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lobj_Customer)
                lobj_Customer = Nothing
            End If

            If (Not lobj_CustomerPriceBands Is Nothing) Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lobj_CustomerPriceBands)
                lobj_CustomerPriceBands = Nothing
            End If

            'Release the converters
            If Not lobj_PriceConverter Is Nothing Then
                ' The converters are disposed whether the run finished, stopped or threw.
                lobj_PriceConverter.Dispose()
                lobj_PriceConverter = Nothing
            End If

            If Not lobj_CurrencyConverter Is Nothing Then
                lobj_CurrencyConverter.Dispose()
                lobj_Product = Nothing
            End If

            If Not lobj_DateConverter Is Nothing Then
                lobj_DateConverter.Dispose()
                lobj_Product = Nothing
            End If
            ' A final forced collection follows the releases.
            System.GC.Collect()

        End Try

    End Function


End Class
