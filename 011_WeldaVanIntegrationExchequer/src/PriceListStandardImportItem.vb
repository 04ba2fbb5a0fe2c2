' Builds a standard price list from Exchequer stock records: one source row per qualifying stock
' item for each sales band A to H that is not excluded, plus an extra row for the RRP band.
' LoadSourceFromExchequer calls RetrievePriceBands, which walks the stock file in code order and
' gathers up to ten quantity breaks per item into fixed arrays. It then writes each band row with
' its converted price, currency code, break quantities and break prices. Every row gets a hashed
' customsort value built from band code, currency and stock code, the key the constructor declares
' for the target. The converters share one system setup refreshed at the start, and they are
' disposed with the COM stock object when retrieval ends.
Imports Enterprise04
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class PriceListStandardImportItem
   Inherits ExchequerImportItem
   Private Const LOG_SECTION As String = "priceliststandardimportitem"

   Sub New(ByVal appObject As App)
      MyBase.New(appObject)

      Me.ImportProperties = ImportProperties.ImportSpecificsEditable + ImportProperties.UsesImportMode + ImportProperties.UsesOverwriteFlag + ImportProperties.OverwriteFlagEnabled
      ' customsort is the target key; RetrievePriceBands fills that column with a hash per source
      ' row, so changing how the hash is built changes which target rows match.
      Me.SetTargetPrimaryKeys("customsort")
   End Sub

#Region "Import Pricing"
   ''' <summary>
   ''' Source rows are written in stock code then band order, not in customsort order, so the source
   ''' is reported unsorted while the target is reported as already sorted.
   ''' </summary>
   Protected Overrides ReadOnly Property SourceAlreadySorted() As Boolean
      Get
         Return False
      End Get
   End Property

   Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
      Get
         Return True
      End Get
   End Property

   ''' <summary>
   ''' Both sides use custom retrieval; on the source side the rows come from
   ''' LoadSourceFromExchequer in this class.
   ''' </summary>
   Protected Overrides ReadOnly Property SourceRetrievalMethod() As WeldaVan.Import.RetrievalMethod
      Get
         Return Import.RetrievalMethod.Custom
      End Get
   End Property

   Protected Overrides ReadOnly Property TargetRetrievalMethod() As WeldaVan.Import.RetrievalMethod
      Get
         Return Import.RetrievalMethod.Custom
      End Get
   End Property

   ''' <summary>
   ''' Source and target use the same DataStore definition, so every column RetrievePriceBands sets
   ''' must exist in it.
   ''' </summary>
   Public Overrides Function GetNewSourceReport() As DataStore
      Return New DataStore("d_accimp_exch_pricelistgroup",
                           GetLibraryLocation(), AppObject())
   End Function

   Public Overrides Function GetNewTargetReport() As DataStore
      Return New DataStore("d_accimp_exch_pricelistgroup",
                           GetLibraryLocation(), AppObject())
   End Function

   Public Overrides Function GetTitle() As String
      Return "Standard Price List"
   End Function

   ''' <summary>
   ''' The settings object supplies RangeType, From and To, which RetrievePriceBands reads to limit
   ''' the stock codes. The Shadows accessor below uses DirectCast and throws if the base settings
   ''' are of another type.
   ''' </summary>
   Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
      Return New ExchFromToImportItemSettings(AppObject)
   End Function

   Public Shadows Function GetIntegrationItemSettings() As ExchFromToImportItemSettings
      Return DirectCast(MyBase.GetIntegrationItemSettings(), ExchFromToImportItemSettings)
   End Function

   ''' <summary>
   ''' Starts from a count of zero and adds what RetrievePriceBands returns: the last inserted
   ''' source row number, or 1 when a scheduled stop was requested.
   ''' </summary>
   Protected Overrides Function LoadSourceFromExchequer() As Long
      Dim lReturn As Long
      Dim lCurrentRowCount, lNextRowCount As Long

      lNextRowCount = RetrievePriceBands(lCurrentRowCount)
      ' A negative result from RetrievePriceBands signals failure and is returned unchanged.
      ' Otherwise the end-retrieved event receives the total.
      If lNextRowCount < 0 Then 'Error.
         lReturn = lNextRowCount
      Else
         lCurrentRowCount += lNextRowCount
         OnSourceEndRetrieved(Me, New Sybase.DataWindow.EndRetrieveEventArgs(lCurrentRowCount))

         lReturn = lCurrentRowCount
      End If

      Return lReturn
   End Function

   Protected Overrides Function GetConnectionModule() As Database.ConnectionModule
      Return Database.ConnectionModule.ExchequerEnterprise
   End Function

   ''' <summary>
   ''' Fills SourceReport with price list rows for stock records in range. al_counter only seeds the
   ''' progress counter. Returns the last inserted row number, 0 if none, 1 on a scheduled stop, or
   ''' -1 when the first stock read fails. An exception is logged and flagged with SetErrorLoading,
   ''' and the last row number is still returned.
   ''' </summary>
   Private Function RetrievePriceBands(ByVal al_counter As Long) As Long
      Dim lNextRow As Long
      Dim lRowCounter As Long

      Dim lCurrentExchRecord As Long
      Dim lNextExchRecord As Long
      Dim lNProductCounter As Long
      Dim lNOverallCounter As Long
      Dim lQBCounter As Long
      Dim sIntoBand As String = ""
      Dim sWktHelpMessage As String = ""
      Dim sWktCostHelpMessage As String = ""
      Dim sErrorMessage As String
      Dim sStockCode As String = ""
      Dim lPriceBandCount As Long
      Dim lCurrencyNo As Long

      ' Parallel slots for up to ten quantity breaks: the break quantity, the converted break
      ' price and the Exchequer currency number of that price. Unused slots stay zero and are
      ' still written to every row.
      Dim lAQuantity(9) As Long
      Dim lAPrice(9) As Long
      Dim iACurrencyNo(9) As Integer

      Dim dTempBandPrice As Decimal
      Dim dTempNewBandPrice As Decimal
      Dim dTempSalesPrice As Decimal
      Dim dTempQuantity As Decimal
      ' Price_ExchToWeldaVan writes its results into these Long variables, so the converted prices
      ' kept here are whole numbers.
      Dim dTempFinalNewPrice As Long
      Dim dTempFinalNewAltPrice As Long

      Dim sRrpPriceBand As String
      Dim sExcludePriceBands As String
      Dim sCurrencyCode As String
      Dim bAddProduct As Boolean
      Dim bAddCurrencyLine As Boolean
      Dim bEffectiveDateFound As Boolean
      Dim bConvertSellingPrice As Boolean

      Dim oStock4 As IStock5 = Nothing
      Dim oStockConverter As New StockConverter(ExchequerToolkit, LOG_SECTION, AppObject())
      Dim oCurrencyConverter As New CurrencyConverter(ExchequerToolkit, Me, LOG_SECTION)
      Dim oDateConverter As New DateConverter(ExchequerToolkit, Me, LOG_SECTION, AppObject())

      Try
         ' An empty option defaults to A. After upper-casing, the value must be a single letter
         ' from A to H. "C" passes; "CD" fails on length even though "ABCDEFGH" contains it. That
         ' value and "Z" both fall back to A with a message.
         sRrpPriceBand = AppObject.GetPsSystem.GetSystemOption("exchequer rrp price band", OperatingCompany)
         If sRrpPriceBand = "" Then
            sRrpPriceBand = "A"
         End If
         sRrpPriceBand = sRrpPriceBand.ToUpper
         If Not ("ABCDEFGH").Contains(sRrpPriceBand) Or Len(sRrpPriceBand) > 1 Then
            OnMessage("The band specified as the RRP Price Band in the system options is not valid; it should be between A and H.  For this import Band A has been imported as the RRP instead")
            sRrpPriceBand = "A"
         End If

         ' A band letter found anywhere in this string is skipped for bands A to H, but never for
         ' the RRP row. Contains is case sensitive and this string is not upper-cased, so only
         ' capital letters exclude a band.
         sExcludePriceBands = AppObject.GetPsSystem.GetSystemOption("exchequer exclude price bands", OperatingCompany)
         lNextRow = 0
         lRowCounter = al_counter

         Dim bUseCurrency As Boolean
         ' Effective-date filtering of quantity breaks applies only when the reported Exchequer
         ' version is 66 or higher; with older versions every break is taken.
         If ExchequerImportItem.GetExchVersion(ExchequerToolkit) >= 66 Then
            bUseCurrency = True
         Else
            bUseCurrency = False
         End If
         ' The system setup is refreshed once here and the converters are told not to refresh it
         ' themselves, so every conversion in this run uses the same setup values.
         CType(ExchequerToolkit, IToolkit3).SystemSetup.Refresh()

         oStockConverter.AutoRefreshSystemSetup = False
         oCurrencyConverter.AutoRefreshSystemSetup = False

         Dim iSoDec As Long
         Dim iCostDec As Long

         ' The sales decimals go into each row's selldecimals column.
         iSoDec = CType(ExchequerToolkit, IToolkit3).SystemSetup.ssSalesDecimals
         iCostDec = CType(ExchequerToolkit, IToolkit3).SystemSetup.ssCostDecimals

         oStock4 = CType(ExchequerToolkit, IToolkit3).Stock
         ' Reading by the code index gives stock in code order, which lets the range check below
         ' end the loop at the first code past To.
         oStock4.Index = TStockIndex.stIdxCode


         ' For a limited range the cursor starts at the first code at or after From; otherwise it
         ' starts at the first stock record. A status of 0 means a record was read.
         If GetIntegrationItemSettings.RangeType = RangeType.Limited Then
            lCurrentExchRecord = oStock4.GetGreaterThanOrEqual(oStock4.BuildCodeIndex(GetIntegrationItemSettings.From))
         Else
            lCurrentExchRecord = oStock4.GetFirst
         End If

         If lCurrentExchRecord = 0 Then

            Do While lCurrentExchRecord = 0 'Loop through every retrieved record...
               ' A scheduled stop returns 1 at once. Rows already inserted stay in SourceReport,
               ' and the Finally block still releases the toolkit objects.
               If Not ScheduleItem Is Nothing AndAlso ScheduleItem.StopRequested Then
                  Return 1
               End If

               sStockCode = oStock4.stCode

               ' AndAlso binds tighter than OrElse, so the loop ends when the range is limited and
               ' the trimmed code sorts before From or after To, ignoring case. With From "B100"
               ' and To "B200", "b150" is kept and "B201" ends the loop.
               If GetIntegrationItemSettings.RangeType = RangeType.Limited AndAlso _
                  String.Compare(GetIntegrationItemSettings.From, sStockCode.Trim, System.Globalization.CultureInfo.CurrentCulture, Globalization.CompareOptions.OrdinalIgnoreCase) > 0 OrElse
                  GetIntegrationItemSettings.RangeType = RangeType.Limited AndAlso _
                  String.Compare(GetIntegrationItemSettings.To, sStockCode.Trim, System.Globalization.CultureInfo.CurrentCulture, Globalization.CompareOptions.OrdinalIgnoreCase) < 0 Then
                  Exit Do
               End If

               ' Only stock whose type value lies strictly between NonStock and Service gets rows;
               ' other records are passed over but still advance the cursor.
               If oStock4.stType > StockType.NonStock And oStock4.stType < StockType.Service Then
                  bAddProduct = False
                  ' Break slots are cleared for each qualifying item so that values from the
                  ' previous item never reach this item's rows.
                  lQBCounter = 0
                  For lcount As Integer = 0 To 9
                     lAQuantity(lcount) = 0
                     lAPrice(lcount) = 0
                     iACurrencyNo(lcount) = 0
                  Next

                  ' Breaks are gathered only when the first quantity break reads with status 0;
                  ' otherwise the arrays stay empty and bAddProduct stays False.
                  lNextExchRecord = oStock4.stQtyBreaks.GetFirst
                  If lNextExchRecord = 0 Then
                     ' First pass: looks for any break that uses effective dates and is in range.
                     ' That decides below whether undated breaks count.
                     If bUseCurrency Then
                        bEffectiveDateFound = False
                        Do Until lNextExchRecord <> 0
                           If CObj(oStock4.stQtyBreaks).qbUseEffectiveDates Then
                              If oDateConverter.IsDateInEffectiveRange(CObj(oStock4.stQtyBreaks).qbDateEffectiveFrom, CObj(oStock4.stQtyBreaks).qbDateEffectiveTo, Me, sStockCode, "") = True Then
                                 bEffectiveDateFound = True
                                 Exit Do
                              End If
                           End If
                           lNextExchRecord = oStock4.stQtyBreaks.GetNext
                        Loop
                     End If

                     ' The second pass restarts at the first break and fills at most ten slots.
                     lNextExchRecord = oStock4.stQtyBreaks.GetFirst
                     Do Until lNextExchRecord <> 0 Or lQBCounter >= 10
                        ' On newer versions a dated break is taken only when it is in range, and
                        ' an undated break only when no dated break is in range. A valid dated
                        ' break plus an undated one yields just the dated one; an expired dated
                        ' break plus an undated one yields just the undated one.
                        If bUseCurrency Then
                           If CObj(oStock4.stQtyBreaks).qbUseEffectiveDates Then
                              If oDateConverter.IsDateInEffectiveRange(CObj(oStock4.stQtyBreaks).qbDateEffectiveFrom, CObj(oStock4.stQtyBreaks).qbDateEffectiveTo, Me, sStockCode, "") = True Then
                                 bAddCurrencyLine = True
                              Else
                                 bAddCurrencyLine = False
                              End If
                           Else
                              If bEffectiveDateFound = True Then
                                 bAddCurrencyLine = False
                              Else
                                 bAddCurrencyLine = True
                              End If
                           End If
                        Else
                           bAddCurrencyLine = True
                        End If
                        If bAddCurrencyLine = True Then
                           bAddProduct = True
                           ' Each included break fills the next slot with its quantity-from, its
                           ' converted price and the currency of that price. The break type
                           ' decides where the price comes from.
                           Select Case CStr(oStock4.stQtyBreaks.qbType)
                              Case "0" 'This is a specific price record
                                 iACurrencyNo(lQBCounter) = oStock4.stQtyBreaks.qbCurrency
                                 dTempSalesPrice = oStock4.stQtyBreaks.qbPrice
                                 oStockConverter.Price_ExchToWeldaVan(sStockCode, dTempSalesPrice, dTempFinalNewPrice, sWktHelpMessage)
                                 dTempQuantity = oStock4.stQtyBreaks.qbQuantityFrom
                                 lAQuantity(lQBCounter) = dTempQuantity
                                 lAPrice(lQBCounter) = dTempFinalNewPrice
                                 lNProductCounter = 0
                                 lNOverallCounter = 0

                              ' Type 1 starts from the sales band price the break names, in that
                              ' band's currency, and subtracts any positive discount value. For
                              ' example, a band price of 10.00 with a discount value of 1.50 gives
                              ' 8.50 before conversion.
                              Case "1"
                                 iACurrencyNo(lQBCounter) = oStock4.stSalesBands(oStock4.stQtyBreaks.qbPriceBand).stCurrency
                                 dTempSalesPrice = oStock4.stSalesBands(oStock4.stQtyBreaks.qbPriceBand).stPrice
                                 If oStock4.stQtyBreaks.qbDiscValue > 0 Then
                                    dTempSalesPrice = dTempSalesPrice - oStock4.stQtyBreaks.qbDiscValue
                                 End If

                                 oStockConverter.Price_ExchToWeldaVan(sStockCode, dTempSalesPrice, dTempFinalNewPrice, sWktHelpMessage)
                                 dTempQuantity = oStock4.stQtyBreaks.qbQuantityFrom
                                 lAQuantity(lQBCounter) = dTempQuantity
                                 lAPrice(lQBCounter) = dTempFinalNewPrice
                                 ' A positive discount percent sets the line-discount flag to 1.
                                 ' Each included break overwrites it, so the last included break
                                 ' decides the value written to all band rows of the item.
                                 If oStock4.stQtyBreaks.qbDiscPercent > 0 Then
                                    lNProductCounter = 1
                                 Else
                                    lNProductCounter = 0
                                 End If
                                 lNOverallCounter = 0

                              Case "2" 'This is a cost margin increment
                                 iACurrencyNo(lQBCounter) = oStock4.stCostPriceCur
                                 dTempBandPrice = oStock4.stCostPrice
                                 ' Margin on cost, in the cost price currency: price = cost / (1 -
                                 ' margin/100). Cost 60 with a 40 percent margin gives 60 / 0.6 =
                                 ' 100.
                                 dTempNewBandPrice = dTempBandPrice / (1 - (oStock4.stQtyBreaks.qbMarkupMarginPercent / 100))

                                 ' Cost-based breaks are converted as prices, with the sales
                                 ' decimals that band rows report in selldecimals.
                                 oStockConverter.Price_ExchToWeldaVan(sStockCode, dTempNewBandPrice, dTempFinalNewAltPrice, sWktHelpMessage)
                                 dTempQuantity = oStock4.stQtyBreaks.qbQuantityFrom
                                 lAQuantity(lQBCounter) = dTempQuantity
                                 lAPrice(lQBCounter) = dTempFinalNewAltPrice
                                 lNProductCounter = 0
                                 lNOverallCounter = 0

                              Case "3"
                                 iACurrencyNo(lQBCounter) = oStock4.stCostPriceCur
                                 dTempBandPrice = oStock4.stCostPrice
                                 ' Markup on cost: price = cost * (1 + markup/100). Cost 60 with a
                                 ' 40 percent markup gives 84.
                                 dTempNewBandPrice = dTempBandPrice * (1 + (oStock4.stQtyBreaks.qbMarkupMarginPercent / 100))

                                 oStockConverter.Price_ExchToWeldaVan(sStockCode, dTempNewBandPrice, dTempFinalNewAltPrice, sWktHelpMessage)
                                 dTempQuantity = oStock4.stQtyBreaks.qbQuantityFrom
                                 lAQuantity(lQBCounter) = dTempQuantity
                                 lAPrice(lQBCounter) = dTempFinalNewAltPrice
                                 lNProductCounter = 0
                                 lNOverallCounter = 0

                           End Select

                           ' Only included breaks take a slot, so skipped dated breaks leave no
                           ' gaps in the arrays.
                           lQBCounter = lQBCounter + 1
                        End If

                        ' After the tenth slot is filled, a further break that reads successfully
                        ' triggers the message and stops the loop. If none remains, the loop ends
                        ' on the non-zero status instead.
                        lNextExchRecord = oStock4.stQtyBreaks.GetNext
                        If lQBCounter = 10 And lNextExchRecord = 0 Then
                           OnMessage(String.Format("More than 10 quantity break lines exist for stock code ""{0}"".{1}A maximum of 10 have be imported.", Trim(sStockCode), vbCrLf))
                           Exit Do
                        End If
                     Loop
                  ElseIf lCurrentExchRecord = 4 Then
                     bAddProduct = False
                  End If

                  ' Passes 1 to 8 give bands A to H; pass 9 repeats the RRP band as an extra row
                  ' that is later keyed "*".
                  For lPriceBandCount = 1 To 9
                     bConvertSellingPrice = False
                     If lPriceBandCount = 1 Then
                        sIntoBand = "A"
                     ElseIf lPriceBandCount = 2 Then
                        sIntoBand = "B"
                     ElseIf lPriceBandCount = 3 Then
                        sIntoBand = "C"
                     ElseIf lPriceBandCount = 4 Then
                        sIntoBand = "D"
                     ElseIf lPriceBandCount = 5 Then
                        sIntoBand = "E"
                     ElseIf lPriceBandCount = 6 Then
                        sIntoBand = "F"
                     ElseIf lPriceBandCount = 7 Then
                        sIntoBand = "G"
                     ElseIf lPriceBandCount = 8 Then
                        sIntoBand = "H"
                     ElseIf lPriceBandCount = 9 Then
                        sIntoBand = sRrpPriceBand
                     End If

                     ' Exclusion is tested only for passes 1 to 8, so the RRP pass runs even when
                     ' its letter is excluded.
                     If lPriceBandCount < 9 And sExcludePriceBands.Contains(sIntoBand) Then
                        'Skip excluded price bands
                     Else
                        lCurrencyNo = oStock4.stSalesBands(sIntoBand).stCurrency
                        ' Bands A to H always give a row. The RRP row is added only when the item
                        ' had at least one included quantity break or the band's currency number
                        ' is above 1.
                        If lPriceBandCount <= 8 OrElse (bAddProduct Or lCurrencyNo > 1) Then
                           ' A currency number of 1 or less leaves currencycode empty; higher
                           ' numbers are mapped to a code by the currency converter.
                           If lCurrencyNo <= 1 Then
                              sCurrencyCode = ""
                           Else
                              sCurrencyCode = oCurrencyConverter.Exch_currencyNo_to_ps_currencyCode(lCurrencyNo)
                           End If
                           oStockConverter.Price_ExchToWeldaVan(sStockCode, oStock4.stSalesBands(sIntoBand).stPrice, _
                                                                        dTempFinalNewPrice, _
                                                                        sWktHelpMessage)
                           ' A failed insert raises an error, but the loop carries on and the
                           ' progress counter below still advances.
                           lNextRow = SourceReport.InsertRow()
                           If lNextRow < 1 Then
                              OnError(New InvalidOperationException("Error while inserting rows."))
                           Else
                              SourceReport.SetItem(lNextRow, "prodref", Trim(sStockCode))
                              SourceReport.SetItem(lNextRow, "currencycode", sCurrencyCode)
                              SourceReport.SetItem(lNextRow, "pricelistcode", sIntoBand)
                              SourceReport.SetItem(lNextRow, "pricelisttype", "G")
                              SourceReport.SetItem(lNextRow, "pricelistdesc", oStock4.stDesc(1))

                              If bConvertSellingPrice Then
                                 SourceReport.SetItem(lNextRow, "sellingprice", CStr(oCurrencyConverter.ConvertCurrency_UseExchCurrentRate(dTempFinalNewPrice, _
                                                                                                                              oStock4.stSalesBands(sIntoBand).stCurrency, _
                                                                                                                              1)))
                              Else
                                 SourceReport.SetItem(lNextRow, "sellingprice", CStr(dTempFinalNewPrice))
                              End If
                              SourceReport.SetItem(lNextRow, "selldecimals", CStr(iSoDec))

                              SourceReport.SetItem(lNextRow, "obsolete", CStr(0))
                              ' Line discount follows the last included break. Overall discount is
                              ' 0 on every path here, and settlement discount is always 1.
                              SourceReport.SetItem(lNextRow, "allowlinediscount", CStr(lNProductCounter))
                              SourceReport.SetItem(lNextRow, "allowoveralldiscount", CStr(lNOverallCounter))
                              SourceReport.SetItem(lNextRow, "allowsettlementdiscount", CStr(1))
                              SourceReport.SetItem(lNextRow, "nextprice", CStr(0))
                              SourceReport.SetItem(lNextRow, "nextpricestart", "")

                              ' The RRP row overwrites the band code with "*" and the type with
                              ' "A". This must happen before customsort, because the hash reads
                              ' pricelistcode back from the row.
                              If lPriceBandCount > 8 Then
                                 SourceReport.SetItem(lNextRow, "pricelistcode", "*")
                                 SourceReport.SetItem(lNextRow, "pricelisttype", "A")
                              End If

                              'Calculate the customsort
                              Dim sCustomSort As String
                              ' Hashes the upper-cased band code padded to 20, the currency code
                              ' padded to 3, and the trimmed stock code. For band B, no currency
                              ' and stock " ab12 ", the input is "B", 19 spaces, 3 spaces, then
                              ' "AB12". The RRP row uses "*", so its key differs from the A to H
                              ' rows of the same item.
                              sCustomSort = Import.ImportItem.HashString(UCase(SourceReport.GetItem(lNextRow, "pricelistcode").PadRight(20) & _
                                       sCurrencyCode.PadRight(3) & _
                                       sStockCode.Trim))
                              SourceReport.SetItem(lNextRow, "customsort", sCustomSort)

                              ' Each break price is converted from its own currency to this band's
                              ' currency at Exchequer's current rate, so the same breaks can show
                              ' different prices on different band rows. Empty slots write
                              ' quantity 0 and a converted price of 0.
                              SourceReport.SetItem(lNextRow, "quantity1", CStr(lAQuantity(0)))
                              SourceReport.SetItem(lNextRow, "qtyprice1", CStr(oCurrencyConverter.ConvertCurrency_UseExchCurrentRate(lAPrice(0), _
                                                                                                                        iACurrencyNo(0), _
                                                                                                                        lCurrencyNo)))
                              SourceReport.SetItem(lNextRow, "quantity2", CStr(lAQuantity(1)))
                              SourceReport.SetItem(lNextRow, "qtyprice2", CStr(oCurrencyConverter.ConvertCurrency_UseExchCurrentRate(lAPrice(1), _
                                                                                                                        iACurrencyNo(1), _
                                                                                                                        lCurrencyNo)))
                              SourceReport.SetItem(lNextRow, "quantity3", CStr(lAQuantity(2)))
                              SourceReport.SetItem(lNextRow, "qtyprice3", CStr(oCurrencyConverter.ConvertCurrency_UseExchCurrentRate(lAPrice(2), _
                                                                                                                        iACurrencyNo(2), _
                                                                                                                        lCurrencyNo)))
                              SourceReport.SetItem(lNextRow, "quantity4", CStr(lAQuantity(3)))
                              SourceReport.SetItem(lNextRow, "qtyprice4", CStr(oCurrencyConverter.ConvertCurrency_UseExchCurrentRate(lAPrice(3), _
                                                                                                                        iACurrencyNo(3), _
                                                                                                                        lCurrencyNo)))
                              SourceReport.SetItem(lNextRow, "quantity5", CStr(lAQuantity(4)))
                              SourceReport.SetItem(lNextRow, "qtyprice5", CStr(oCurrencyConverter.ConvertCurrency_UseExchCurrentRate(lAPrice(4), _
                                                                                                                        iACurrencyNo(4), _
                                                                                                                        lCurrencyNo)))
                              SourceReport.SetItem(lNextRow, "quantity6", CStr(lAQuantity(5)))
                              SourceReport.SetItem(lNextRow, "qtyprice6", CStr(oCurrencyConverter.ConvertCurrency_UseExchCurrentRate(lAPrice(5), _
                                                                                                                        iACurrencyNo(5), _
                                                                                                                        lCurrencyNo)))
                              SourceReport.SetItem(lNextRow, "quantity7", CStr(lAQuantity(6)))
                              SourceReport.SetItem(lNextRow, "qtyprice7", CStr(oCurrencyConverter.ConvertCurrency_UseExchCurrentRate(lAPrice(6), _
                                                                                                                        iACurrencyNo(6), _
                                                                                                                        lCurrencyNo)))
                              SourceReport.SetItem(lNextRow, "quantity8", CStr(lAQuantity(7)))
                              SourceReport.SetItem(lNextRow, "qtyprice8", CStr(oCurrencyConverter.ConvertCurrency_UseExchCurrentRate(lAPrice(7), _
                                                                                                                        iACurrencyNo(7), _
                                                                                                                        lCurrencyNo)))
                              SourceReport.SetItem(lNextRow, "quantity9", CStr(lAQuantity(8)))
                              SourceReport.SetItem(lNextRow, "qtyprice9", CStr(oCurrencyConverter.ConvertCurrency_UseExchCurrentRate(lAPrice(8), _
                                                                                                                        iACurrencyNo(8), _
                                                                                                                        lCurrencyNo)))
                              SourceReport.SetItem(lNextRow, "quantity10", CStr(lAQuantity(9)))
                              SourceReport.SetItem(lNextRow, "qtyprice10", CStr(oCurrencyConverter.ConvertCurrency_UseExchCurrentRate(lAPrice(9), _
                                                                                                                         iACurrencyNo(9), _
                                                                                                                         lCurrencyNo)))
                           End If
                           ' The counter and the row events advance once per attempted row,
                           ' including a failed insert.
                           lRowCounter += 1
                           OnSourceRetrieved("Loading " & lRowCounter)
                           OnSourceRowRetrieved(New Sybase.DataWindow.RowRetrievedEventArgs(lRowCounter))
                        End If
                     End If
                  Next
               End If

               'Call the garbage collector every 2000 rows retrieved to reduce the memory used by the system
               Dim lGarbage As Long
               ' This check runs once per stock record. A counter resting on a multiple of 2000,
               ' including 0 before any row, triggers a collection for each record until the
               ' counter moves on.
               Math.DivRem(lRowCounter, 2000, lGarbage)
               If lGarbage = 0 Then
                  GC.Collect()
               End If

               ' Advances to the next stock record; any non-zero status ends the loop.
               lCurrentExchRecord = oStock4.GetNext
               If lQBCounter > 10 Then
                  Exit Do
               End If
            Loop
            GC.Collect()

         Else
            ' Reached only when the first stock read fails. An error text containing "end of file
            ' reached", in any case, is reported as a message rather than an error; both outcomes
            ' return -1.
            sErrorMessage = CType(ExchequerToolkit, IToolkit3).LastErrorString
            If LCase(sErrorMessage).Contains("end of file reached") Then
               OnMessage("No pricelist setup found in the Exchequer data.")
            Else
               OnError(New InvalidOperationException(sErrorMessage))
            End If

            Return -1
         End If

      Catch oException As Exception
         ' The last stock code read is logged with the exception to locate the failing record, and
         ' SetErrorLoading flags the load as failed.
         AppObject.GetLogger.WriteLine("Last details before crash: " & vbCrLf & _
                                       "Product: " & sStockCode & ", " & _
                                       "Error Details: " & vbCrLf & oException.ToString, LOG_SECTION)
         SetErrorLoading()
      Finally
         ' The COM stock object is fully released and the converters disposed whether retrieval
         ' finished, stopped early or threw.
         If Not (oStock4 Is Nothing) Then
            System.Runtime.InteropServices.Marshal.FinalReleaseComObject(oStock4)
            oStock4 = Nothing
         End If

         If Not (oStockConverter Is Nothing) Then
            oStockConverter.Dispose()
            oStockConverter = Nothing
         End If

         If Not (oCurrencyConverter Is Nothing) Then
            oCurrencyConverter.Dispose()
            oCurrencyConverter = Nothing
         End If

         If Not (oDateConverter Is Nothing) Then
            oDateConverter.Dispose()
            oDateConverter = Nothing
         End If

         GC.Collect()
      End Try

      ' lNextRow is the last value InsertRow returned, or 0 when no row was attempted. A failed
      ' final insert can leave a value below 1, and LoadSourceFromExchequer treats a negative
      ' value as failure.
      Return lNextRow
   End Function
#End Region

End Class
