' Imports stock quantity breaks from the accounts toolkit into the zaccounts.exch_sp_stockqtybreak
' table. LoadSourceFromExchequer fills the source report through RetrieveCustomerSpecialPrices,
' which walks stock records by code within the configured range and calls AddLine once per
' quantity break. The target report holds the current table rows for the operating company,
' limited to the range. Rows on both sides are matched on customsort, a lowercased hash of stock
' code, start date and start quantity, which AddLine computes in code and GetTableColumns computes
' in SQL. ComparePrimaryKey only adds logging of deletions to the inherited comparison.
Imports Enterprise04
Imports WeldaVan.Import
Imports System.Linq
Imports System.Collections.Generic
Imports WeldaVan.DataWindow
Imports Sybase.DataWindow
Imports System

Public Class StockQuantityBreakImportItem : Inherits ExchequerImportItem

    Friend Const LOG_SECTION As String = "pricelistcustomer"
    Private Const VALID_BANDS As String = "ABCDEFGH"
    Private _dateConverter As DateConverter
    Private _currencyConverter As CurrencyConverter

    ' Default from/to dates when not being used
    Private _minDate As Date = "1901-01-01"
    ''' <summary>
    ''' The start date is part of the customsort key, so giving undated breaks these fixed bounds
    ''' keeps their key the same from run to run.
    ''' </summary>
    Private _maxDate As Date = "2500-01-01"

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
        ' Set values that need to be set for new imports
        ImportProperties = CType(15, ImportProperties)

        ' Rows are matched on customsort alone. An edit to stock code, start date or start
        ' quantity therefore yields a different key, and the old and new rows no longer match.
        SetTargetPrimaryKeys("customsort")
        PerformCataloguePriorityChecks = False
    End Sub

    ''' <summary>
    ''' Source rows are added in stock-code order, which is not the order of the hashed customsort
    ''' key.
    ''' </summary>
    Protected Overrides ReadOnly Property SourceAlreadySorted As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Agrees with the customsort asc ordering requested in GetNewTargetReport.
    ''' </summary>
    Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
        Get
            ' Target is imported with database sort on
            Return True
        End Get
    End Property

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        Return CType(GetSourceDataStoreFactory(), Import.DataStoreFactory).GetUpdateableReport("zaccounts.exch_sp_stockqtybreak", GetTableColumns())
    End Function

    ''' <summary>
    ''' Column list shared by source and target. The final entry computes customsort in SQL by
    ''' joining the trimmed stock code, the start date as text and the start quantity with six
    ''' decimals, then lowercasing and hashing the result. AddLine builds the same string for source
    ''' rows, so a change here must be matched there.
    ''' </summary>
    Private Function GetTableColumns() As List(Of String)
        Dim sl_columns As New List(Of String)()

        sl_columns.AddRange(New String() {"stockcode", "startdate", "enddate", "startqty", "endqty", "currencycode", "discountpercent", _
                                          "discountvalue", "upliftpercent", "price", "priceband", "typecode", "useeffectivedates"})

        sl_columns.Add("hash(lower(string(trim(stockcode),trim(cast(startdate as varchar(32))),trim(cast(startqty as decimal(30, 6)))))) as customsort")

        Return sl_columns
    End Function

    Private Function GetTargetColumns() As List(Of String)
        ' Target rows carry opco_code in addition to the shared columns.
        Dim sl_columns As New List(Of String) From {"opco_code"}
        sl_columns.AddRange(GetTableColumns())

        Return sl_columns
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Dim sl_extraArgs As New List(Of KeyValuePair(Of String, String))
        ' The stock-code range only applies when :userange is 1. Any other value makes the OR
        ' true, so every stock code for the operating company is returned.
        Dim coreWhere As String = "opco = :opco AND ((stockcode >= :from_range AND stockcode <= :to_range) OR :userange <> 1)"
        Dim whClause As New Database.WhereClause(coreWhere)

        ' These extra arguments declare the types of the three range placeholders used in the
        ' where clause.
        sl_extraArgs.Add(New KeyValuePair(Of String, String)("from_range", "string"))
        sl_extraArgs.Add(New KeyValuePair(Of String, String)("to_range", "string"))
        sl_extraArgs.Add(New KeyValuePair(Of String, String)("userange", "number"))

        Return CType(GetTargetDataStoreFactory(), Import.DataStoreFactory).GetUpdateableReport("zaccounts.exch_sp_stockqtybreak", GetTargetColumns(), whClause, sl_extraArgs, "customsort asc")

    End Function

    Public Overrides Function GetTitle() As String
        Return "Stock Quantity Breaks"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New FromToImportItemSettings(AppObject)
    End Function

    ''' <summary>
    ''' Shadows the base accessor to return the settings already cast to FromToImportItemSettings,
    ''' the type GetNewIntegrationItemSettings creates.
    ''' </summary>
    Public Shadows Function GetIntegrationItemSettings() As FromToImportItemSettings
        Return CType(MyBase.GetIntegrationItemSettings(), FromToImportItemSettings)
    End Function

    ''' <summary>
    ''' A negative result from the retrieval is passed through as the failure. Otherwise the count
    ''' of stock items read is returned, e.g. 0 plus 42 items gives 42.
    ''' </summary>
    Protected Overrides Function LoadSourceFromExchequer() As Long
        Dim ll_count As Long
        Dim ll_ret As Long
        ' Shared function to load customer special prices
        ll_ret = RetrieveCustomerSpecialPrices(ll_count)
        If ll_ret < 0 Then
            Return ll_ret
        Else
            ll_count += ll_ret
            Return ll_count
        End If

    End Function

    Protected Overrides Function GetConnectionModule() As Database.ConnectionModule
        Return Database.ConnectionModule.ExchequerSalesOrders
    End Function

    ''' <summary>
    ''' Appends one source row for a quantity break. Stock code, dates, flag, currency, type and
    ''' quantities are always set. The value columns depend on qbType, and types not listed set none
    ''' of them.
    ''' </summary>
    Private Function AddLine(stockCode As String, qtyBreak As IQuantityBreak2) As Integer
        Dim ll_row As Integer
        Dim as_date As String
        Dim ad_dateFrom As Date?
        Dim ad_dateTo As Date?
        Dim as_currencyCode As String

        ll_row = (SourceReport.InsertRow())

        SourceReport.SetItem(ll_row, "exch_sp_stockqtybreak_stockcode", stockCode)

        ' With effective dates on, each date goes through the date converter and the flag is 1.
        ' With them off, the break gets the full _minDate to _maxDate span and the flag is 0.
        If qtyBreak.qbUseEffectiveDates Then
            as_date = qtyBreak.qbDateEffectiveFrom
            ad_dateFrom = If(_dateConverter.GetDateOrNull(as_date), _minDate)
            as_date = qtyBreak.qbDateEffectiveTo
            ad_dateTo = If(_dateConverter.GetDateOrNull(as_date), _maxDate)
            SourceReport.SetItem(ll_row, "exch_sp_stockqtybreak_useeffectivedates", "1")
        Else
            ad_dateFrom = _minDate
            ad_dateTo = _maxDate
            SourceReport.SetItem(ll_row, "exch_sp_stockqtybreak_useeffectivedates", "0")
        End If

        ' An empty or unreadable date falls back to _minDate or _maxDate above.
        SourceReport.SetItemDate(ll_row, "exch_sp_stockqtybreak_startdate", ad_dateFrom.Value)
        SourceReport.SetItemDate(ll_row, "exch_sp_stockqtybreak_enddate", ad_dateTo.Value)

        ' The toolkit's currency number is translated into the system's currency code before it is
        ' stored.
        as_currencyCode = _currencyConverter.Exch_currencyNo_to_ps_currencyCode(qtyBreak.qbCurrency)
        SourceReport.SetItem(ll_row, "exch_sp_stockqtybreak_currencycode", as_currencyCode)

        SourceReport.SetItem(ll_row, "exch_sp_stockqtybreak_typecode", qtyBreak.qbType)

        SourceReport.SetItem(ll_row, "exch_sp_stockqtybreak_startqty", qtyBreak.qbQuantityFrom)
        SourceReport.SetItem(ll_row, "exch_sp_stockqtybreak_endqty", qtyBreak.qbQuantityTo)

        ' Type 0 stores band and price, type 1 stores band and discount percent, types 2 and 3
        ' store the markup or margin percent as uplift, and type 5 stores a discount value.
        Select Case qtyBreak.qbType
            Case 1
                SourceReport.SetItem(ll_row, "exch_sp_stockqtybreak_priceband", qtyBreak.qbPriceBand)
                SourceReport.SetItem(ll_row, "exch_sp_stockqtybreak_discountpercent", qtyBreak.qbDiscPercent)

            Case 2, 3
                SourceReport.SetItem(ll_row, "exch_sp_stockqtybreak_upliftpercent", qtyBreak.qbMarkupMarginPercent)

            Case 0
                SourceReport.SetItem(ll_row, "exch_sp_stockqtybreak_priceband", qtyBreak.qbPriceBand)
                SourceReport.SetItem(ll_row, "exch_sp_stockqtybreak_price", qtyBreak.qbPrice)

            Case 5
                SourceReport.SetItem(ll_row, "exch_sp_stockqtybreak_discountvalue", qtyBreak.qbDiscValue)

            Case Else

        End Select

        ' Mirrors the SQL customsort expression. For example, stock code ' AB1 ' with
        ' from-quantity 5 gives 'ab1', then the start date as yyyy-MM-dd, then '5.000000'. The
        ' quantity has six decimals, a leading zero and no grouping, so 1200 becomes 1200.000000.
        ' The whole string is lowercased and passed to HashString, and as_date is reused to hold
        ' the hash.
        as_date = HashString((Trim(stockCode) + Trim(ad_dateFrom.Value.ToString("yyyy-MM-dd")) + Trim(FormatNumber(qtyBreak.qbQuantityFrom, 6, TriState.True, TriState.False, TriState.False))).ToLower)
        SourceReport.SetItem(ll_row, "customsort", as_date)

        Return ll_row

    End Function

    ' Retrieve special prices
    Private Function RetrieveCustomerSpecialPrices(ByVal al_counter As Long) As Long
        ' Walks stock records in code order and adds a row for each quantity break. Returns -1
        ' when there are no records, on a toolkit error or on a stop request, and otherwise the
        ' number of stock items read.
        Dim ll_counter As Long = 0
        Dim la_watch As New Stopwatch
        Dim ls_error As String, ll_ret As Long, ll_lines As Long
        Dim ll_recordCount As Long
        Dim as_productCode As String
        Dim al_res As Integer
        Dim ll_sellDec As Integer
        Dim ex_stock As Enterprise04.IStock = Nothing
        Dim ex_qtyBreak As Enterprise04.IQuantityBreak2 = Nothing
        Try
            la_watch.Start()
            ' ll_lines starts at the caller's counter, so the final ll_lines minus al_counter is
            ' the number of stock items read in this call.
            ll_lines = al_counter

            ' Log the version of the toolkit.
            Dim as_toolkitVersion As String = ExchequerToolkit.Version
            AppObject.GetLogger().WriteLine("Exchequer Toolkit Version: " + as_toolkitVersion, LOG_SECTION)

            ' This used to update the source object from the target object after conversions made to the SetupTargetRow method, we want it to always update the source one.
            _dateConverter = New DateConverter(Me.ExchequerToolkit, Me, LOG_SECTION, AppObject)
            _currencyConverter = New CurrencyConverter(Me.ExchequerToolkit, Me, LOG_SECTION)

            ' Refresh is called before reading the sales decimals, which are only logged here.
            ExchequerToolkit.SystemSetup.Refresh()
            ll_sellDec = ExchequerToolkit.SystemSetup.ssSalesDecimals

            AppObject.GetLogger().WriteLine("Sell Decimals: " + CStr(ll_sellDec), LOG_SECTION)

            ex_stock = ExchequerToolkit.Stock

            ' Walking by the code index means codes arrive in sorted order. That is what lets the
            ' loop below stop at the first code outside the range.
            ex_stock.Index = Enterprise04.TStockIndex.stIdxCode

            AppObject.GetLogger().WriteLine("From: '" + GetIntegrationItemSettings().From + "'", LOG_SECTION)
            AppObject.GetLogger().WriteLine("To: '" + GetIntegrationItemSettings().To + "'", LOG_SECTION)
            AppObject.GetLogger().WriteLine("RangeType: '" + CStr(GetIntegrationItemSettings().RangeType) + "'", LOG_SECTION)

            If GetIntegrationItemSettings().RangeType = RangeType.FromTo Then
                ' For a from-to range, the walk starts at the first code at or after From;
                ' otherwise it starts at the first stock record.
                ll_ret = ex_stock.GetGreaterThanOrEqual(ex_stock.BuildCodeIndex(GetIntegrationItemSettings().From))
            Else
                ll_ret = ex_stock.GetFirst()
            End If

            AppObject.GetLogger().WriteLine("Ret: '" + CStr(ll_ret) + "'", LOG_SECTION)

            ' Any non-zero result means there is no starting record. The toolkit's error text
            ' separates an empty file, reported as a message, from a real error.
            If Not ll_ret = 0 Then
                ' Return if there aren't any records
                ls_error = ExchequerToolkit.LastErrorString
                If LCase(ls_error).Contains("end of file reached") Then
                    OnMessage("No customer records found in the Exchequer data.")
                Else
                    OnError(New InvalidOperationException(ls_error))
                End If
                Return -1
            End If

            ' Loop round for each stock item and its quantity breaks
            Do
                If StopRequested Then
                    Return -1
                End If

                as_productCode = Trim(ex_stock.stCode)
                AppObject.GetLogger().WriteLine("Product code: " + as_productCode, LOG_SECTION)

                If Not GetIntegrationItemSettings().IsValueInRange(as_productCode) Then
                    AppObject.GetLogger().WriteLine("Not in range: '" + as_productCode + "'", LOG_SECTION)
                    ' Exit Do ends the whole walk, not just this item, because every later code
                    ' sorts after this one.
                    Exit Do
                End If

                ex_qtyBreak = ex_stock.stQtyBreaks
                al_res = ex_qtyBreak.GetFirst
                ' The current item's quantity breaks are read with GetFirst, then GetNext until a
                ' non-zero result, and each break becomes one source row.
                Do While al_res = 0
                    ' Line in using the lower and upper bands
                    AddLine(as_productCode, ex_qtyBreak)
                    ll_recordCount += 1
                    al_res = ex_qtyBreak.GetNext

                Loop

                ll_lines += 1
                OnSourceRetrieved("Loading " + as_productCode + " " + CStr(ll_lines))

                ll_ret = ex_stock.GetNext

                ' Any non-zero GetNext result is taken as the end of the stock records.
                If ll_ret = 0 Then Continue Do
                Exit Do

            Loop

            ' Totals are reported only when the walk ends normally; the early returns above skip
            ' them.
            OnSourceRowRetrieved(New RowRetrievedEventArgs(CInt(ll_lines)))

            AppObject.GetLogger().WriteLine("Source Rows Retrieved: '" + CStr(ll_lines) + "'", LOG_SECTION)

            la_watch.Stop()
            AppObject.GetLogger().WriteLine("Time taken: " + la_watch.Elapsed.ToString(), LOG_SECTION)

            OnSourceEndRetrieved(CInt(ll_lines))

        Finally
            ' Make sure we close database junk to prevent leaks
            If Not ex_stock Is Nothing Then
                ' FinalReleaseComObject drops the runtime's references to the toolkit objects,
                ' whether the walk finished, returned early or threw.
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(ex_stock)
                ex_stock = Nothing
            End If

            If Not ex_qtyBreak Is Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(ex_qtyBreak)
                ex_qtyBreak = Nothing
            End If

            If Not _dateConverter Is Nothing Then
                _dateConverter.Dispose()
                _dateConverter = Nothing
            End If

            If Not _currencyConverter Is Nothing Then
                _currencyConverter.Dispose()
                _currencyConverter = Nothing
            End If

        End Try

        Return ll_lines - al_counter

    End Function

    ''' <summary>
    ''' Returns the base comparison unchanged. The only addition is that a deletion logs the stock
    ''' code and start quantity of the target row being removed.
    ''' </summary>
    Protected Overrides Function ComparePrimaryKey(ai_sourceRow As Integer, ai_targetRow As Integer) As ImportProperties
        Dim li_ret As ImportProperties = MyBase.ComparePrimaryKey(ai_sourceRow, ai_targetRow)

        Select Case li_ret
            Case ImportProperties.DeleteNotInSource
                AppObject.GetLogger().WriteLine("Deleting Row, product '" + Convert.ToString(TargetReport.GetItem(ai_targetRow, "exch_sp_stockqtybreak_stockcode")) + "', start quantity '" + _
                             Convert.ToString(TargetReport.GetItem(ai_targetRow, "exch_sp_stockqtybreak_startqty")) + "'", LOG_SECTION)
            Case ImportProperties.AmendedInSource

            Case ImportProperties.Duplicates

            Case ImportProperties.NewInSource

        End Select

        Return li_ret

    End Function

End Class
