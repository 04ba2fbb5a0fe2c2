' Shows special pricing for one quote product in the first report row. LoadTab runs the base
' retrieval and then, unless delayed, unpacks the item's arguments and calls the quantity handler
' with quantity zero; later QuantityChanged events from the tab item use the same handler. The
' handler acts only after the control has loaded, rvMain has its data store, and this page is the
' selected tab. It then looks up the quote's currency code and mask, kept per quote, and takes
' prices from the cache or from sp_calculateforcrm. LoadTab needs SetDetailTabItem to have run
' first, since that sets _spDetail and hooks its events.
Namespace CRM.Detail
''' <summary>
''' Tab that fills row 1 of rvMain with a product's special price, line value, discount and line
''' total for one quote quantity. Results are cached per quote, company, product and quantity.
''' </summary>
Public Class ProductsSpecialPricingTabItemControl
    Inherits DetailTabPageReportControl

    Private WithEvents _spDetail As ProductsSpecialPricingTabItem
    Private _app As App
    Private _quoteNo As Integer
    Private _quote As XmlApi.Quote
    Private _quotelne As XmlApi.QuoteLine
    Private _loaded As Boolean

    ''' <summary>
    ''' Arguments of the last quantity change that was handled. The currency code and mask below are
    ''' fetched while empty, and cleared when the quote number changes.
    ''' </summary>
    Private _lastQuoteNo As Integer
    Private _lastQuoteFcurr As String
    Private _lastQuoteCurrMask As String
    Private _lastOperatingCompany As String
    Private _lastProductCode As String
    Private _lastQuantity As Decimal

    ''' <summary>
    ''' Key is quote number, operating company, product code and quantity, joined by a null
    ''' character. Value layout: 0
    ''' home price, 1 home line value, 2 discount, 3 home line total, 4 foreign price, 5 foreign
    ''' line value, 6 foreign line total.
    ''' </summary>
    Private _specialPriceCache As Dictionary(Of String, Decimal())

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides Sub SetDetailTabItem(detailTabItem As BaseDetailTabItem)
        MyBase.SetDetailTabItem(detailTabItem)
        ' Assigning the base-typed item to the WithEvents field hooks its QuantityChanged event,
        ' and requires the item to be a ProductsSpecialPricingTabItem.
        _spDetail = detailTabItem
        ' Each page gets its own app instance, and the quote and quote line objects are bound to
        ' it.
        _app = App.SharedInstance.GetNewAppInstance(True)
        _quotelne = New XmlApi.QuoteLine(_app)
        _quotelne.NewRecord()
        _quote = New XmlApi.Quote(_app)
    End Sub

    Private Function GetQuote(ByVal quoteNo As Integer) As XmlApi.Quote
        ' Loads only when the number differs from the last one; _quoteNo starts at 0, so a request
        ' for quote 0 returns the quote object without loading it.
        If Not _quoteNo = quoteNo Then
            _quote.Load(quoteNo)
            _quoteNo = quoteNo
        End If
        Return _quote
    End Function

    Private ReadOnly Property IsSelectedTab As Boolean
        Get
            ' Assumes the control sits directly on a TabPage whose parent is the tab control, as
            ' DetailTabControl.LoadTabs arranges.
            Dim tabcontrol As Forms.TabControl = Parent.Parent
            If Not tabcontrol.SelectedIndex < 0 Then
                If tabcontrol.TabPages.Item(tabcontrol.SelectedIndex).Equals(Parent) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Get
    End Property
    Private Sub _spDetail_QuantityChanged(sender As Object, e As ProductSpecialPricingQuantityChangedEventArgs) Handles _spDetail.QuantityChanged

        Try

            ' The event is ignored before Load, before the base binds the data store, while
            ' another tab is shown, or when there is no row to write to; LoadTab inserts that row.
            If Not (_loaded AndAlso DwSet AndAlso IsSelectedTab) OrElse rvMain.RowCount < 1 Then
                Exit Sub
            End If

            ' True when the quote, company, product or quantity differs from the last call; a
            ' repeat of the same four values skips the lookups below and goes straight to the
            ' cache.
            If Not (_lastQuoteNo = e.QuoteNo AndAlso _lastOperatingCompany = e.OperatingCompany AndAlso _lastProductCode = e.ProductCode) OrElse _lastQuantity <> e.Quantity Then

                ' The currency code and mask depend only on the quote, so they are kept across
                ' company, product or quantity changes within the same quote.
                If _lastQuoteNo <> e.QuoteNo Then
                    _lastQuoteFcurr = Nothing
                    _lastQuoteCurrMask = Nothing
                End If
                _lastQuoteNo = e.QuoteNo
                _lastOperatingCompany = e.OperatingCompany
                _lastProductCode = e.ProductCode
                _lastQuantity = e.Quantity
                ' An empty code is fetched again each time this block runs; further down, an empty
                ' code selects the home-currency figures.
                If String.IsNullOrEmpty(_lastQuoteFcurr) Then
                    _lastQuoteFcurr = App.SharedInstance.GetConnectionFactory.GetConnectionManager.ExecuteScalar("SELECT fcurr FROM dba.quotehdr WHERE quoteno = ?", _lastQuoteNo).ToString
                End If

                ' Calculate currency mask
                If String.IsNullOrEmpty(_lastQuoteCurrMask) Then
                    ' The batch takes the code as its only parameter. An empty code matches the
                    ' homecurrency masks; any other code matches the fcurrency mask for that code
                    ' plus any homecurrency mask with the same code. The scalar result is used.
                    _lastQuoteCurrMask = App.SharedInstance.GetConnectionFactory.GetConnectionManager.ExecuteScalar( _
                        "BEGIN" & vbCrLf & _
                        "                                DECLARE     cc  VARCHAR(3);" & vbCrLf & _
                        "                                SET         cc = ?;" & vbCrLf & _
                        "    " & vbCrLf & _
                        "                                SELECT      hc.currmask AS currencyMask" & vbCrLf & _
                        "                                FROM        DBA.homecurrency hc " & vbCrLf & _
                        "                                WHERE       hc.currcode = cc " & vbCrLf & _
                        "                                OR          cc = ''" & vbCrLf & _
                        "                                UNION" & vbCrLf & _
                        "                                SELECT      fc.fcurrmask AS currencyMask" & vbCrLf & _
                        "                                FROM        DBA.fcurrency fc" & vbCrLf & _
                        "                                WHERE       fc.fcurrcode = cc" & vbCrLf & _
                        "                                AND         cc <> '';" & vbCrLf & _
                        "                            END;", _lastQuoteFcurr).ToString
                    ' Falls back to a two-decimal mask with thousands grouping; for example,
                    ' 1234.5 shows as 1,234.50 in a culture using comma and point.
                    If String.IsNullOrEmpty(_lastQuoteCurrMask) Then _lastQuoteCurrMask = "#,###,##0.00"
                End If

            End If

            ' Check if price is stored in the cache
            If _specialPriceCache Is Nothing Then
                ' Created on first use and only ever added to, so prices stay cached for the life
                ' of the control.
                _specialPriceCache = New Dictionary(Of String, Decimal())
            End If

            ' Example: quote 1024, company "A", product "P100" and quantity 5 give those four
            ' texts joined by null characters. Decimal.ToString keeps scale, so quantities 5 and
            ' 5.00 make different keys.
            Dim ls_cacheKey As String = _lastQuoteNo.ToString() & ChrW(0) & _lastOperatingCompany & ChrW(0) & _lastProductCode & ChrW(0) & _lastQuantity.ToString()
            If _specialPriceCache.ContainsKey(ls_cacheKey) Then

                ' Cached data found, retrieve it from the cache and use it to populate the report
                Dim la_cacheData() As Decimal = _specialPriceCache.Item(ls_cacheKey)
                ' An empty currency code selects the home figures at indexes 0, 1 and 3; otherwise
                ' the foreign figures at 4, 5 and 6 are used, with the discount at index 2 shared
                ' by both.
                If String.IsNullOrEmpty(_lastQuoteFcurr) Then
                    rvMain.SetItem(1, "sell_price", la_cacheData(0).ToString(_lastQuoteCurrMask))
                    rvMain.SetItem(1, "line_price", la_cacheData(1).ToString(_lastQuoteCurrMask))
                    ' The escaped percent sign is literal, so the stored percentage is not scaled:
                    ' 12.5 shows as 12.50%.
                    rvMain.SetItem(1, "discount", la_cacheData(2).ToString("#0.00\%"))
                    rvMain.SetItem(1, "line_total", la_cacheData(3).ToString(_lastQuoteCurrMask))
                Else
                    rvMain.SetItem(1, "sell_price", la_cacheData(4).ToString(_lastQuoteCurrMask))
                    rvMain.SetItem(1, "line_price", la_cacheData(5).ToString(_lastQuoteCurrMask))
                    rvMain.SetItem(1, "discount", la_cacheData(2).ToString("#0.00\%"))
                    rvMain.SetItem(1, "line_total", la_cacheData(6).ToString(_lastQuoteCurrMask))
                End If

            Else

                ' The placeholders take company, product, currency code, quantity, quote number,
                ' then 1 and 1, in that order; the null arguments are fixed in the SQL.
                Dim ls_special As String = "SELECT * FROM dba.sp_calculateforcrm(?,?,?,?,null,?,null,null,?,?)"
                Using dr As IDataReader = App.SharedInstance.GetConnectionFactory.GetConnectionManager.ExecuteReader(ls_special, _lastOperatingCompany, _
                                                                                                            _lastProductCode, _lastQuoteFcurr, _lastQuantity, _
                                                                                                            _lastQuoteNo, 1, 1)
                    ' If no row comes back, nothing is written or cached, so the same key queries
                    ' again next time.
                    If dr.Read Then
                        If String.IsNullOrEmpty(_lastQuoteFcurr) Then
                            rvMain.SetItem(1, "sell_price", SafeConvert(dr("home_price_decimal")).ToString(_lastQuoteCurrMask))
                            rvMain.SetItem(1, "line_price", SafeConvert(dr("home_linevalue_decimal")).ToString(_lastQuoteCurrMask))
                            rvMain.SetItem(1, "discount", SafeConvert(dr("discount_decimal")).ToString("#0.00\%"))
                            ' Line total is line value less the percentage discount: line value
                            ' 200 with discount 10 gives 200 × (1 − 0.10) = 180.00.
                            rvMain.SetItem(1, "line_total", (SafeConvert(dr("home_linevalue_decimal")) * (Decimal.One - (SafeConvert(dr("discount_decimal")) / 100))).ToString(_lastQuoteCurrMask))
                        Else
                            rvMain.SetItem(1, "sell_price", SafeConvert(dr("foreign_price_decimal")).ToString(_lastQuoteCurrMask))
                            rvMain.SetItem(1, "line_price", SafeConvert(dr("foreign_linevalue_decimal")).ToString(_lastQuoteCurrMask))
                            rvMain.SetItem(1, "discount", SafeConvert(dr("discount_decimal")).ToString("#0.00\%"))
                            rvMain.SetItem(1, "line_total", (SafeConvert(dr("foreign_linevalue_decimal")) * (Decimal.One - (SafeConvert(dr("discount_decimal")) / 100))).ToString(_lastQuoteCurrMask))
                        End If

                        ' Save to cache
                        _specialPriceCache.Add(ls_cacheKey,
                                           New Decimal() {
                                           SafeConvert(dr("home_price_decimal")),
                                           SafeConvert(dr("home_linevalue_decimal")),
                                           SafeConvert(dr("discount_decimal")),
                                           (SafeConvert(dr("home_linevalue_decimal")) * (Decimal.One - (SafeConvert(dr("discount_decimal")) / 100))),
                                           SafeConvert(dr("foreign_price_decimal")),
                                           SafeConvert(dr("foreign_linevalue_decimal")),
                                           (SafeConvert(dr("foreign_linevalue_decimal")) * (Decimal.One - (SafeConvert(dr("discount_decimal")) / 100)))
                                               }
                    )

                    End If
                End Using

            End If


        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' DBNull counts as zero; any other value goes through CDec, and a value it cannot convert
    ''' raises an exception that the handler catches.
    ''' </summary>
    Private Function SafeConvert(value As Object) As Decimal
        If Convert.IsDBNull(value) Then
            Return 0
        Else
            Return CDec(value)
        End If
    End Function

    Public Overrides Function LoadTab(e As System.ComponentModel.CancelEventArgs, ab_delayRefresh As Boolean) As Long
        ' The base LoadTab runs first, so an undelayed load retrieves the report before row 1 is
        ' written.
        Dim ll_retval As Integer = MyBase.LoadTab(e, ab_delayRefresh)
        If Not ab_delayRefresh Then
            ' Send in a dummy value to get the report to show a blank line
            Dim la_args() As Object = _spDetail.GetArgs
            If la_args Is Nothing Then Return ll_retval
            ' The first argument packs a one-character code followed by the product code, so
            ' "AP100" gives "A" and "P100"; the second argument is the quote number.
            Dim as_opcode As String = CStr(la_args(0)).Substring(0, 1)
            Dim as_productcode As String = CStr(la_args(0)).Substring(1)
            Dim li_quoteno As Integer = CInt(la_args(1))
            ' The handler writes to row 1, so an empty report gets a row first.
            If rvMain.RowCount < 1 Then rvMain.InsertRow()
            ' Calling the handler directly applies the same checks, so nothing is priced unless
            ' this tab is selected and the control has loaded.
            _spDetail_QuantityChanged(Me, New ProductSpecialPricingQuantityChangedEventArgs(li_quoteno, as_opcode, as_productcode, 0D))
        End If
        Return ll_retval
    End Function

    Private Sub ProductsSpecialPricingTabItemControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' The quantity handler waits for this flag, so events raised before the control loads
            ' are ignored.
            _loaded = True
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
End Class
End Namespace
