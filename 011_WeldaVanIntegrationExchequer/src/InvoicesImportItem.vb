' Imports Exchequer sales invoices into a WeldaVan DataStore, with one row for each chargeable
' invoice line, reading transactions through the Exchequer toolkit in our-reference order.
' InitialiseImportItem first fixes the From/To reference range. LoadSourceFromExchequer then walks
' posted invoices in that range; in Auto mode it first asks FindOldestInvoiceNotImported for the
' next starting reference. It resolves sales order, delivery and quote references from matching
' records and from GetIdFromLineDesc. OnFinished persists the starting reference per operating
' company after a run that changed rows without errors, so the next Auto run resumes there;
' _fromAutoRange carries that value from the load to OnFinished.
Option Explicit On
Imports WeldaVan.Database
Imports WeldaVan.Database.SqlAnywhere
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class InvoicesImportItem
	Inherits ExchequerImportItem


#Region "CONSTANTS"

	Friend Const LOG_SECTION_INVOICE = "invoicesimportitem"
	''' <summary>
	''' Key prefix for the stored auto range. The settings' document prefix is appended to it, and
	''' the value is kept per operating company (see OnFinished and InitialiseImportItem).
	''' </summary>
	Private Const SYSTEMOPTION_INVOICE_FROMRANGE As String = "exchequer fromrange "

	''' <summary>
	''' Three-letter reference prefixes. GetIdFromLineDesc searches line descriptions for them, and
	''' the SOR value also filters matching records.
	''' </summary>
	Private Const ls_IDType_SIN = "SIN"
	Private Const ls_IDType_SOR = "SOR"
	Private Const ls_IDType_SDN = "SDN"
	Private Const ls_IDType_SQU = "SQU"

#End Region


#Region "MEMBER VARIABLES"

	''' <summary>
	''' Starting reference for the next Auto run, written by LoadSourceFromExchequer and persisted
	''' by OnFinished. It is left unset outside Auto mode, which OnFinished's empty-string test
	''' treats as empty, so nothing is saved.
	''' </summary>
	Private _fromAutoRange As String

#End Region

#Region "CONSTRUCTOR"
	Public Sub New(appObject As App)
		MyBase.New(appObject)

		' The flags are OR-ed so that both new and changed rows are imported.
		Me.ImportProperties = ImportProperties.LoadNew Or ImportProperties.LoadChanged
		Me.PerformCataloguePriorityChecks = False
	End Sub
#End Region

#Region "PROPERTIES"
	Protected Overrides ReadOnly Property SourceAlreadySorted As Boolean
		Get
			Return True
		End Get
	End Property

	Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
		Get
			Return True
		End Get
	End Property

	Protected Overrides ReadOnly Property SourceRetrievalMethod As RetrievalMethod
		Get
			Return RetrievalMethod.ByIndex
		End Get
	End Property

	Protected Overrides ReadOnly Property TargetRetrievalMethod As RetrievalMethod
		Get
			Return RetrievalMethod.ByIndex
		End Get
	End Property
#End Region

#Region "METHODS"
	Public Overrides Function GetNewSourceReport() As DataStore
		' Source and target share this DataWindow, so both sides have the column layout that
		' LoadSourceFromExchequer fills.
		Return New DataStore("d_accimp_exch_salesinvoice", GetLibraryLocation, AppObject)
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore
		Return Me.GetNewSourceReport()
	End Function

	Public Overrides Function GetTitle() As String
		Return "Invoices"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
		' Binds the item to the SIN reference prefix and the sales-invoice document type; the load
		' loop stops at the first record whose document type differs.
		Return New TransactionsImportItemSettings(Me.ls_IDTYPE_SIN, Enterprise04.TDocTypes.dtSIN, AppObject)
	End Function

	Public Shadows Function GetIntegrationItemSettings() As TransactionsImportItemSettings
		' Shadows the base accessor with a typed cast so callers reach DocumentPrefix, RangeType,
		' From and To directly.
		Return CType(MyBase.GetIntegrationItemSettings(), TransactionsImportItemSettings)
	End Function

	'PS-140
	Protected Overrides Function GetConnectionModule() As ConnectionModule
		Return ConnectionModule.SDataConnect
	End Function

	''' <summary>
	''' Returns the reference where the next Auto run should start. It seeks the first our-reference
	''' at or after the current From and scans forward for the first record with the item's prefix
	''' and run number 0, which the code treats as unposted. Failing that, it takes the highest
	''' reference at or below prefix &amp; "ZZZZZZ" if it carries the prefix, and finally prefix
	''' &amp; "000000". Returned references are trimmed.
	''' </summary>
	Protected Friend Function FindOldestInvoiceNotImported() As String

		Me.OnSourceRetrieved("Locating oldest unposted transaction...")
		Dim lo_trans As Enterprise04.ITransaction6 = Nothing
		Dim ll_return As Integer
		Dim ls_ourRef As String

		Try
			lo_trans = Me.ExchequerToolkit.Transaction
			lo_trans.Index = Enterprise04.TTransactionIndex.thIdxOurRef
			Dim ls_range = Me.GetIntegrationItemSettings.From
			ll_return = lo_trans.GetGreaterThanOrEqual(lo_trans.BuildOurRefIndex(ls_range))

			' Scanning carries on past records of other prefixes until the toolkit returns a
			' non-zero code at the end of the index.
			Do While ll_return = 0
				ls_ourRef = lo_trans.thOurRef
				If Left(ls_ourRef, 3) = Me.GetIntegrationItemSettings.DocumentPrefix And lo_trans.thRunNo = 0 Then
					AppObject.GetLogger.WriteLine("Found an unposted Invoice: " & ls_ourRef, LOG_SECTION_INVOICE)
					Return Trim(ls_ourRef)
				End If
				ll_return = lo_trans.GetNext
			Loop
			'if we did not find an unposted invoice, use the last posted invoice
			AppObject.GetLogger.WriteLine("Did not find any unposted invoices.", LOG_SECTION_INVOICE)
			lo_trans.Index = Enterprise04.TTransactionIndex.thIdxOurRef
			' Seeking at or below prefix & "ZZZZZZ" lands on the highest reference of this prefix,
			' or on a lower record of another prefix, which the prefix test below rejects.
			ll_return = lo_trans.GetLessThanOrEqual(lo_trans.BuildOurRefIndex(Me.GetIntegrationItemSettings.DocumentPrefix + "ZZZZZZ"))
			If ll_return = 0 Then
				ls_ourRef = lo_trans.thOurRef
				If Left(ls_ourRef, 3) = Me.GetIntegrationItemSettings.DocumentPrefix Then
					AppObject.GetLogger.WriteLine("Found last posted transaction: " & ls_ourRef, LOG_SECTION_INVOICE)
					Return Trim(ls_ourRef)
				End If
			End If

			'no posted transactions were found, start at the beginning
			AppObject.GetLogger.WriteLine("No transactions found, start at the beginning.", LOG_SECTION_INVOICE)
			Return Me.GetIntegrationItemSettings.DocumentPrefix & "000000"
		Finally

			' The COM wrapper is released in Finally, so it is freed even when a toolkit call
			' throws.
			If Not lo_trans Is Nothing Then
				System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lo_trans)
				lo_trans = Nothing
			End If

			GC.Collect()

		End Try

	End Function

	''' <summary>
	''' The next Auto start is saved only when the run was not stopped, a value was found, the range
	''' type is Auto, at least one row was inserted or updated and loading raised no error. The same
	''' value is then copied into the settings' From and saved.
	''' </summary>
	Protected Overrides Sub OnFinished(e As EventArgs)
		MyBase.OnFinished(e)

		'Update From Range
		If Not Me.StopRequested AndAlso _fromAutoRange <> "" AndAlso Me.GetIntegrationItemSettings.RangeType = RangeType.Auto AndAlso (Me.RowsUpdated + Me.RowsInserted) > 0 And Not Me.ErrorLoading Then
			AppObject.GetPsSystem.SetSystemOption(Me.SYSTEMOPTION_INVOICE_FROMRANGE + Me.GetIntegrationItemSettings.DocumentPrefix, Me.OperatingCompany, _fromAutoRange)
			AppObject.GetLogger.WriteLine("AutoRange set to: " + _fromAutoRange + " for operating company " + OperatingCompany, LOG_SECTION_INVOICE)

			Me.GetIntegrationItemSettings.From = _fromAutoRange
			Me.GetIntegrationItemSettings.SaveSettings()
		End If
	End Sub

	''' <summary>
	''' Fills SourceReport from Exchequer and returns 1 on completion or stop, or -1 when no record
	''' exists at the start reference. Records are read in our-reference order from the start key
	''' until the document type changes, the reference leaves the settings range or the index ends.
	''' Only transactions with a run number above 0 produce rows. Header fields taken from the
	''' matched sales order are written to every row belonging to that order.
	''' </summary>
	Protected Overrides Function LoadSourceFromExchequer() As Long

		Dim ls_ourref, ls_acct, ls_null, ls_currSymbol, ls_date, ls_text, ls_location As String
		Dim ll_row As Integer
		Dim ls_extDesc As String = ""
		Dim ls_holdAcct As String = ""
		Dim ll_rtn As Integer, ll_line As Integer, ll_position As Integer
		Dim lo_trans As Enterprise04.ITransaction5 = Nothing
		Dim lo_transLine As Enterprise04.ITransactionLine4 = Nothing
		Dim lo_converter As StockConverter
		Dim ls_QtyType As String = "", ls_Uplift As String = "", ls_costUplift As String = "", ls_prodRef As String = ""
		Dim ld_qty As Double, ld_converted As Double, ld_netValue As Double, ld_vatValue As Double, ld_BaseValue As Double, ld_GrossValue As Double, ld_BaseGross As Double
		Dim ll_returnCursor As Long = 0
		Dim ll_qtyDecimals As Integer
		Dim ll_qtyPacked As Long
		Dim ll_costPrice As Long
		Dim ll_costDecimals As Long
		Dim ll_price As Long
		Dim ll_sellDecimals As Long
		Dim ls_orderDate As String = ""
		Dim ls_SORID As String = ""
		Dim ls_PreviousSORID As String = ""
		Dim ls_SOR As String = ""
		Dim ls_PreviousDOCID As String = ""
		Dim li_ssqty As Integer
		Dim ls_holdQuoteRef As String = ""
		Dim ls_quoteRef As String = ""
		Dim ls_holdInvOrderNo As String = ""
		Dim ls_holdCustRef As String = ""
		Dim ls_SDN As String = ""
		Dim ls_SQU As String = ""
		Dim ls_holdSDN As String = ""
		Dim ll_PreviousDOCInsertRow As Long = 0L
		Dim ll_InsertRange As Long
		' The licence is checked once; it decides whether user fields 3 and 4 fill the expiry and
		' contract columns.
		Dim lb_expiryFeatureLicensed = AppObject.GetPsSystem.IsModuleLicensed(MibelorModules.Expiry)

		lo_converter = New StockConverter(Me.ExchequerToolkit, LOG_SECTION_INVOICE, Me.AppObject)

		'PS-6889 - Only perform exchequer cursor if there is something available to populate
		Try

			' In Auto mode the next start is found first, but it is only persisted later by
			' OnFinished, so a failed or stopped run keeps the old From.
			If GetIntegrationItemSettings().RangeType = RangeType.Auto Then
				'Store the next auto range
				_fromAutoRange = FindOldestInvoiceNotImported()
				AppObject.GetLogger().WriteLine($"Next Auto Range From: {_fromAutoRange}", LOG_SECTION_INVOICE)
			End If

			ll_sellDecimals = lo_converter.SellDecimals
			lo_trans = Me.ExchequerToolkit.Transaction
			lo_trans.Index = Enterprise04.TTransactionIndex.thIdxOurRef

			Dim ls_range As String

			' All mode starts at prefix & "000000", the lowest reference of the prefix; Manual and
			' Auto start at the saved From.
			If GetIntegrationItemSettings().RangeType = RangeType.All Then
				ls_range = GetIntegrationItemSettings().DocumentPrefix + "000000"
			Else
				ls_range = GetIntegrationItemSettings().From
			End If

			AppObject.GetLogger().WriteLine($"Current From: {ls_range} - Current To: {GetIntegrationItemSettings().To}", LOG_SECTION_INVOICE)

			ll_rtn = lo_trans.GetGreaterThanOrEqual(lo_trans.BuildOurRefIndex(ls_range))

			Me.SourceReport.Reset()

			Me.SourceReport.ThrowDetailedSetItemError = True

			If ll_rtn = 0 Then
				'Hold record as variables will be used for mapping....
				While ll_rtn = 0 And
					lo_trans.thDocType = GetIntegrationItemSettings().DocumentType And
					GetIntegrationItemSettings().IsValueInRange(lo_trans.thOurRef)
					'PS-6961
					'We may have requested to stop so check this before processing each record.
					If Not Me.ScheduleItem Is Nothing AndAlso Me.ScheduleItem.StopRequested Then
						' A stop request ends the load at once with 1. Rows already inserted stay
						' in SourceReport, and their update status is not reset.
						Return 1
					End If

					'PS-4903 added checks for runfrom and runto
					Me.AppObject.GetLogger.WriteLine("Document: " & lo_trans.thOurRef & ", RunNo: " & lo_trans.thRunNo, LOG_SECTION_INVOICE)
					' Run number 0 marks an unposted transaction, as in
					' FindOldestInvoiceNotImported. Such records add no rows but still advance the
					' cursor and the progress count.
					If lo_trans.thRunNo > 0 AndAlso GetIntegrationItemSettings.IsValueInRange(lo_trans.thOurRef.Trim()) Then
						' The search type is set through late binding before GetFirst, so it
						' applies to the matching enumeration that follows.
						CObj(lo_trans.thMatching).masearchtype = 1
						ll_position = lo_trans.thMatching.GetFirst
						Do While ll_position = 0
							' Only matches of type 1 against SOR documents count. The first
							' becomes the held quote ref. Every one goes into a
							' comma-terminated list, which GetIdFromLineDesc searches for
							' "ref,".
							If lo_trans.thMatching.maType = 1 And Left(lo_trans.thMatching.maPayRef, 3) = Me.ls_IDType_SOR Then

								If Len(ls_holdQuoteRef) = 0 Then
									ls_holdQuoteRef = lo_trans.thMatching.maPayRef
								End If
								ls_SOR = ls_SOR & lo_trans.thMatching.maPayRef & ","

							End If

							ll_position = lo_trans.thMatching.GetNext

						Loop

						' The first matched SOR seeds the current order reference. When it is
						' non-empty, the invoice's first row triggers a header lookup against it.
						ls_PreviousSORID = ls_holdQuoteRef

						If Len(ls_holdQuoteRef) = 0 Then
							'No SOR document is matched, so take the account and customer reference from the invoice header
							ls_holdAcct = lo_trans.thAcCode
							ls_holdCustRef = lo_trans.thYourRef
						End If

						'Get each invoice line
						For ll_line = 1 To lo_trans.thLines.thLineCount

							lo_transLine = lo_trans.thLines.thLine(ll_line)

							lo_transLine = lo_trans.thLines.thLine(ll_line)

							Dim l_BOMKitLink As Integer = lo_transLine.tlBOMKitLink
							' CInt rounds to the nearest integer with ties to even. A net value of
							' 0.4 becomes 0 and fails the > 0 test below, while 0.6 becomes 1.
							Dim l_NetValue As Integer = CInt(lo_transLine.tlNetValue)
							Dim l_Qty As Integer = CInt(lo_transLine.tlQty)
							Dim l_tl_Payment = lo_transLine.tlPayment

							' A row is produced for each non-payment line that is not a BOM kit
							' component (link 0) or that has a positive rounded value or quantity.
							' Other lines only feed the extended description of the last inserted
							' row.
							If Not lo_transLine.tlPayment AndAlso (l_BOMKitLink = 0 Or l_NetValue > 0 Or l_Qty > 0) Then

								'Get SOR number, use the same for all invoice line that do not have IDs on it
								ls_SORID = CStr(GetIdFromLineDesc(lo_trans, Me.ls_IDType_SOR, ls_SOR, True, ll_line))

								' A line naming a matched SOR switches the current order; lines
								' without one keep the previous order.
								If Len(ls_SORID) > 0 Then
									ls_PreviousSORID = ls_SORID
								End If

								Dim l_BOMKitLinkA As Integer = lo_transLine.tlBOMKitLink

								'insert new Invoice Row
								ll_row = Me.SourceReport.InsertRow()
								ll_qtyDecimals = Me.ExchequerToolkit.SystemSetup.ssQtyDecimals

								'Get constant information for the header, so that we only have to retrieve the once per transaction
								'Check if the quote reference has changed, if so update all the rows before we change it
								If ls_PreviousDOCID <> ls_PreviousSORID Then

									' The cursor is saved and restored around the GetEqual lookup
									' so that lo_trans points back at the invoice afterwards.
									' Without this, later line reads and GetNext would run from
									' the sales order record.
									lo_trans.SavePosition()
									ll_position = lo_trans.Position

									' If the SOR is not found, the held header values stay as they
									' were.
									If lo_trans.GetEqual(lo_trans.BuildOurRefIndex(ls_PreviousSORID)) = 0 Then
										ls_holdAcct = lo_trans.thAcCode
										ls_quoteRef = lo_trans.thLongYourRef
										ls_holdInvOrderNo = lo_trans.thOurRef
										ls_holdCustRef = lo_trans.thYourRef

										ls_orderDate = Me.ExchequerToolkit.Functions.entFormatDate(lo_trans.thTransDate, "yyyy-mm-dd")
									End If

									lo_trans.Position = ll_position
									lo_trans.RestorePosition()
									ls_PreviousDOCID = ls_PreviousSORID

									' Back-fills, with the new order's header fields, the rows
									' counted in ll_PreviousDOCInsertRow: those just before this
									' one that carried a delivery or quote id but no SOR id.
									' Example: rows 5 and 6 give a count of 2, and row 7 switches
									' order, so the loop writes row 6 and then row 5. With a count
									' of 0 it runs from ll_row - 1 to ll_row stepping -1 and does
									' nothing.
									For ll_InsertRange = (ll_row - 1) To (ll_row - ll_PreviousDOCInsertRow) Step -1
										Me.SourceReport.SetItem(CInt(ll_InsertRange), "inv_account", ls_holdAcct)
										Me.SourceReport.SetItem(CInt(ll_InsertRange), "quoteref", ls_quoteRef)
										Me.SourceReport.SetItem(CInt(ll_InsertRange), "inv_orderno", ls_holdInvOrderNo)
										Me.SourceReport.SetItem(CInt(ll_InsertRange), "custref", ls_holdCustRef)
									Next
								End If


								'Get SDN for current row. Check to not assign rows that are not assigned to the same SDN docs
								ls_SDN = CStr(GetIdFromLineDesc(lo_trans, Me.ls_IDType_SDN, "", False, ll_line))
								ls_SQU = CStr(GetIdFromLineDesc(lo_trans, Me.ls_IDType_SQU, "", False, ll_line))

								' The count grows only over consecutive rows that name an SDN or
								' SQU but no SOR; any other row restarts it at 0, so back-filling
								' never reaches past the last row tied to an order.
								If (Len(ls_SDN) > 0 Or Len(ls_SQU) > 0) And Len(ls_SORID) = 0 Then
									ll_PreviousDOCInsertRow = ll_PreviousDOCInsertRow + 1
								Else
									ll_PreviousDOCInsertRow = 0
								End If

								' The last SDN seen applies to the following rows of the same
								' invoice until the per-header reset.
								If Len(ls_SDN) > 0 Then
									ls_holdSDN = ls_SDN
								End If

								Me.SourceReport.SetItem(ll_row, "inv_account", ls_holdAcct)
								Me.SourceReport.SetItem(ll_row, "quoteref", ls_quoteRef)
								Me.SourceReport.SetItem(ll_row, "inv_orderno", ls_holdInvOrderNo)
								Me.SourceReport.SetItem(ll_row, "custref", ls_holdCustRef)

								Me.SourceReport.SetItem(ll_row, "deliveryref", ls_holdSDN)

								ls_ourref = lo_trans.thOurRef
								Me.SourceReport.SetItem(ll_row, "inv_document", ls_ourref)

								Me.SourceReport.SetItem(ll_row, "inv_line", lo_transLine.tlLineNo)
								' invoice no
								ls_ourref = lo_trans.thOurRef
								Me.SourceReport.SetItem(ll_row, "invoiceno", ls_ourref)

								ls_prodRef = Trim(lo_transLine.tlStockCode)
								Me.SourceReport.SetItem(ll_row, "prodref", ls_prodRef)


								ls_text = lo_transLine.tlDescr
								Me.SourceReport.SetItem(ll_row, "inv_productdesc", ls_text)
								Me.SourceReport.SetItem(ll_row, "glcode", lo_transLine.tlGLCode)
								Me.SourceReport.SetItem(ll_row, "departmentcode", lo_transLine.tlDepartment)

								ld_qty = CDbl(lo_transLine.tlQty)
								' The converter turns the Exchequer quantity into a packed integer
								' with its type, decimal count and factor. The same packed value
								' fills the ordered, delivered and invoiced quantities.
								lo_converter.Qty_ExchToWeldaVan(ls_prodRef, CDec(ld_qty), ll_qtyPacked, ls_QtyType, ll_qtyDecimals, li_ssqty)
								Me.SourceReport.SetItem(ll_row, "inv_orderqty", ll_qtyPacked)
								Me.SourceReport.SetItem(ll_row, "qtytype", ls_QtyType)
								Me.SourceReport.SetItem(ll_row, "qtydecimals", ll_qtyDecimals)
								Me.SourceReport.SetItem(ll_row, "qtyfactor", li_ssqty)
								Me.SourceReport.SetItem(ll_row, "qtydelivered", ll_qtyPacked)
								Me.SourceReport.SetItem(ll_row, "inv_invoiceqty", ll_qtyPacked)

								' ld_converted is the real quantity used for cost value. For type
								' D, 1250 packed with 2 decimals gives 12.5; otherwise it is
								' packed divided by factor, so 24 with factor 12 gives 2.
								If ls_QtyType = "D" Then
									ld_converted = ll_qtyPacked * (0.1 ^ ll_qtyDecimals)
								Else
									ld_converted = CDbl(ll_qtyPacked) / CDbl(li_ssqty)     'Leave as floating point
								End If

								'Price conversion back from Exch
								ld_netValue = CDbl(lo_transLine.tlNetValue)

								lo_converter.Price_ExchToWeldaVan(ls_prodRef, CDec(ld_netValue), ll_price, ls_Uplift)
								Me.SourceReport.SetItem(ll_row, "inv_price", ll_price)

								Me.SourceReport.SetItem(ll_row, "selldecimals", ll_sellDecimals)

								'Cost conversion back from Exch
								ld_netValue = CDbl(lo_transLine.tlCost)
								lo_converter.Cost_ExchToWeldaVan(ls_prodRef, CDec(ld_netValue), ll_costPrice, ll_costDecimals, ls_costUplift)
								Me.SourceReport.SetItem(ll_row, "costprice", ll_costPrice)
								'CASE 40536
								Me.SourceReport.SetItem(ll_row, "costdecimals", ll_costDecimals)
								' Cost value is rescaled to two decimals. A cost of 12345 with 3
								' cost decimals (12.345) and quantity 2 gives 12345 × 2 × 10^-1 =
								' 2469.
								Me.SourceReport.SetItem(ll_row, "costvalue", ll_costPrice * ld_converted * 10 ^ (2 - ll_costDecimals)) '40536

								ls_location = lo_transLine.tlLocation

								' A blank location becomes the literal "*NOTSET*", so this column
								' is never written empty.
								If String.IsNullOrWhiteSpace(ls_location) Then
									ls_location = "*NOTSET*"
								End If

								Me.SourceReport.SetItem(ll_row, "warehousecode", ls_location)
								Me.SourceReport.SetItem(ll_row, "currdecimals", 2)
								Me.SourceReport.SetItem(ll_row, "basecurrdecimals", 2)

								'set line value
								ld_netValue = lo_transLine.entLineTotal(True, 0)

								' Money columns store hundredths rounded away from zero: 0.125
								' becomes 12.5 and then 13, where default ties-to-even rounding
								' would give 12.
								Me.SourceReport.SetItem(ll_row, "inv_linevalue", Math.Round(ld_netValue * 100, 0, MidpointRounding.AwayFromZero))

								'calculate gross value
								lo_transLine.CalcVATAmount()
								ld_vatValue = lo_transLine.tlVATAmount

								ld_GrossValue = ld_netValue + ld_vatValue
								Me.SourceReport.SetItem(ll_row, "valuegross", Math.Round(ld_GrossValue * 100, 0, MidpointRounding.AwayFromZero))

								' Base values convert the net and gross amounts with the line's
								' own currency and its company and daily rates, then use the same
								' hundredths rounding.
								ld_BaseValue = Me.ExchequerToolkit.Functions.entConvertAmountWithRates(ld_netValue, True, lo_transLine.tlCurrency, lo_transLine.tlCompanyRate, lo_transLine.tlDailyRate)
								Me.SourceReport.SetItem(ll_row, "basevalue", Math.Round(ld_BaseValue * 100, 0, MidpointRounding.AwayFromZero))

								ld_BaseGross = Me.ExchequerToolkit.Functions.entConvertAmountWithRates(ld_GrossValue, True, lo_transLine.tlCurrency, lo_transLine.tlCompanyRate, lo_transLine.tlDailyRate)
								Me.SourceReport.SetItem(ll_row, "basevaluegross", Math.Round(ld_BaseGross * 100, 0, MidpointRounding.AwayFromZero))

								ls_date = Me.ExchequerToolkit.Functions.entFormatDate(lo_trans.thTransDate, "yyyy-mm-dd")
								' Dates that fail IsDate leave their column untouched, except the
								' due and expiry dates, which are set to null instead.
								If IsDate(ls_date) Then
									Me.SourceReport.SetItem(ll_row, "inv_invoicedate", CDate(ls_date))
								End If

								' The order date holds the matched sales order's date and stays
								' blank when no order was found.
								If IsDate(ls_orderDate) Then
									Me.SourceReport.SetItem(ll_row, "orderdate", CDate(ls_orderDate))
								End If

								' The due date uses the line date when it is non-empty; otherwise
								' it uses the due date read from the toolkit's Transaction object.
								ls_date = If(lo_transLine.tlLineDate > "", Me.ExchequerToolkit.Functions.entFormatDate(lo_transLine.tlLineDate, "yyyy-mm-dd"), Me.ExchequerToolkit.Functions.entFormatDate(Me.ExchequerToolkit.Transaction.thDueDate, "yyyy-mm-dd"))

								If IsDate(ls_date) Then
									Me.SourceReport.SetItem(ll_row, "inv_duedate", CDate(ls_date))
								Else
									Me.SourceReport.SetItemNull(ll_row, "inv_duedate")
								End If

								If lb_expiryFeatureLicensed Then
									ls_date = lo_transLine.tlUserField3
									' A missing or unparsable user field 3 nulls the expiry date.
									If ls_date Is Nothing Then
										Me.SourceReport.SetItemNull(ll_row, "inv_expiredate")
									Else
										If IsDate(ls_date) Then
											Me.SourceReport.SetItem(ll_row, "inv_expiredate", CDate(ls_date))
										Else
											Me.SourceReport.SetItemNull(ll_row, "inv_expiredate")
										End If
									End If

									ls_date = lo_transLine.tlUserField4
									Me.SourceReport.SetItem(ll_row, "inv_contract", ls_date)
								End If

								ls_date = lo_trans.thAcCode

								Me.SourceReport.SetItem(ll_row, "inv_ledger", ls_date)

								ls_currSymbol = Me.ExchequerToolkit.SystemSetup.ssCurrency(CInt(lo_transLine.tlCurrency)).scSymbol

								' A blank symbol, or one whose first character code is 156, is
								' written as "£"; any other symbol is copied as it is.
								If Trim(ls_currSymbol) = "" OrElse Asc(ls_currSymbol) = 156 Then
									ls_null = "£"
									Me.SourceReport.SetItem(ll_row, "currcode", ls_null)
								Else
									Me.SourceReport.SetItem(ll_row, "currcode", ls_currSymbol)
								End If

								Me.SourceReport.SetItem(ll_row, "proformaref", "")

								ls_date = Me.ExchequerToolkit.Functions.entFormatDate(lo_transLine.tlLineDate, "yyyy-mm-dd")
								If IsDate(ls_date) Then
									Me.SourceReport.SetItem(ll_row, "deliverydate", CDate(ls_date))
								End If

								Me.SourceReport.SetItem(ll_row, "analysis1", lo_transLine.tlAnalysisCode)

								' The job code is written trimmed and only when it is non-blank;
								' otherwise the column is left unset.
								ls_text = lo_trans.thLines.thLine(ll_line).tlJobCode
								If ls_text IsNot Nothing Then
									If Trim(ls_text) <> String.Empty Then
										Me.SourceReport.SetItem(ll_row, "job_code", ls_text.Trim())
									End If
								End If

								Me.SourceReport.SetItem(ll_row, "shuser1", lo_transLine.tlUserField1)
								Me.SourceReport.SetItem(ll_row, "shuser2", lo_transLine.tlUserField2)
								Me.SourceReport.SetItem(ll_row, "shuser3", lo_transLine.tlUserField3)
								Me.SourceReport.SetItem(ll_row, "shuser4", lo_transLine.tlUserField4)

								' Resetting here means the extended description collects only the
								' lines that follow this row.
								ls_extDesc = ""

							Else
								' Qualifying lines that reach this branch are payment lines and
								' start a fresh extended description; zero-value kit components
								' are appended after a line break.
								If l_BOMKitLink = 0 Or l_NetValue > 0 Or l_Qty > 0 Then
									ls_extDesc = lo_trans.thLines.thLine(ll_line).tlDescr

								Else

									ls_extDesc = ls_extDesc & vbCrLf & lo_trans.thLines.thLine(ll_line).tlDescr
								End If

								Dim l_BOMKitLinkA As Integer = lo_transLine.tlBOMKitLink

								' The text goes to ll_row, the row most recently inserted during
								' the load.
								Me.SourceReport.SetItem(ll_row, "inv_extendeddesc", ls_extDesc)

							End If

						Next

						'reset variables the next header transaction
						ls_holdQuoteRef = ""
						' Per-header state is cleared so that order, delivery and quote references
						' never carry over to the next invoice.
						ls_SOR = ""
						ls_PreviousDOCID = ""
						ls_SORID = ""
						ls_PreviousSORID = ""
						ls_quoteRef = ""
						ls_holdInvOrderNo = ""
						ls_holdCustRef = ""
						ls_orderDate = ""
						ls_SDN = ""
						ls_holdSDN = ""
						ls_SQU = ""
						'reset counter with purchase order number change
						ll_PreviousDOCInsertRow = 0
					End If

					' Runs for every record the loop visits, posted or not, so the progress count
					' includes skipped transactions.
					GC.Collect()
					ll_returnCursor += 1
					Me.OnSourceRetrieved("Loading " & CStr(ll_returnCursor) & " (" & ls_ourref & ")")
					Me.OnSourceRowRetrieved(New Sybase.DataWindow.RowRetrievedEventArgs(CInt(ll_returnCursor)))
					ls_ourref = lo_trans.thOurRef ' store incase index resets

					ll_rtn = lo_trans.GetNext()
					If ll_rtn = 0 Then
						' A reference lower than the previous one means the index returned records
						' out of order. After reporting it, the cursor is re-seeked to the first
						' reference above the last one processed, so the loop continues forward.
						If lo_trans.thOurRef < ls_ourref Then

							ls_acct = "There is an error in the Exchequer Index - contact your reseller about running a 'Special Function 1' routine to fix this problem." + vbCrLf + vbCrLf +
								String.Format("The import encountered the error after return code {0}. It will resume from the next record.", CStr(ll_rtn)) + vbCrLf +
								String.Format("Last record in loop {0}", ls_ourref) + vbCrLf +
								String.Format("Current record after error {0}", lo_trans.thOurRef) + vbCrLf +
								String.Format("Current doctype after error {0}", CStr(lo_trans.thDocType))

							OnMessage(ls_acct)
							lo_trans.Index = Enterprise04.TTransactionIndex.thIdxOurRef
							ll_rtn = lo_trans.GetGreaterThan(lo_trans.BuildOurRefIndex(ls_ourref))

						End If
					End If

				End While
				' On a normal end the retrieval events are raised, and ResetUpdateStatus clears
				' the inserted state so the loaded rows are not flagged as new or modified.
				Me.OnSourceEndRetrieved(Me, New Sybase.DataWindow.EndRetrieveEventArgs(CInt(ll_returnCursor)))
				Me.SourceReport.ResetUpdateStatus()
				Return 1
			Else

				' The first seek failed. An end-of-file message means no record exists at or after
				' the start key and is reported as a message with -1; any other toolkit error is
				' raised.
				ls_acct = Me.ExchequerToolkit.LastErrorString
				If LCase(ls_acct).Contains("end of file reached") Then
					OnMessage("No " + Me.GetIntegrationItemSettings.DocumentPrefix + " transactions currently available in the Exchequer data.")
				Else
					Throw New System.ApplicationException(ls_acct)
				End If

				Return -1
			End If
		Finally

			' Finally releases the transaction and line COM objects and disposes the converter on
			' every exit path, including the early stop return and thrown errors.
			If Not lo_trans Is Nothing Then
				System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lo_trans)
				lo_trans = Nothing
			End If

			If Not lo_converter Is Nothing Then
				lo_converter.Dispose()
				lo_converter = Nothing
			End If

			If Not lo_transLine Is Nothing Then
				System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lo_transLine)
				lo_transLine = Nothing
			End If

		End Try

	End Function


	''' <summary>
	''' Returns the identifier plus the digits that directly follow it in the description of a line
	''' with no stock code, or "" when the line has a stock code or lacks the identifier. The result
	''' is untyped, so callers apply CStr. With ab_checkexistingids set, the id is returned only
	''' when as_existingidnumbers contains it followed by a comma, compared case-insensitively.
	''' </summary>
	Public Function GetIdFromLineDesc(ao_trans As Enterprise04.ITransaction5, as_idident As String, as_existingidnumbers As String, ab_checkexistingids As Boolean, al_lineNo As Integer)

		Dim ls_descr As String

		If Len(ao_trans.thLines.thLine(al_lineNo).tlStockCode) = 0 Then
			ls_descr = ao_trans.thLines.thLine(al_lineNo).tlDescr

			If ls_descr Is Nothing Then
				ls_descr = ""
			End If

			' The description is upper-cased, so the identifier must be passed in upper case to
			' match.
			Dim li_pos As Integer = ls_descr.ToUpper.IndexOf(as_idident)

			If li_pos >= 0 Then
				Dim ls_idNum, ls_holdNo As String

				ls_idNum = ""
				ls_holdNo = ""
				' IndexOf is 0-based and Mid is 1-based, so adding the identifier length plus 1
				' points at the character right after the identifier. Example: "SEE SDN0000123"
				' gives index 4 and position 8, and the digits 0000123 are read until a non-digit
				' or the end, where Mid returns "".
				li_pos = li_pos + Len(as_idident) + 1

				Do

					ls_idNum = Mid(ls_descr, li_pos, 1)

					If IsNumeric(ls_idNum) Then
						ls_holdNo = ls_holdNo & ls_idNum
					End If

					li_pos = li_pos + 1
				Loop While IsNumeric(ls_idNum)

				' When no digit follows, the identifier alone is returned, which is not empty.
				ls_holdNo = as_idident & ls_holdNo
				If ab_checkexistingids Then 'Only return the id if it is among the existing ids

					' Searching for "id," stops SOR000123 from matching inside a list entry
					' "SOR0001234,".
					If as_existingidnumbers.ToLower.IndexOf(ls_holdNo.ToLower & ",") >= 0 Then

						Return ls_holdNo

					Else
						Return ""
					End If
				Else
					Return ls_holdNo
				End If
			End If
		End If

		Return ""
	End Function

	''' <summary>
	''' Normalises the range before a run and saves it. Manual resets a From that does not start
	''' with the prefix to prefix &amp; "000000". Auto loads the stored per-company value, falls
	''' back the same way, and sets To to prefix &amp; "ZZZZZZ" so the range is open-ended within
	''' the prefix.
	''' </summary>
	Public Overrides Sub InitialiseImportItem()

		MyBase.InitialiseImportItem()

		Dim ls_fromRange As String
		Select Case Me.GetIntegrationItemSettings.RangeType
			Case RangeType.Manual
				If Left(Me.GetIntegrationItemSettings.From, 3).ToUpper() <> Me.GetIntegrationItemSettings.DocumentPrefix Then
					Me.GetIntegrationItemSettings.From = Me.GetIntegrationItemSettings.DocumentPrefix & "000000"
				End If

			Case RangeType.Auto
				ls_fromRange = Me.AppObject.GetPsSystem.GetSystemOption(Me.SYSTEMOPTION_INVOICE_FROMRANGE & Me.GetIntegrationItemSettings.DocumentPrefix, Me.OperatingCompany)
				If Left(ls_fromRange, 3) <> Me.GetIntegrationItemSettings.DocumentPrefix Then
					'Not retrieved properly.
					ls_fromRange = Me.GetIntegrationItemSettings.DocumentPrefix & "000000"
				End If
				Me.GetIntegrationItemSettings.From = ls_fromRange

				Me.GetIntegrationItemSettings.To = Me.GetIntegrationItemSettings.DocumentPrefix & "ZZZZZZ"
		End Select

		Me.GetIntegrationItemSettings.SaveSettings()

	End Sub
#End Region

End Class
