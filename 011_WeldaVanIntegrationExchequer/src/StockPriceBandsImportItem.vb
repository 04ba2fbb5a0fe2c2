' Reads one price for each stock item and sales band from ExchequerToolkit into the source
' DataStore and compares it with zaccounts.exch_sp_priceband. Rows match on a hash of band plus
' product code, computed in SQL for the target and with HashString for the source. Stock is walked
' in code order from the range start and stops at the first code outside the range. Bands named in
' a system option are skipped.
Imports WeldaVan

Public Class StockPriceBandsImportItem
	Inherits ExchequerImportItem

	Public Sub New(appObject As App)
		MyBase.New(appObject)

		PerformCataloguePriorityChecks = False
		' customsort is the only key, so the SQL hash in GetColumns and the HashString call in
		' LoadSourceFromExchequer must produce the same value.
		MyBase.SetTargetPrimaryKeys("customsort")
	End Sub

	Overrides Function GetTitle() As String
		Return "Stock Price Bands"
	End Function

	Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
		Return GetSourceDataStoreFactory.GetUpdateableReport("zaccounts.exch_sp_priceband", GetColumns(False))
	End Function

	Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
		Dim args = New List(Of KeyValuePair(Of String, String))
		' When userange is not 1 the product range is ignored and all of the operating company's
		' rows load.
		Dim sql = "opco = :opco AND ((prodref >= :from_range AND prodref <= :to_range) OR :userange <> 1)"
		Dim where_clause = New Database.WhereClause(sql)
		args.Add(New KeyValuePair(Of String, String)("from_range", "string"))
		args.Add(New KeyValuePair(Of String, String)("to_range", "string"))
		args.Add(New KeyValuePair(Of String, String)("userange", "number"))
		Dim report = GetTargetDataStoreFactory.GetUpdateableReport("zaccounts.exch_sp_priceband",
																	GetColumns(True), where_clause, args, "customsort asc")
		Return report
	End Function

	Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
		Get
			Return True
		End Get
	End Property


	Private Function GetColumns(ByVal includeOpco As Boolean) As List(Of String)
		Dim columns = New List(Of String)
		columns.AddRange({"prodref", "band", "currencycode", "price"})
		If includeOpco Then
			columns.Add("opco_code") ' opco will be added to the end of the target report sql
		End If
		' Band comes before product code and the pair is uppercased, so band "A" with product
		' "abc" hashes "AABC", the same string the source builds with UCase(band & accCode).
		columns.Add("(hash(upper(string(band, prodref)))) as customsort")
		Return columns
	End Function


	Protected Overrides Function GetConnectionModule() As Database.ConnectionModule
		Return Database.ConnectionModule.Basedata
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
		Return New Import.FromToImportItemSettings(MyBase.AppObject)
	End Function

	Public Function GetIntegrationItemSettings() As Import.FromToImportItemSettings
		Return MyBase.GetIntegrationItemSettings
	End Function

	Protected Overrides Function LoadSourceFromExchequer() As Long
		Dim largs As Long = 0
		Dim lt_Stock As Enterprise04.IStock = ExchequerToolkit.Stock
		Dim ls_bands() As String = {"A", "B", "C", "D", "E", "F", "G", "H"}
		Dim li_rc As Integer
		Dim rows As Integer = 0

		Dim accCode As String
		Dim currencyCode As String
		Dim currencyConverter As CurrencyConverter = New CurrencyConverter(ExchequerToolkit, Me, LOG_SECTION)

		Dim lt_SB As Enterprise04.IStockSalesBand
		Dim intRow As Integer

		' Code order lets the loop stop at the first product past the range.
		lt_Stock.Index = Enterprise04.TStockIndex.stIdxCode

		If GetIntegrationItemSettings.RangeType = Import.RangeType.Range Then
			li_rc = lt_Stock.GetGreaterThanOrEqual(lt_Stock.BuildCodeIndex(GetIntegrationItemSettings.From))
		Else
			li_rc = lt_Stock.GetFirst
		End If

		AppObject.GetLogger.WriteLine("li_rc: '" & li_rc & "'", LOG_SECTION)


		' Each character of the option is taken as a band letter to drop, so "GH" leaves bands A
		' to F.
		Dim excludedBands = AppObject.GetPsSystem.GetSystemOption("exchequer exclude price bands", OperatingCompany)
		Dim excludedBandsArray As Char() = excludedBands.ToArray
		ls_bands = (From b In ls_bands Where Not excludedBandsArray.Contains(b)).ToArray

		Try
			Do While li_rc = 0
				accCode = Trim(lt_Stock.stCode)
				If Not GetIntegrationItemSettings.IsValueInRange(accCode) Then Exit Do

				For Each band In ls_bands
					lt_SB = lt_Stock.stSalesBands(band)

					If lt_SB IsNot Nothing Then
						' Counts every band found, including zero prices and failed currency
						' lookups, so it can exceed the number of rows inserted.
						rows += 1
						' Only positive prices become rows, and a band whose currency code cannot
						' be found is skipped with a message.
						If lt_SB.stPrice > 0 Then
							currencyCode = currencyConverter.Exch_currencyNo_to_ps_currencyCode(lt_SB.stCurrency)
							If currencyCode Is Nothing Then
								OnMessage("There was an error getting the currency code for product: " & accCode & " using band: " & band)
							Else
								intRow = MyBase.SourceReport.InsertRow()
								MyBase.SourceReport.SetItem(intRow, "exch_sp_priceband_prodref", accCode)
								MyBase.SourceReport.SetItem(intRow, "exch_sp_priceband_band", band)
								MyBase.SourceReport.SetItem(intRow, "exch_sp_priceband_currencycode", currencyCode)
								MyBase.SourceReport.SetItem(intRow, "exch_sp_priceband_price", lt_SB.stPrice)

								MyBase.SourceReport.SetItem(intRow, "customsort", Import.ImportItem.HashString(UCase(band & accCode)))
								OnSourceRowRetrieved(rows)
							End If
						End If
					End If

				Next

				li_rc = lt_Stock.GetNext
			Loop

			OnSourceEndRetrieved(rows)
		Finally
			' Releases the stock COM object and disposes the converter whether the loop ends
			' normally or by exception.
			If lt_Stock IsNot Nothing Then
				Runtime.InteropServices.Marshal.FinalReleaseComObject(lt_Stock)
				lt_Stock = Nothing
			End If
			If currencyConverter IsNot Nothing Then
				currencyConverter.Dispose()
				currencyConverter = Nothing
			End If
		End Try

		Return largs
	End Function

End Class
