' Imports customer-specific price lists from the Enterprise04 accounting toolkit into the
' pricelist table as type S rows, keyed by a hash column called customsort. GetNewSourceReport and
' GetNewTargetReport build updateable reports over the same column list; the target adds opco, a
' code-range filter and customsort ordering. LoadSourceFromExchequer calls
' RetrieveCustomerSpecialPrices, which walks customers in code order and then each active
' customer's discount lines, turning supported lines into source rows. Those rows carry a
' customsort hashed from the same padded layout the SQL expression uses for the target. The base
' class pairs source and target rows on that key, and the settings flags decide which discount
' types and quantity columns take part.
Imports Enterprise04
Imports WeldaVan.Core
Imports WeldaVan.DataWindow
Imports WeldaVan.Database
Imports WeldaVan.Import
Imports Sybase.DataWindow

''' <summary>
''' ImportItem Responsible for importing Price List Customer Records
''' </summary>
Public Class PriceListCustomerImportItem
	Inherits ExchequerImportItem

	''' <summary>
	''' Section name passed to the logger and to the three converters, so all log lines from this
	''' import share one section.
	''' </summary>
	Friend Const LOG_SECTION As String = "pricelistcustomer"
	''' <summary>
	''' Band letters accepted for a band-price line; a band not found here after upper-casing falls
	''' back to A.
	''' </summary>
	Private Const VALID_BANDS As String = "ABCDEFGH"

    ''' <summary>
    ''' Enables every import action and makes customsort the only key used to match source rows
    ''' against target rows.
    ''' </summary>
    Public Sub New(ByVal ao_appObject As WeldaVan.App)
        MyBase.New(ao_appObject)
        ' ImportProperties.All is set before the primary key so the base class treats inserts,
        ' changes and deletes as allowed for this item.
        MyBase.ImportProperties = ImportProperties.All
        MyBase.SetTargetPrimaryKeys(New String() {"customsort"})
    End Sub

	''' <summary>
	''' The source report has the same columns as the target except opco;
	''' RetrieveCustomerSpecialPrices fills it by inserting rows.
	''' </summary>
	Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        Return CType(Me.GetDataStoreFactory(), Import.DataStoreFactory).GetUpdateableReport("pricelist", Me.GetTableColumns())
    End Function

    ''' <summary>
    ''' Builds the shared column list: twelve price-list columns, then the twenty quantity-break
    ''' columns when the setting allows them, then the computed customsort. The quantity columns
    ''' exist only in that case. This matches RetrieveCustomerSpecialPrices, which writes them only
    ''' for quantity-break lines that passed the same setting.
    ''' </summary>
    Private Function GetTableColumns() As List(Of String)
        Dim columns As List(Of String) = New List(Of String)

        columns.AddRange({"pricelisttype", _
                            "pricelistcode", _
                            "currencycode", _
                            "prodref", _
                            "pricelistdesc", _
                            "sellingprice", _
                            "selldecimals", _
                            "allowlinediscount", _
                            "allowoveralldiscount", _
                            "allowsettlementdiscount", _
                            "nextprice", _
                            "cataloguecode"})

        If Me.GetIntegrationItemSettings().SupportsQtyBreaks Then
            columns.AddRange(Me.GetQtyBreakColumns())
        End If

        ' Database side of the match key: the price list code padded to 20 characters, the
        ' currency padded to 3, then the product reference, all hashed. Source rows build the same
        ' string in code before calling HashString, so the two layouts must change together.
        columns.Add("(hash(string(pricelistcode, space(20-length(pricelistcode)), currencycode, space(3-length(currencycode)),prodref))) as customsort")

        Return columns
    End Function

    Private Function GetQtyBreakColumns() As List(Of String)
        Dim columns As List(Of String) = New List(Of String)

        ' Yields quantity1, qtyprice1 through quantity10, qtyprice10, one pair for each of the ten
        ' break slots filled during retrieval.
        For index = 1 To 10
            columns.AddRange({"quantity" & index.ToString, "qtyprice" & index.ToString})
        Next
        Return columns
    End Function

    ''' <summary>
    ''' Target columns are opco followed by the full source list, so the target report also carries
    ''' customsort.
    ''' </summary>
    Private Function GetTargetColumns() As List(Of String)
        Dim columns As List(Of String) = New List(Of String)
        columns.AddRange({"opco"})
        columns.AddRange(Me.GetTableColumns())
        Return columns
    End Function


    ''' <summary>
    ''' Loads only type S price lists for one opco. The code range applies only when userange is 1;
    ''' any other value makes the OR true and the range is ignored. Rows come back in customsort
    ''' order, which TargetAlreadySorted relies on.
    ''' </summary>
    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Dim reportArguments As List(Of KeyValuePair(Of String, String)) = New List(Of KeyValuePair(Of String, String))

        Dim whereText = "pricelist.pricelisttype='S' AND pricelist.opco = :opco AND ((pricelist.pricelistcode >= :from_range AND pricelist.pricelistcode <= :to_range) OR :userange <> 1)"

        Dim clause As New WhereClause(whereText)
        reportArguments.Add(New KeyValuePair(Of String, String)("from_range", "string"))
        reportArguments.Add(New KeyValuePair(Of String, String)("to_range", "string"))
        reportArguments.Add(New KeyValuePair(Of String, String)("userange", "number"))

        Dim report As WeldaVan.DataWindow.DataStore = CType(Me.GetDataStoreFactory(), Import.DataStoreFactory).GetUpdateableReport("pricelist", Me.GetTargetColumns(), clause, reportArguments, "customsort asc")
        ' New rows in the target report start with an empty currency code instead of the column's
        ' default initial value.
        report.Modify("pricelist_currencycode.initial='empty'")
        Return report
    End Function

    Public Overrides Function GetTitle() As String
        Return "Customer Price Lists"
    End Function

    ''' <summary>
    ''' Supplies the price-list settings type whose Supports flags and range values drive retrieval.
    ''' </summary>
    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New PricelistCustomerImportItemSettings(Me.AppObject)
    End Function

    ''' <summary>
    ''' Casts the base class settings to that type so callers can read the Supports flags, From, To
    ''' and RangeType directly.
    ''' </summary>
    Public Function GetIntegrationItemSettings() As PricelistCustomerImportItemSettings
        Return CType(MyBase.GetIntegrationItemSettings(), PricelistCustomerImportItemSettings)
    End Function

    ''' <summary>
    ''' Runs the single customer special price pass. A negative result from an error or a stop is
    ''' passed straight back. Otherwise the returned value is added to a counter that starts at 0,
    ''' and the end-retrieve event is raised with that total minus 1.
    ''' </summary>
    Protected Overrides Function LoadSourceFromExchequer() As Long
        Dim al_oldestFailedConnectionLogId As Long = 0

        'Run Customer Special Prices
        Dim ret As Long = Me.RetrieveCustomerSpecialPrices(al_oldestFailedConnectionLogId)

        If ret < 0 Then
            Return ret
        End If
        al_oldestFailedConnectionLogId += ret
        Me.OnSourceEndRetrieved(Me, New EndRetrieveEventArgs(al_oldestFailedConnectionLogId - 1))
        Return al_oldestFailedConnectionLogId
    End Function

    ''' <summary>
    ''' Opens the toolkit connection under the Sales module.
    ''' </summary>
    Protected Overrides Function GetConnectionModule() As ConnectionModule
        Return WeldaVan.Database.ConnectionModule.Sales
    End Function

    ''' <summary>
    ''' Walks customers in code order and, for each active one, its discount lines, converting
    ''' supported lines into SourceReport rows. al_counter only seeds the running count used in
    ''' progress messages. Returns -1 when positioning fails, a stop is requested or a row cannot be
    ''' inserted. Otherwise it returns the index of the last inserted row, or 0 if none were
    ''' inserted.
    ''' </summary>
    Private Function RetrieveCustomerSpecialPrices(ByVal al_counter As Long) As Long
        Dim elapsedTimer As New Stopwatch

        Dim errstr, lastbilla As String
        ' Ten quantity-break slots, 0 to 9: the start quantity and converted price of each break,
        ' later written to quantity1..10 and qtyprice1..10.
        Dim QtyPrice(9), start_qty(9) As Long
        Dim discbandnew As String
        Dim discval, Discpc As Long

        Dim priceUnitDesc As String = ""

        Dim costUnitDesc As String = ""

        Dim lastcurrcust2 As String
        Dim retcust1, retcust2, retq1 As Long

        Dim qtyfrom, sellcost2, defcostprice As Decimal
        Dim sellprice, costdefault, costdecimals As Long

        Dim strcode, currbilla As String
        Dim currcurrbill2 As Integer
        Dim selldecimals As Long
        Dim qtynum2 As Long
        Dim row As Integer = 0

        Dim GotSpecPrice, gotdiscperc, gotqtydiscperc As Boolean

        ' Settings flags are read once up front; a discount line whose type is switched off jumps
        ' to nextdcust2 and produces no row.
        Dim lb_SupportSpecialPrice As Boolean = Me.GetIntegrationItemSettings().SupportsSpecialPrice
        Dim lb_SupportBandPrice As Boolean = Me.GetIntegrationItemSettings().SupportsBandPrice
        Dim lb_supportsMargin As Boolean = Me.GetIntegrationItemSettings().SupportsMargin
        Dim lb_supportsMarkup As Boolean = Me.GetIntegrationItemSettings().SupportsMarkup
        Dim lb_supportsQtyBreaks As Boolean = Me.GetIntegrationItemSettings().SupportsQtyBreaks
        ' The three converters are disposed, and the customer and discount COM objects released,
        ' in the Finally block on every way out of the method.
        Dim stkConverter As New StockConverter(Me.ExchequerToolkit, PriceListCustomerImportItem.LOG_SECTION, MyBase.AppObject)
        Dim li_selldecimals As Integer
        Dim currConverter As New CurrencyConverter(Me.ExchequerToolkit, Me, PriceListCustomerImportItem.LOG_SECTION)
        Dim dtConverter As DateConverter = New DateConverter(Me.ExchequerToolkit, Me, PriceListCustomerImportItem.LOG_SECTION, MyBase.AppObject)

        Dim exchequerProduct As StockConverter.ExchProduct = Nothing
        Dim ehCust As Enterprise04.IAccount3 = Nothing
        Dim ehCust2Disc As Enterprise04.IAccountDiscount2 = Nothing

        Try
            elapsedTimer.Start()
            Dim rowno As Long = al_counter

            ' Effective dates are honoured only when the toolkit version from GetExchVersion is at
            ' least 66 and the setting is on. Otherwise GotSpecPrice is always True for a known
            ' product.
            Dim lb_supportEffectiveDates As Boolean = GetExchVersion(Me.ExchequerToolkit) >= 66 AndAlso Me.GetIntegrationItemSettings().SupportsEffectiveDates

            AppObject.GetLogger().WriteLine("Support Effective Dates: " & lb_supportEffectiveDates, LOG_SECTION)

            row = 0

            'refresh systemSetup to get current settings 
            Me.ExchequerToolkit.SystemSetup.Refresh()
            ' The system setup was refreshed once just above, so the converters are told not to
            ' refresh it themselves and every conversion in this run uses that one snapshot.
            stkConverter.AutoRefreshSystemSetup = False
            currConverter.AutoRefreshSystemSetup = False
            dtConverter.AutoRefreshSystemSetup = False

            ' Default decimals for selling prices. selldecimals is reset to this on every discount
            ' line because margin and markup lines overwrite it with the cost decimals.
            li_selldecimals = Me.ExchequerToolkit.SystemSetup.ssSalesDecimals
            Me.AppObject.GetLogger().WriteLine("Sell Decimals: " & li_selldecimals, LOG_SECTION)

            ehCust = CType(Me.ExchequerToolkit.Customer, Enterprise04.IAccount3)
            ' Reading by the code index makes GetNext return customers in code order, which the
            ' range check inside the loop depends on.
            ehCust.Index = Enterprise04.TAccountIndex.acIdxCode

            Me.AppObject.GetLogger().WriteLine("From: '" & Me.GetIntegrationItemSettings().From & "'", LOG_SECTION)
            Me.AppObject.GetLogger().WriteLine("To: '" & Me.GetIntegrationItemSettings().To & "'", LOG_SECTION)
            Me.AppObject.GetLogger().WriteLine("RangeType: '" & Me.GetIntegrationItemSettings().RangeType & "'", LOG_SECTION)

            ' A numeric range starts at the first customer code greater than or equal to From; any
            ' other range type starts at the first customer.
            If (Me.GetIntegrationItemSettings().RangeType = RangeType.Numeric) Then
                'Retrieve From Key. If RecordFound then get the first Greater than that value.
                retcust1 = ehCust.GetGreaterThanOrEqual(ehCust.BuildCodeIndex(Me.GetIntegrationItemSettings().From))
            Else
                'Default
                retcust1 = ehCust.GetFirst()
            End If

            Me.AppObject.GetLogger().WriteLine("Ret: '" & retcust1 & "'", LOG_SECTION)


            ' A nonzero status means there is no starting customer. End-of-file text is reported
            ' as a plain message and anything else as an error; both end the import with -1.
            If retcust1 <> 0 Then
                errstr = Me.ExchequerToolkit.LastErrorString
                If LCase(errstr).Contains("end of file reached") Then
                    Me.OnMessage("No customer records found in the Exchequer data.")
                Else
                    Me.OnError(New InvalidOperationException(errstr))
                End If
                Return -1
            End If

            While retcust1 = 0

                ' A stop request abandons the walk with -1, and the Finally block still disposes
                ' and releases everything.
                If (Me.StopRequested) Then
                    Return -1
                End If
                currbilla = Trim(ehCust.acCode)
                ' lastbilla holds the product code of the row last written for this customer; it
                ' is cleared for each new customer.
                lastbilla = ""

                Me.AppObject.GetLogger().WriteLine("Account code: '" & Trim(currbilla) & "'", LOG_SECTION)

                ' The first code outside the configured range ends the whole walk rather than
                ' skipping only that customer, so codes later in index order are never checked.
                If (Not Me.GetIntegrationItemSettings().IsValueInRange(currbilla)) Then
                    Me.AppObject.GetLogger().WriteLine("Not in range: '" & Trim(currbilla) & "'", LOG_SECTION)
                    Exit While
                End If

                Me.AppObject.GetLogger().WriteLine("Account Status: '" & CInt(ehCust.acAccStatus) & "'", LOG_SECTION)
                ' Inactive customers are passed over and their discount lines are never read.
                If ehCust.acAccStatus <> TAccountStatus.asInActive Then
                    ' customer is not inactive, so get special prices
                    ehCust2Disc = CType(ehCust.acDiscounts, Enterprise04.IAccountDiscount2)

                    ' Each discount line of the current customer is visited in turn. Every skip
                    ' jumps to nextdcust2, so GetNext still advances to the next line.
                    retcust2 = ehCust2Disc.GetFirst()
                    While retcust2 = 0
                        selldecimals = li_selldecimals
                        strcode = Trim(ehCust2Disc.adStockCode)

                        Me.AppObject.GetLogger().WriteLine("Product code: " & strcode, LOG_SECTION)

                        ' A discount line whose product the converter cannot find is reported here
                        ' and then dropped by the test below.
                        exchequerProduct = stkConverter.GetProduct(strcode)
                        If (exchequerProduct Is Nothing) Then
                            Me.OnMessage("Discount line exists for customer """ & Trim(currbilla) & """ with product code """ & Trim(strcode) & """." & vbCrLf & "However, this product does not exist in the exchequer database." & vbCrLf & vbCrLf & "It has not been imported - you may wish to delete this invalid line from exchequer.")
                        End If

                        ' Only lines with a non-blank stock code and a known product go further.
                        If strcode > "" And Not (exchequerProduct Is Nothing) Then

                            ' GotSpecPrice decides whether the line is taken. With effective dates
                            ' on, a dated line is taken only when the current date falls inside
                            ' its range, and an undated line is taken unless its code equals
                            ' lastbilla.
                            If lb_supportEffectiveDates Then
                                If ehCust2Disc.adUseEffectiveDates Then
                                    If dtConverter.IsDateInEffectiveRange(ehCust2Disc.adDateEffectiveFrom, ehCust2Disc.adDateEffectiveTo, Me, strcode, currbilla) Then
                                        GotSpecPrice = True
                                    Else
                                        GotSpecPrice = False
                                    End If
                                ElseIf strcode = lastbilla Then
                                    GotSpecPrice = False
                                Else
                                    GotSpecPrice = True
                                End If
                            Else
                                GotSpecPrice = True
                            End If
                            ' Only product types strictly between ssGroup and ssDocument are
                            ' priced. The two discount flags are reset here and set only by
                            ' band-based lines that carry a discount percent.
                            If GotSpecPrice And exchequerProduct.Type > StockConverter.ExchProductType.ssGroup And exchequerProduct.Type < StockConverter.ExchProductType.ssDocument Then
                                gotdiscperc = False
                                gotqtydiscperc = False
                                ' adType chooses how the selling price is found: 0 special price,
                                ' 1 band price, 2 margin on cost, 3 markup on cost, 4 quantity
                                ' breaks. Each case jumps to nextdcust2 when its setting is off.
                                Select Case CStr(ehCust2Disc.adType)
                                    Case "0"
                                        If Not lb_SupportSpecialPrice Then GoTo nextdcust2
                                        ' The special price carries its own currency number, which
                                        ' is later mapped to the row's currency code.
                                        currcurrbill2 = ehCust2Disc.adCurrency
                                        Dim salesprice As Decimal
                                        salesprice = CType(ehCust2Disc.adPrice, Decimal)
                                        ' Converts the toolkit price into sellprice and
                                        ' priceUnitDesc; selldecimals keeps the system default set
                                        ' at the top of the line.
                                        stkConverter.Price_ExchToWeldaVan(strcode, salesprice, sellprice, priceUnitDesc)
                                        Discpc = 0
                                        discval = 0
                                    Case "1"
                                        '21/11/2007: SP-2079

                                        If Not lb_SupportBandPrice Then GoTo nextdcust2
                                        ' The stock object is released in Finally so the COM
                                        ' reference does not outlive this line, even if a band
                                        ' lookup throws.
                                        Dim stk4 As Enterprise04.IStock5 = Nothing
                                        Try
                                            stk4 = CType(ehCust2Disc.adStockCodeI, Enterprise04.IStock5)
                                            Me.AppObject.GetLogger().WriteLine("Discount Band: '" & ehCust2Disc.adPriceBand & "'")
                                            ' A blank band becomes A, and so does any band not in
                                            ' VALID_BANDS after upper-casing, such as z.
                                            If Trim(ehCust2Disc.adPriceBand) = "" Then
                                                discbandnew = "A"
                                            Else
                                                discbandnew = Trim(ehCust2Disc.adPriceBand)
                                            End If
                                            If Not VALID_BANDS.Contains(UCase(discbandnew)) Then
                                                Me.AppObject.GetLogger().WriteLine("Band not valid, setting to A")
                                                discbandnew = "A"
                                            End If
                                            ' Uses the band's own price and currency. For example,
                                            ' a band price of 10.00 with adDiscValue 1.50 gives
                                            ' 8.50, while a zero discount value leaves 10.00.
                                            Dim salesprice As Decimal = CType(stk4.stSalesBands(discbandnew).stPrice, Decimal)
                                            currcurrbill2 = stk4.stSalesBands(discbandnew).stCurrency
                                            If ehCust2Disc.adDiscValue > 0.0 Then
                                                salesprice = salesprice - ehCust2Disc.adDiscValue
                                            End If
                                            '11/04/2012: SP-5257
                                            stkConverter.Price_ExchToWeldaVan(strcode, salesprice, sellprice, priceUnitDesc)
                                            ' The discount percent is not taken off the price; it
                                            ' only makes the row's allowlinediscount 1.
                                            If ehCust2Disc.adDiscPercent > 0.0 Then
                                                gotdiscperc = True
                                            End If

                                            Discpc = 0
                                            discval = 0
                                        Finally
                                            If Not stk4 Is Nothing Then
                                                Runtime.InteropServices.Marshal.FinalReleaseComObject(stk4)
                                                stk4 = Nothing
                                            End If
                                        End Try
                                    ' Margin on cost: price = cost / (1 - percent / 100). A cost
                                    ' of 60.00 at 25 percent gives 60 / 0.75 = 80.00.
                                    Case "2"
                                        '16/06/2008: SP-2482
                                        If Not lb_supportsMargin Then GoTo nextdcust2
                                        Dim stk4 As Enterprise04.IStock5 = Nothing
                                        Try
                                            stk4 = CType(ehCust2Disc.adStockCodeI, Enterprise04.IStock5)
                                            defcostprice = CType(stk4.stCostPrice, Decimal)
                                            ' Currency comes from the stock's cost price currency
                                            ' rather than a sales band.
                                            currcurrbill2 = stk4.stCostPriceCur
                                            sellcost2 = defcostprice / (1 - (ehCust2Disc.adMarkupMarginPercent / 100))
                                            ' Goes through the cost conversion, so both sellprice
                                            ' and selldecimals come from it instead of the sales
                                            ' defaults.
                                            stkConverter.Cost_ExchToWeldaVan(strcode, sellcost2, costdefault, costdecimals, costUnitDesc)
                                            sellprice = costdefault
                                            selldecimals = costdecimals
                                            Discpc = 0
                                            discval = 0
                                        Finally
                                            If Not stk4 Is Nothing Then
                                                Runtime.InteropServices.Marshal.FinalReleaseComObject(stk4)
                                                stk4 = Nothing
                                            End If
                                        End Try
                                    ' Markup on cost: price = cost * (1 + percent / 100). A cost
                                    ' of 60.00 at 25 percent gives 60 * 1.25 = 75.00.
                                    Case "3"
                                        '16/06/2008: SP-2482
                                        If Not lb_supportsMarkup Then GoTo nextdcust2
                                        Dim stk4 As Enterprise04.IStock5 = Nothing
                                        Try
                                            stk4 = CType(ehCust2Disc.adStockCodeI, Enterprise04.IStock5)
                                            defcostprice = CType(stk4.stCostPrice, Decimal)
                                            currcurrbill2 = stk4.stCostPriceCur
                                            sellcost2 = defcostprice * (1 + (ehCust2Disc.adMarkupMarginPercent / 100))
                                            stkConverter.Cost_ExchToWeldaVan(strcode, sellcost2, costdefault, costdecimals, costUnitDesc)
                                            sellprice = costdefault
                                            selldecimals = costdecimals
                                            Discpc = 0
                                            discval = 0
                                        Finally
                                            If Not stk4 Is Nothing Then
                                                Runtime.InteropServices.Marshal.FinalReleaseComObject(stk4)
                                                stk4 = Nothing
                                            End If
                                        End Try
                                    Case "4"
                                        '16/06/2008: SP-2482
                                        '05/02/2020: SP-8747: this supports Qty Breaks and Special Price By quantity.
                                        If Not lb_supportsQtyBreaks Then GoTo nextdcust2
                                        '05/02/2020: SP-8747: the lb_supportsQtyBreaks parameter was 'lb_supportsSpecialPriceByQty'
                                        '  fix this to supports Qty breaks, and not both Qty breaks and special Price.
                                        For qtynum = 0 To 9
                                            ' All ten slots are cleared first, so slots after the
                                            ' last break are written as quantity 0 and price 0.
                                            start_qty(qtynum) = 0
                                            QtyPrice(qtynum) = 0
                                        Next qtynum
                                        ' qtynum2 is the index of the next slot to fill.
                                        qtynum2 = 0
                                        Dim stk5 As Enterprise04.IStock5 = Nothing
                                        Try
                                            stk5 = CType(ehCust2Disc.adStockCodeI, Enterprise04.IStock5)
                                            retq1 = ehCust2Disc.adQtyBreaks.GetFirst() ' assign the first break in the list
                                            ' A quantity-break line with no breaks produces no
                                            ' row.
                                            If retq1 <> 0 Then GoTo nextdcust2
                                            If retq1 = 0 Then
                                                ' Fills at most ten slots, one for each break, in
                                                ' the order GetFirst and GetNext return them.
                                                While retq1 = 0 And qtynum2 < 10
                                                    ' The customer's own discount band, forced to A when
                                                    ' it sorts below A or above H, gives the base
                                                    ' selling price stored in sellprice. The breaks fill
                                                    ' only the slot arrays.
                                                    discbandnew = ehCust.acDiscountBand
                                                    If discbandnew < "A" Or discbandnew > "H" Then
                                                        discbandnew = "A"
                                                    End If
                                                    Dim salesprice As Decimal = CType(stk5.stSalesBands(discbandnew).stPrice, Decimal)
                                                    currcurrbill2 = stk5.stSalesBands(discbandnew).stCurrency
                                                    '11/04/2012: SP-5257
                                                    stkConverter.Price_ExchToWeldaVan(strcode, salesprice, sellprice, priceUnitDesc)
                                                    '14/08/08  Support for quantity Special Prices/Quantity Margin/Quantity Markup
                                                    Select Case CStr(ehCust2Disc.adQtyBreaks.qbType)
                                                        ' Special price per break, with its own currency;
                                                        ' the converted price goes straight into the current
                                                        ' slot.
                                                        Case "0"
                                                            salesprice = CType(ehCust2Disc.adQtyBreaks.qbPrice, Decimal)
                                                            currcurrbill2 = ehCust2Disc.adQtyBreaks.qbCurrency
                                                            stkConverter.Price_ExchToWeldaVan(strcode, salesprice, QtyPrice(qtynum2), priceUnitDesc)
                                                            qtyfrom = CType(ehCust2Disc.adQtyBreaks.qbQuantityFrom, Decimal)
                                                            ' CLng rounds a fractional from-quantity to the
                                                            ' nearest whole number, taking halves to even, so
                                                            ' 2.5 becomes 2 and 3.5 becomes 4.
                                                            start_qty(qtynum2) = CLng(qtyfrom)
                                                            Discpc = 0
                                                            discval = 0
                                                        Case "1"
                                                            ' Band price per break: the break's own band, forced
                                                            ' to A outside A to H, minus its discount value when
                                                            ' that value is positive.
                                                            discbandnew = ehCust2Disc.adQtyBreaks.qbPriceBand
                                                            If discbandnew < "A" Or discbandnew > "H" Then
                                                                discbandnew = "A"
                                                            End If
                                                            salesprice = CType(stk5.stSalesBands(discbandnew).stPrice, Decimal)
                                                            currcurrbill2 = stk5.stSalesBands(discbandnew).stCurrency
                                                            '29/01/2015: SP-7023
                                                            If ehCust2Disc.adQtyBreaks.qbDiscValue > 0.0 Then
                                                                salesprice = salesprice - ehCust2Disc.adQtyBreaks.qbDiscValue
                                                            End If
                                                            stkConverter.Price_ExchToWeldaVan(strcode, salesprice, QtyPrice(qtynum2), priceUnitDesc)
                                                            qtyfrom = CType(ehCust2Disc.adQtyBreaks.qbQuantityFrom, Decimal)
                                                            start_qty(qtynum2) = CLng(qtyfrom)
                                                            '29/01/2015: SP-7023
                                                            If ehCust2Disc.adQtyBreaks.qbDiscPercent > 0.0 Then
                                                                gotqtydiscperc = True
                                                            End If
                                                            Discpc = 0
                                                            discval = 0
                                                        ' Margin per break, using the same formula as the
                                                        ' line-level margin. The result is converted with
                                                        ' the price routine and stored only in the slot.
                                                        Case "2"
                                                            '16/06/2008: SP-2482
                                                            currcurrbill2 = stk5.stCostPriceCur
                                                            defcostprice = CType(stk5.stCostPrice, Decimal)
                                                            sellcost2 = defcostprice / (1 - (ehCust2Disc.adQtyBreaks.qbMarkupMarginPercent / 100))
                                                            stkConverter.Price_ExchToWeldaVan(strcode, sellcost2, costdefault, priceUnitDesc)
                                                            qtyfrom = CType(ehCust2Disc.adQtyBreaks.qbQuantityFrom, Decimal)
                                                            start_qty(qtynum2) = CLng(qtyfrom)
                                                            QtyPrice(qtynum2) = costdefault
                                                            Discpc = 0
                                                            discval = 0
                                                        ' Markup per break, using the same formula as the
                                                        ' line-level markup, stored only in the slot.
                                                        Case "3"
                                                            '16/06/2008: SP-2482
                                                            currcurrbill2 = stk5.stCostPriceCur
                                                            defcostprice = CType(stk5.stCostPrice, Decimal)
                                                            sellcost2 = defcostprice * (1 + (ehCust2Disc.adQtyBreaks.qbMarkupMarginPercent / 100))
                                                            stkConverter.Price_ExchToWeldaVan(strcode, sellcost2, costdefault, priceUnitDesc)
                                                            qtyfrom = CType(ehCust2Disc.adQtyBreaks.qbQuantityFrom, Decimal)
                                                            start_qty(qtynum2) = CLng(qtyfrom)
                                                            QtyPrice(qtynum2) = costdefault
                                                            Discpc = 0
                                                            discval = 0
                                                    End Select

                                                    retq1 = ehCust2Disc.adQtyBreaks.GetNext()
                                                    ' When the tenth slot is filled and another break
                                                    ' still exists, the extra breaks are reported and
                                                    ' dropped.
                                                    If qtynum2 = 9 And retq1 = 0 Then
                                                        'SP-9517 No loger limit of 5 break lines.
                                                        OnMessage("More than 10 quantity break lines exist for stock code """ & Trim(strcode) & """." & vbCrLf & "A maximum of 10 have be imported.")
                                                        Exit While
                                                    End If
                                                    ' The slot index advances even for a break type that
                                                    ' matched no case, which leaves that slot at 0.
                                                    qtynum2 = qtynum2 + 1
                                                End While
                                            End If
                                        Finally
                                            If Not stk5 Is Nothing Then
                                                Runtime.InteropServices.Marshal.FinalReleaseComObject(stk5)
                                                stk5 = Nothing
                                            End If
                                        End Try
                                End Select
                            Else
                                GoTo nextdcust2
                            End If
                        Else
                            GoTo nextdcust2
                        End If

                        'ok build the row 
                        If currcurrbill2 <= 1 Then
                            lastcurrcust2 = ""
                        Else
                            lastcurrcust2 = currConverter.Exch_currencyNo_to_ps_currencyCode(currcurrbill2)
                        End If

                        ' A new row is inserted only when the product code differs from the
                        ' previous row's; a repeated code overwrites the row just written.
                        If strcode <> lastbilla Then
                            row = Me.SourceReport.InsertRow()
                        End If
                        lastbilla = strcode

                        ' InsertRow gives row numbers from 1 upward, so a value below 1 is treated
                        ' as a failed insert and aborts the import.
                        If row < 1 Then
                            Me.OnError(New InvalidOperationException("Error while inserting rows."))
                            Return -1
                        End If

                        With Me.SourceReport
                            .SetItemString(row, "pricelist_prodref", Trim(strcode))
                            .SetItemString(row, "pricelist_currencycode", lastcurrcust2)
                            .SetItemString(row, "pricelist_pricelistcode", Trim(currbilla))
                            .SetItemString(row, "pricelist_pricelisttype", "S")

                            'build customsort 
                            Dim customSortPricelistCode As String = Trim(currbilla)
                            customSortPricelistCode = customSortPricelistCode.PadRight(20, " ")
                            Dim customSortCurrencyCode As String = lastcurrcust2
                            customSortCurrencyCode = customSortCurrencyCode.PadRight(3, " ")
                            Dim customSortProdRef = strcode
                            customSortProdRef = customSortProdRef.Trim

                            Dim customsort As String = ImportItem.HashString(customSortPricelistCode & customSortCurrencyCode & customSortProdRef)

                            .SetItemString(row, "customsort", customsort)

                            ' The description comes from the product record, not from the discount
                            ' line.
                            .SetItemString(row, "pricelist_pricelistdesc", exchequerProduct.Description) '10/03/2020: SP-8942
                            .SetItemDecimal(row, "pricelist_sellingprice", CType(sellprice, Decimal))
                            .SetItemDecimal(row, "pricelist_selldecimals", selldecimals)
                            ' Line discount is 1 when a band line carries a discount percent,
                            ' otherwise Discpc, which the cases set to 0. Overall discount is
                            ' likewise 0, settlement discount is always 1 and nextprice is always
                            ' 0.
                            If gotdiscperc Then
                                .SetItemDecimal(row, "pricelist_allowlinediscount", 1)
                            Else
                                .SetItemDecimal(row, "pricelist_allowlinediscount", Discpc)
                            End If
                            .SetItemDecimal(row, "pricelist_allowoveralldiscount", discval)
                            .SetItemDecimal(row, "pricelist_allowsettlementdiscount", 1)
                            .SetItemDecimal(row, "pricelist_nextprice", 0)
                            '16/06/2008: SP-2482
                            '03/10/2013: SP-6263: tidy repeated code.
                            If 4 = ehCust2Disc.adType Then
                                If gotqtydiscperc Then
                                    .SetItemDecimal(row, "pricelist_allowlinediscount", 1)
                                End If

                                .SetItemDecimal(row, "pricelist_quantity1", start_qty(0))
                                .SetItemDecimal(row, "pricelist_qtyprice1", QtyPrice(0))
                                .SetItemDecimal(row, "pricelist_quantity2", start_qty(1))
                                .SetItemDecimal(row, "pricelist_qtyprice2", QtyPrice(1))
                                .SetItemDecimal(row, "pricelist_quantity3", start_qty(2))
                                .SetItemDecimal(row, "pricelist_qtyprice3", QtyPrice(2))
                                .SetItemDecimal(row, "pricelist_quantity4", start_qty(3))
                                .SetItemDecimal(row, "pricelist_qtyprice4", QtyPrice(3))
                                .SetItemDecimal(row, "pricelist_quantity5", start_qty(4))
                                .SetItemDecimal(row, "pricelist_qtyprice5", QtyPrice(4))
                                .SetItemDecimal(row, "pricelist_quantity6", start_qty(5))
                                .SetItemDecimal(row, "pricelist_qtyprice6", QtyPrice(5))
                                .SetItemDecimal(row, "pricelist_quantity7", start_qty(6))
                                .SetItemDecimal(row, "pricelist_qtyprice7", QtyPrice(6))
                                .SetItemDecimal(row, "pricelist_quantity8", start_qty(7))
                                .SetItemDecimal(row, "pricelist_qtyprice8", QtyPrice(7))
                                .SetItemDecimal(row, "pricelist_quantity9", start_qty(8))
                                .SetItemDecimal(row, "pricelist_qtyprice9", QtyPrice(8))
                                .SetItemDecimal(row, "pricelist_quantity10", start_qty(9))
                                .SetItemDecimal(row, "pricelist_qtyprice10", QtyPrice(9))
                                '29/01/2015: SP-7023
                            End If
                            ' rowno counts rows written, starting from al_counter. It feeds
                            ' progress messages and events but not the return value.
                            rowno = rowno + 1
                            Me.OnSourceRetrieved("Loading " & Trim(currbilla) & " " & rowno)
                        End With
nextdcust2:
                        retcust2 = ehCust2Disc.GetNext()
                    End While
                End If
                ' Advances to the next customer. The row-retrieved event fires once for each
                ' in-range customer with the running count.
                retcust1 = ehCust.GetNext()
                Me.OnSourceRowRetrieved(New RowRetrievedEventArgs(rowno))
                Me.AppObject.GetLogger().WriteLine("Source Rows Retrieved: '" & rowno & "'", LOG_SECTION)
            End While

            ' Timing and the end-retrieve event are reached only when the walk ends normally, not
            ' on the -1 returns.
            elapsedTimer.Stop()
            'SP-9770: Re-inserted time taken to complete import within log.
            Me.AppObject.GetLogger().WriteLine("Time taken: " & elapsedTimer.Elapsed.ToString, LOG_SECTION)
            Me.OnSourceEndRetrieved(rowno)
            'SP-3074
        Finally
            ' Disposes the converters and releases the COM objects held in ehCust and ehCust2Disc
            ' on every exit, including errors and early returns.
            If Not stkConverter Is Nothing Then
                stkConverter.Dispose()
                stkConverter = Nothing
            End If

            If Not currConverter Is Nothing Then
                currConverter.Dispose()
                currConverter = Nothing
            End If

            If Not dtConverter Is Nothing Then
                dtConverter.Dispose()
                dtConverter = Nothing
            End If


            If Not ehCust Is Nothing Then
                Runtime.InteropServices.Marshal.FinalReleaseComObject(ehCust)
                ehCust = Nothing
            End If
            If Not ehCust2Disc Is Nothing Then
                Runtime.InteropServices.Marshal.FinalReleaseComObject(ehCust2Disc)
                ehCust2Disc = Nothing
            End If

        End Try

        ' Index of the last inserted row, or 0 when none was inserted; LoadSourceFromExchequer
        ' adds this to its counter.
        Return row

    End Function

    ''' <summary>
    ''' Leaves the matching on customsort to the base class and only logs the customer and product
    ''' of a target row about to be deleted. The result is returned unchanged.
    ''' </summary>
    Protected Overrides Function ComparePrimaryKey(ByVal ai_sourceRow As Integer, ByVal ai_targetRow As Integer) As ImportProperties
        Dim importEvent As ImportProperties
        importEvent = MyBase.ComparePrimaryKey(ai_sourceRow, ai_targetRow)
        Select Case importEvent
            Case ImportProperties.DeleteRow 'ELSE DO NOTHING   
                Me.AppObject.GetLogger().WriteLine("Deleting Row, customer '" & Me.TargetReport.GetItem(ai_targetRow, "pricelist_pricelistcode") & "', product '" & Me.TargetReport.GetItem(ai_targetRow, "pricelist_prodref") & "'", LOG_SECTION)
            Case ImportProperties.InsertRow 'ELSE DO NOTHING  
            Case ImportProperties.RowChanged
            Case ImportProperties.NoChanges
        End Select
        Return importEvent
    End Function

    ''' <summary>
    ''' Source rows are inserted in customer and discount-line order, not in customsort order.
    ''' </summary>
    Protected Overrides ReadOnly Property SourceAlreadySorted() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The target query orders by customsort ascending, so its rows already arrive in key order.
    ''' </summary>
    Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
