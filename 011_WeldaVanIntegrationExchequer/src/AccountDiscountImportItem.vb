' Reads customer-specific discounts and quantity-break prices from ExchequerToolkit into a source
' DataStore, and reads the matching rows of zaccounts.exch_sp_accountdiscount as the target, so
' the base import can compare them and insert, update or delete target rows. Both sides carry a
' customsort hash as their only key. The target builds it in SQL in GetTableColumns, and the
' source rebuilds it in the two AddLine overloads from the same fields, so the two must agree for
' rows to match. RetrieveCustomerSpecialPrices walks customers in code order within the From/To
' range, then walks each customer's discounts, and turns each quantity-break discount into one row
' per break. The date and currency converters exist only during that walk, and AddLine depends on
' them.
Imports WeldaVan

Public Class AccountDiscountImportItem
	Inherits ExchequerImportItem

	Friend Const LOG_SECTION As String = "pricelistcustomer"
	Const VALID_BANDS As String = "ABCDEFGH"

	Private _dateConverter As DateConverter
	Private _currencyConverter As CurrencyConverter

	''' <summary>
	''' Fallback bounds for rows without effective dates or with dates that fail to convert, so the
	''' start and end date columns are always filled.
	''' </summary>
	Private ReadOnly _minDate As Date = "1901-01-01"
	Private ReadOnly _maxDate As Date = "2500-01-01"

	Public Sub New(appObject As App)
		MyBase.New(appObject)
		' Lets the base import insert, update and delete target rows as well as compare them.
		ImportProperties = Import.ImportProperties.UpdateTargetRow + Import.ImportProperties.InsertTargetRow + Import.ImportProperties.DeleteTargetRow + Import.ImportProperties.Compare

		' customsort is the only match key, so rows pair only when ledger id, stock code, currency
		' code, consolidated flag, start date and start quantity all agree.
		MyBase.SetTargetPrimaryKeys("customsort")
		PerformCataloguePriorityChecks = False
	End Sub

	''' <summary>
	''' Source rows arrive in customer and discount order, not hash order, so the base must sort
	''' them; the target is already ordered by "customsort asc" in its SQL.
	''' </summary>
	Protected Overrides ReadOnly Property SourceAlreadySorted As Boolean
		Get
			Return False
		End Get
	End Property

	Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
		Get
			Return True
		End Get
	End Property

	Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
		Dim report = GetSourceDataStoreFactory.
				GetUpdateableReport("zaccounts.exch_sp_accountdiscount", GetTableColumns)
		Return report
	End Function

	Private Function GetTableColumns() As List(Of String)
		Dim columns = New List(Of String)
		columns.AddRange({"sledgerid", "stockcode", "startdate", "enddate", "startqty", "endqty", "currencycode", "discountpercent", "discountvalue", "upliftpercent", "price", "priceband", "typecode", "useeffectivedates", "consolidated"})
		' The key hashes a string built from the hashes of ledger id, stock code, currency code,
		' consolidated flag and start date, followed by the raw startqty. Both AddLine overloads
		' rebuild this string in code, so any change here must be mirrored there.
		columns.Add("(hash(string(hash(sledgerid), hash(stockcode), hash(currencycode), hash(cast(consolidated as varchar(1))), hash(cast(startdate as varchar(32))), startqty ))) as customsort")
		Return columns
	End Function

	Private Function GetTargetColumns() As List(Of String)
		' The target needs opco_code as well, placed before the shared columns.
		Dim columns = New List(Of String)({"opco_code"})
		columns.AddRange(GetTableColumns)
		Return columns
	End Function

	Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
		Dim args = New List(Of KeyValuePair(Of String, String))
		' When userange is not 1 the ledger-id range is ignored and every row for the operating
		' company is loaded; only the argument types are declared here.
		Dim sql = "opco = :opco AND ((sledgerid >= :from_range AND sledgerid <= :to_range) OR :userange <> 1)"
		Dim where_clause = New Database.WhereClause(sql)
		args.Add(New KeyValuePair(Of String, String)("from_range", "string"))
		args.Add(New KeyValuePair(Of String, String)("to_range", "string"))
		args.Add(New KeyValuePair(Of String, String)("userange", "number"))

		Dim report = GetTargetDataStoreFactory.
				GetUpdateableReport("zaccounts.exch_sp_accountdiscount",
									GetTargetColumns, where_clause, args, "customsort asc")
		Return report
	End Function

	Overrides Function GetTitle() As String
		Return "Account Discounts"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
		Return New Import.FromToImportItemSettings(MyBase.AppObject)
	End Function

	Public Function GetIntegrationItemSettings() As Import.FromToImportItemSettings
		Return MyBase.GetIntegrationItemSettings
	End Function

	Protected Overrides Function LoadSourceFromExchequer() As Long
		' The walk returns the number of rows added, or -1 when it fails or is stopped, and a
		' negative result is returned unchanged.
		Dim status = RetrieveCustomerSpecialPrices(0)
		If status < 0 Then Return status
		Dim largs As Long = 0
		largs += status
		OnSourceEndRetrieved(Me, New Sybase.DataWindow.EndRetrieveEventArgs(largs))
		Return largs
	End Function

	Protected Overrides Function GetConnectionModule() As Database.ConnectionModule
		Return Database.ConnectionModule.Basedata
	End Function

	''' <summary>
	''' Adds one source row for a discount that is not a quantity break, covering quantities 0 to
	''' Integer.MaxValue. Effective dates are read only when the discount's flag is set, and a date
	''' that does not convert falls back to _minDate or _maxDate. The Select Case fills only the
	''' value columns that belong to the discount type. This overload must run inside
	''' RetrieveCustomerSpecialPrices, because the converters exist only there.
	''' </summary>
	Private Function AddLine(sledgerId As String, stockCode As String, discount As Enterprise04.IAccountDiscount2) As Integer
		Dim row = MyBase.SourceReport.InsertRow
		SourceReport.SetItem(row, "exch_sp_accountdiscount_sledgerid", sledgerId)
		SourceReport.SetItem(row, "exch_sp_accountdiscount_stockcode", stockCode)
		Dim effectiveFrom As String
		Dim effectiveTo As String
		Dim startDate As Date?
		Dim endDate As Date?
		If discount.adUseEffectiveDates Then
			effectiveFrom = discount.adDateEffectiveFrom
			effectiveTo = discount.adDateEffectiveTo
			startDate = If(_dateConverter.GetDateOrNull(effectiveFrom), _minDate)
			endDate = If(_dateConverter.GetDateOrNull(effectiveTo), _maxDate)
			SourceReport.SetItem(row, "exch_sp_accountdiscount_useeffectivedates", "1")
		Else
			startDate = _minDate
			endDate = _maxDate
			SourceReport.SetItem(row, "exch_sp_accountdiscount_useeffectivedates", "0")
		End If
		SourceReport.SetItemDate(row, "exch_sp_accountdiscount_startdate", startDate.Value)
		SourceReport.SetItemDate(row, "exch_sp_accountdiscount_enddate", endDate.Value)

		Dim psCurrencyCode = _currencyConverter.Exch_currencyNo_to_ps_currencyCode(discount.adCurrency)
		' The consolidated flag comes from whether the currency number is 0. It goes into both the
		' row and the hash.
		Dim consolidated As Integer = Int(discount.adCurrency = 0)
		SourceReport.SetItem(row, "exch_sp_accountdiscount_currencycode", psCurrencyCode)
		SourceReport.SetItem(row, "exch_sp_accountdiscount_consolidated", consolidated)
		SourceReport.SetItem(row, "exch_sp_accountdiscount_typecode", discount.adType)
		SourceReport.SetItem(row, "exch_sp_accountdiscount_startqty", 0)
		SourceReport.SetItem(row, "exch_sp_accountdiscount_endqty", Integer.MaxValue)
		Select Case discount.adType
			Case Enterprise04.TDiscountType.dtPriceBand
				SourceReport.SetItem(row, "exch_sp_accountdiscount_priceband", discount.adPriceBand)
				SourceReport.SetItem(row, "exch_sp_accountdiscount_discountpercent", discount.adDiscPercent)
			Case Enterprise04.TDiscountType.dtMarkUp, Enterprise04.TDiscountType.dtMarkUpM
				SourceReport.SetItem(row, "exch_sp_accountdiscount_upliftpercent", discount.adMarkupMarginPercent)
			Case Enterprise04.TDiscountType.dtNewPrice
				SourceReport.SetItem(row, "exch_sp_accountdiscount_priceband", discount.adPriceBand)
				SourceReport.SetItem(row, "exch_sp_accountdiscount_price", discount.adPrice)
			Case Enterprise04.TDiscountType.dtValue
				SourceReport.SetItem(row, "exch_sp_accountdiscount_discountvalue", discount.adDiscValue)
		End Select

		'customsort
		Dim customHash = Import.ImportItem.HashString(Import.ImportItem.HashString(sledgerId) + Import.ImportItem.HashString(stockCode) + Import.ImportItem.HashString(psCurrencyCode) +
						Import.ImportItem.HashString(consolidated.ToString) + Import.ImportItem.HashString(startDate.Value.ToString("yyyy-MM-dd")) +
						"0.000000") 'Qty Break has not been loaded at this point
		' The quantity part is fixed at "0.000000" because this row's startqty is always 0. The
		' date part uses startDate after the fallback, so an undated row hashes 1901-01-01.
		SourceReport.SetItem(row, "customsort", customHash)

		Return row
	End Function

	''' <summary>
	''' Same mapping as the discount overload, but the row takes its quantity range and values from
	''' one break, so a discount with three breaks yields three rows that differ in startqty.
	''' </summary>
	Private Function AddLine(sledgerId As String, stockCode As String, qtyBreak As Enterprise04.IQuantityBreak2) As Integer
		Dim row = MyBase.SourceReport.InsertRow
		SourceReport.SetItem(row, "exch_sp_accountdiscount_sledgerid", sledgerId)
		SourceReport.SetItem(row, "exch_sp_accountdiscount_stockcode", stockCode)
		Dim effectiveFrom As String
		Dim effectiveTo As String
		Dim startDate As Date?
		Dim endDate As Date?
		If qtyBreak.qbUseEffectiveDates Then
			effectiveFrom = qtyBreak.qbDateEffectiveFrom
			effectiveTo = qtyBreak.qbDateEffectiveTo
			startDate = If(_dateConverter.GetDateOrNull(effectiveFrom), _minDate)
			endDate = If(_dateConverter.GetDateOrNull(effectiveTo), _maxDate)
			SourceReport.SetItem(row, "exch_sp_accountdiscount_useeffectivedates", "1")
		Else
			startDate = _minDate
			endDate = _maxDate
			SourceReport.SetItem(row, "exch_sp_accountdiscount_useeffectivedates", "0")
		End If
		SourceReport.SetItemDate(row, "exch_sp_accountdiscount_startdate", startDate.Value)
		SourceReport.SetItemDate(row, "exch_sp_accountdiscount_enddate", endDate.Value)

		Dim psCurrencyCode = _currencyConverter.Exch_currencyNo_to_ps_currencyCode(qtyBreak.qbCurrency)
		Dim consolidated As Integer = Int(qtyBreak.qbCurrency = 0)
		SourceReport.SetItem(row, "exch_sp_accountdiscount_currencycode", psCurrencyCode)
		SourceReport.SetItem(row, "exch_sp_accountdiscount_consolidated", consolidated)
		SourceReport.SetItem(row, "exch_sp_accountdiscount_typecode", qtyBreak.qbType)
		SourceReport.SetItem(row, "exch_sp_accountdiscount_startqty", qtyBreak.qbQuantityFrom)
		SourceReport.SetItem(row, "exch_sp_accountdiscount_endqty", qtyBreak.qbQuantityTo)
		Select Case qtyBreak.qbType
			Case Enterprise04.TDiscountType.dtPriceBand
				SourceReport.SetItem(row, "exch_sp_accountdiscount_priceband", qtyBreak.qbPriceBand)
				SourceReport.SetItem(row, "exch_sp_accountdiscount_discountpercent", qtyBreak.qbDiscPercent)
			Case Enterprise04.TDiscountType.dtMarkUp, Enterprise04.TDiscountType.dtMarkUpM
				SourceReport.SetItem(row, "exch_sp_accountdiscount_upliftpercent", qtyBreak.qbMarkupMarginPercent)
			Case Enterprise04.TDiscountType.dtNewPrice
				SourceReport.SetItem(row, "exch_sp_accountdiscount_priceband", qtyBreak.qbPriceBand)
				SourceReport.SetItem(row, "exch_sp_accountdiscount_price", qtyBreak.qbPrice)
			Case Enterprise04.TDiscountType.dtValue
				SourceReport.SetItem(row, "exch_sp_accountdiscount_discountvalue", qtyBreak.qbDiscValue)
		End Select

		'customsort
		Dim customHash = Import.ImportItem.HashString(Import.ImportItem.HashString(sledgerId) + Import.ImportItem.HashString(stockCode) + Import.ImportItem.HashString(psCurrencyCode) +
						Import.ImportItem.HashString(consolidated.ToString) + Import.ImportItem.HashString(startDate.Value.ToString("yyyy-MM-dd")) +
						FormatNumber(qtyBreak.qbQuantityFrom, 6, GroupDigits:=TriState.False))
		SourceReport.SetItem(row, "customsort", customHash)

		Return row
	End Function

	' This import is large and can take a long time to load from exchequer.
	Private Function RetrieveCustomerSpecialPrices(al_counter As Long) As Long
		' Walks customers and their discounts, adding rows to SourceReport. al_counter counts
		' discount records for progress messages, while largs counts rows added and is the return
		' value. It returns -1 when no first customer is found, when the toolkit reports an error,
		' or when a stop is requested.
		Dim li_ret, li_rc As Long
		Dim ls_msg, ls_accCode, ls_stockCode As String
		Dim largs As Long = 0
		Dim li_qtyret, li_rsp As Integer
		Dim lt_Cust As Enterprise04.IAccount3 = Nothing
		Dim lt_CI As Enterprise04.IAccountDiscount2 = Nothing
		Dim lt_QtyBreak As Enterprise04.IQuantityBreak2 = Nothing
		Dim sw = New Stopwatch


		Try
			' Created per load and disposed in Finally; AddLine uses both.
			_dateConverter = New DateConverter(ExchequerToolkit, Me, LOG_SECTION, AppObject)
			_currencyConverter = New CurrencyConverter(ExchequerToolkit, Me, LOG_SECTION)

			sw.Start()

			Dim v As String
			v = ExchequerToolkit.Version
			AppObject.GetLogger.WriteLine("Exchequer Toolkit Version: " & v, LOG_SECTION)

			ExchequerToolkit.SystemSetup.Refresh()
			li_rsp = ExchequerToolkit.SystemSetup.ssSalesDecimals
			AppObject.GetLogger.WriteLine("Sell Decimals: " & li_rsp, LOG_SECTION)

			lt_Cust = ExchequerToolkit.Customer
			' Indexing by code makes GetNext walk in account-code order, which lets the loop stop
			' at the first code beyond the range.
			lt_Cust.Index = Enterprise04.TAccountIndex.acIdxCode
			AppObject.GetLogger.WriteLine("From: '" & GetIntegrationItemSettings.From & "'", LOG_SECTION)
			AppObject.GetLogger.WriteLine("To: '" & GetIntegrationItemSettings.To & "'", LOG_SECTION)
			AppObject.GetLogger.WriteLine("RangeType: '" & GetIntegrationItemSettings.RangeType & "'", LOG_SECTION)
			' In Range mode the walk starts at the first customer at or after From; otherwise it
			' starts at the first customer.
			If GetIntegrationItemSettings.RangeType = Import.RangeType.Range Then
				li_ret = lt_Cust.GetGreaterThanOrEqual(lt_Cust.BuildCodeIndex(GetIntegrationItemSettings.From))
			Else
				li_ret = lt_Cust.GetFirst
			End If
			AppObject.GetLogger.WriteLine("Ret: '" & li_ret & "'", LOG_SECTION)
			' An end-of-file message means there are no customers and is reported as a message,
			' any other failure as an error; both end the load with -1.
			If li_ret <> 0 Then
				ls_msg = ExchequerToolkit.LastErrorString
				If LCase(ls_msg).Contains("end of file reached") Then
					OnMessage("No customer records found in the Exchequer data.")
				Else
					OnError(New InvalidOperationException(ls_msg))
				End If
				Return -1
			End If

			Do While li_ret = 0
				If StopRequested Then Return -1
				ls_accCode = Trim(lt_Cust.acCode)
				AppObject.GetLogger.WriteLine("Account code: '" & ls_accCode & "'", LOG_SECTION)

				'Check that the account is in the valid range. If not there are no more accounts to load
				If Not GetIntegrationItemSettings.IsValueInRange(ls_accCode) Then
					AppObject.GetLogger.WriteLine("Not in range: '" & ls_accCode & "'", LOG_SECTION)
					Exit Do
				End If

				AppObject.GetLogger.WriteLine("Account Status: '" & lt_Cust.acAccStatus & "'", LOG_SECTION)
				' Read again for each customer; only the value "1" turns on the invoice-to check.
				Dim useInvToLedger As String = AppObject.GetPsSystem.GetSystemOption("use invoice to ledger for special pricing in exchequer", OperatingCompany)

				'If the account is on stop or the use invoice to ledger system option is switched 
				'on and the account has an invoice to account then get out of here and do not import their prices
				If lt_Cust.acAccStatus = Enterprise04.TAccountStatus.asOnStop Or (useInvToLedger = "1" And Trim(lt_Cust.acInvoiceTo) <> "") Then GoTo NoPrices


				' Each COM collection is released after its loop and set to Nothing, so Finally
				' releases only what an early exit leaves behind.
				lt_CI = lt_Cust.acDiscounts
				li_rc = lt_CI.GetFirst
				Do While li_rc = 0
					ls_stockCode = Trim(lt_CI.adStockCode)

					AppObject.GetLogger.WriteLine("Product code: " & ls_stockCode, LOG_SECTION)

					Select Case lt_CI.adType
						' A quantity-break discount adds a row for each break and none for itself;
						' every other type adds exactly one row.
						Case Enterprise04.TDiscountType.dtQtyBreak
							lt_QtyBreak = lt_CI.adQtyBreaks
							li_qtyret = lt_QtyBreak.GetFirst
							Do While li_qtyret = 0
								AddLine(ls_accCode, ls_stockCode, lt_QtyBreak)
								largs += 1

								li_qtyret = lt_QtyBreak.GetNext
							Loop
							Runtime.InteropServices.Marshal.FinalReleaseComObject(lt_QtyBreak)
							lt_QtyBreak = Nothing

						Case Else
							AddLine(ls_accCode, ls_stockCode, lt_CI)
							largs += 1
					End Select

					' Incremented once per discount record, so a discount with three breaks adds 1
					' here but 3 to largs.
					al_counter += 1
					OnSourceRetrieved("Loading " & ls_accCode & " " & al_counter)
					li_rc = lt_CI.GetNext
				Loop
				Runtime.InteropServices.Marshal.FinalReleaseComObject(lt_CI)
				lt_CI = Nothing

NoPrices:
				' Customers skipped by NoPrices still advance here and still raise a progress
				' event.
				li_ret = lt_Cust.GetNext

				OnSourceRowRetrieved(New Sybase.DataWindow.RowRetrievedEventArgs(al_counter))
				AppObject.GetLogger.WriteLine("Source Rows Retrieved: '" & al_counter & "'", LOG_SECTION)
			Loop

			sw.Stop()
			AppObject.GetLogger.WriteLine("Time taken: " & sw.Elapsed.ToString(), LOG_SECTION)
		Finally
			' Runs after Return, Exit Do or an exception, releasing any remaining COM objects and
			' disposing the converters.
			If lt_Cust IsNot Nothing Then
				Runtime.InteropServices.Marshal.FinalReleaseComObject(lt_Cust)
				lt_Cust = Nothing
			End If
			If lt_CI IsNot Nothing Then
				Runtime.InteropServices.Marshal.FinalReleaseComObject(lt_CI)
				lt_CI = Nothing
			End If
			If lt_QtyBreak IsNot Nothing Then
				Runtime.InteropServices.Marshal.FinalReleaseComObject(lt_QtyBreak)
				lt_QtyBreak = Nothing
			End If
			If _dateConverter IsNot Nothing Then
				_dateConverter.Dispose()
				_dateConverter = Nothing
			End If
			If _currencyConverter IsNot Nothing Then
				_currencyConverter.Dispose()
				_currencyConverter = Nothing
			End If
		End Try

		Return largs
	End Function

	''' <summary>
	''' Only logs deletions with their customer and product; the base result is returned unchanged.
	''' </summary>
	Protected Overrides Function ComparePrimaryKey(ai_sourceRow As Integer, ai_targetRow As Integer) As Import.ImportProperties
		Dim li_prop As Import.ImportProperties = MyBase.ComparePrimaryKey(ai_sourceRow, ai_targetRow)
		Select Case li_prop
			Case Import.ImportProperties.DeleteTargetRow
				AppObject.GetLogger.WriteLine("Deleting Row, customer '" & MyBase.TargetReport.GetItem(ai_targetRow, "exch_sp_accountdiscount_sledgerid") &
												"', product '" & MyBase.TargetReport.GetItem(ai_targetRow, "exch_sp_accountdiscount_stockcode") & "'", LOG_SECTION)
			Case Import.ImportProperties.UpdateTargetRow
			Case Import.ImportProperties.InsertTargetRow
			Case Import.ImportProperties.NoChange
		End Select
		Return li_prop
	End Function


End Class
