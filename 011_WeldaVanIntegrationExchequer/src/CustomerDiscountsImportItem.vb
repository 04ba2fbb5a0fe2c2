' Builds the source side of a customer discount import by reading Exchequer customers through the
' toolkit's COM objects and turning their stock-level discount lines into DataStore rows.
' LoadSourceFromExchequer walks customers in code order, then each customer's discount matrix, and
' for quantity-break lines it walks the break list as well. Break values go into the group and
' discount arrays, which are then copied into ten quantity and percent column pairs. Each row's
' customsort column holds a hash of company, type, stock code and customer code, and the
' constructor makes that column the target key. COM references and converters are released in a
' Finally block on every exit.
Imports System.Runtime.InteropServices
Imports System.Text
Imports Enterprise04
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class CustomerDiscountsImportItem

	Inherits ExchequerImportItem

	''' <summary>
	''' Section name passed to every logger call and to both converters in this class.
	''' </summary>
	Friend Const LOG_SECTION As String = "customerdiscountsimportitem"

	Public Sub New(ByVal appObject As WeldaVan.App)

		MyBase.New(appObject)

		ImportProperties = 15

		' Rows are matched on the customsort hash built in LoadSourceFromExchequer, so changing
		' that hash's inputs changes which target rows match.
		SetTargetPrimaryKeys("customsort")

	End Sub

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
	''' Source and target share one DataStore definition, so both sides have the same column layout.
	''' </summary>
	Public Overrides Function GetNewSourceReport() As DataWindow.DataStore

		Return New DataWindow.DataStore("d_accimp_exch_discmatrix_customer", ExchequerImportItem.GetLibraryLocation, AppObject)

	End Function

	Public Overrides Function GetNewTargetReport() As DataWindow.DataStore

		Return New DataWindow.DataStore("d_accimp_exch_discmatrix_customer", ExchequerImportItem.GetLibraryLocation, AppObject)

	End Function

	Public Overrides Function GetTitle() As String

		Return "Customer Discounts"

	End Function

	Protected Overrides Function GetConnectionModule() As WeldaVan.Database.ConnectionModule

		Return Database.ConnectionModule.MAIN

	End Function


	Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings

		Return New FromToImportItemSettings(AppObject)
	End Function

	''' <summary>
	''' Narrows the base settings to the object made in GetNewIntegrationItemSettings; the cast
	''' holds only while that override returns FromToImportItemSettings.
	''' </summary>
	Public Function GetIntegrationItemSettings() As FromToImportItemSettings

		Return CType(MyBase.GetIntegrationItemSettings, FromToImportItemSettings)

	End Function


	''' <summary>
	''' Returns -1 when the first customer read fails, 1 when a stop is requested, and otherwise the
	''' number of the last row inserted (0 if none). A row needs a stock record of type 1 to 3 and
	''' either a positive flat percent (type "1") or a positive percent among the first ten quantity
	''' breaks (type "4").
	''' </summary>
	Protected Overrides Function LoadSourceFromExchequer() As Long

		' One slot per quantity1..quantity10 column pair, indexes 0 to 9.
		Dim group(9) As Long
		Dim discount(9) As Decimal
		Dim db_quantity As Decimal

		Dim li_RowCount, li_status As Long
		Dim ld_Row As Decimal
		Dim ld_groupLoop As Decimal
		Dim li_gapStatus As Long

		Dim ls_stockcode As String
		Dim li_qty As Long
		Dim lb_gettingQty As Boolean
		Dim lb_gettingDiscount As Boolean
		Dim ldo_Stock As IStock5 = Nothing
		Dim ldo_Customer As IAccount3 = Nothing
		Dim ldo_DiscountMatrix As IAccountDiscount2 = Nothing
		Dim lc_StockConverter As New StockConverter(ExchequerToolkit, LOG_SECTION, AppObject)
		Dim lc_DateConverter As New DateConverter(ExchequerToolkit, Me, LOG_SECTION, AppObject)
		Dim lb_SupportsEffectiveDates As Boolean
		Dim lb_UseEffectiveDates As Boolean
		Dim lb_InEffectiveDateRange As Boolean
		Try

			li_RowCount = 0
			' At version 66 or above, discount lines may carry effective dates; below it every
			' line counts as in range.
			If GetExchVersion(ExchequerToolkit) >= 66 Then
				lb_SupportsEffectiveDates = True
			Else
				lb_SupportsEffectiveDates = False
			End If

			AppObject.GetLogger.WriteLine("Supports Effective Dates: " & lb_SupportsEffectiveDates, LOG_SECTION)
			ld_Row = 0

			' Refreshes system setup once up front and stops the stock converter from refreshing
			' it again on each use.
			ExchequerToolkit.SystemSetup.Refresh()
			lc_StockConverter.AutoRefreshSystemSetup = False

			ldo_Customer = ExchequerToolkit.Customer
			ldo_Customer.Index = TAccountIndex.acIdxCode

			'Check whether we're doing a range or entire file
			If GetIntegrationItemSettings().RangeType = Import.RangeType.USERANGE Then
				' With a range, reading starts at the first customer code at or after From; the
				' loop condition stops at the first code outside the range.
				li_status = ldo_Customer.GetGreaterThanOrEqual(ldo_Customer.BuildOurCodeIndex(GetIntegrationItemSettings().From))
				AppObject.GetLogger.WriteLine("Use Range - From: " & GetIntegrationItemSettings().From & ", To: " & GetIntegrationItemSettings().To, LOG_SECTION)
			Else
				AppObject.GetLogger.WriteLine("GetFirst", LOG_SECTION)
				li_status = ldo_Customer.GetFirst()
			End If


			' Clears rows from any earlier load before reading.
			SourceReport.Reset()

			If li_status = 0 Then

				Do While (li_status = 0) And GetIntegrationItemSettings().IsValueInRange(ldo_Customer.acCode)

					If ScheduleItem IsNot Nothing AndAlso ScheduleItem.StopRequested = True Then
						' Returns before the current customer adds rows; the Finally block still
						' releases everything.
						Return 1
					End If

					Dim ls_Customer As String = Trim(ldo_Customer.acCode)
					OnSourceRetrieved("Loading Customer " & ls_Customer & " - " & li_RowCount)
					AppObject.GetLogger.WriteLine("Loading Customer " & ls_Customer & " - " & li_RowCount, LOG_SECTION)

					' Holds the stock code of the last row inserted for this customer; because it
					' is declared inside the loop, it starts empty for each customer.
					Dim lb_AccStatus As String = ""

					AppObject.GetLogger.WriteLine("Customer Account Status: " & ldo_Customer.acAccStatus, LOG_SECTION)

					' Customers whose account status is 3 get no discount rows.
					If ldo_Customer.acAccStatus <> 3 Then

						ldo_DiscountMatrix = CType(ldo_Customer.acDiscounts, IAccountDiscount2)

						Dim dbStatus As Decimal = CDec(ldo_DiscountMatrix.GetFirst())

						AppObject.GetLogger.WriteLine("Get First Discount: " & dbStatus, LOG_SECTION)

						'Loop and insert a row for each discount line
						Do While dbStatus = 0

							lb_gettingDiscount = False
							lb_gettingQty = False

							' A missing stock record for the line's code only raises a message and
							' no row.
							ldo_Stock = CType(ldo_DiscountMatrix.adStockCodeI, IStock5)


							ls_stockcode = Trim(ldo_DiscountMatrix.adStockCode)

							AppObject.GetLogger.WriteLine("Stock Code: " & ls_stockcode, LOG_SECTION)

							If lb_SupportsEffectiveDates Then
								lb_UseEffectiveDates = ldo_DiscountMatrix.adUseEffectiveDates
								AppObject.GetLogger.WriteLine("Use Effective Dates: " & lb_UseEffectiveDates, LOG_SECTION)
								If lb_UseEffectiveDates Then

									If lc_DateConverter.IsDateInEffectiveRange(ldo_DiscountMatrix.adDateEffectiveFrom, ldo_DiscountMatrix.adDateEffectiveTo, Me, ls_stockcode, ls_Customer) Then
										AppObject.GetLogger.WriteLine("Date in effective date", LOG_SECTION)
										lb_InEffectiveDateRange = True
									Else
										AppObject.GetLogger.WriteLine("Date not in effective date", LOG_SECTION)
										lb_InEffectiveDateRange = False
									End If

								Else
									'Only load the first discount lines for the stock
									AppObject.GetLogger.WriteLine("Stock Code: " & ls_stockcode & " - " & lb_AccStatus, LOG_SECTION)
									' Without effective dates, a line whose stock code matches the
									' row inserted just before it is skipped, so repeated lines
									' for one code add nothing.
									If ls_stockcode = lb_AccStatus Then
										lb_InEffectiveDateRange = False
									Else
										lb_InEffectiveDateRange = True
									End If

								End If
							Else
								lb_InEffectiveDateRange = True
							End If


							AppObject.GetLogger.WriteLine("Use Effective Dates: " & lb_InEffectiveDateRange, LOG_SECTION)

							If ldo_Stock IsNot Nothing Then
								AppObject.GetLogger.WriteLine("Stock Type: " & ldo_Stock.stType, LOG_SECTION)
							End If

							If ldo_Stock Is Nothing Then

								OnMessage("Discount lines exist for the customer """ & ls_Customer & """ with the stock code """ & Trim(ls_stockcode) & """. " & vbCrLf & "However, this product/category does not exist in the Exchequer Database." & vbCrLf & "It has not been imported - you may wish to delete this invalid line from exchequer.")

							Else

								' The arrays are zeroed per line, so a line with fewer breaks than
								' the previous one leaves no stale values.
								If (lb_InEffectiveDateRange) And (ldo_Stock.stType > 0) And (ldo_Stock.stType < 4) Then

									For ld_groupLoop = 0 To 9
										discount(ld_groupLoop) = 0
										group(ld_groupLoop) = 0
									Next


									AppObject.GetLogger.WriteLine("Discount Type: " & ldo_DiscountMatrix.adType, LOG_SECTION)

									'Only check stock level discounts
									If ldo_DiscountMatrix.adType = "1" Then
										' A flat percent line is loaded only when that percent is
										' positive.
										If ldo_DiscountMatrix.adDiscPercent > 0 Then lb_gettingDiscount = True
									ElseIf (ldo_DiscountMatrix.adType = "4") Then
										' Pre-scan of at most ten breaks: the line is loaded if
										' any of them has a positive percent, whatever that
										' break's own type; lb_gettingQty marks that the quantity
										' columns will be written.
										If lb_gettingDiscount = False Then
											If ldo_DiscountMatrix.adType = "4" Then
												li_gapStatus = ldo_DiscountMatrix.adQtyBreaks.GetFirst()
												If (li_gapStatus = 0) Then
													lb_gettingQty = True

													li_qty = 0 'So as to ensure the maximum group amount of 10 is not exceeded
													Do While (li_gapStatus = 0) And (li_qty < 10)
														li_qty = li_qty + 1
														If (ldo_DiscountMatrix.adQtyBreaks.qbDiscPercent > 0) Then
															lb_gettingDiscount = True
															Exit Do
														End If
														li_gapStatus = ldo_DiscountMatrix.adQtyBreaks.GetNext()
													Loop

												End If
											End If
										End If
									End If
									AppObject.GetLogger.WriteLine("Discount Percentage: " & lb_gettingDiscount, LOG_SECTION)
									If (lb_gettingDiscount) Then

										' Second pass stores each break's from-quantity (made
										' whole by Convert.ToInt64). Only breaks of type "1" with
										' a positive percent get that percent, rounded to two
										' places, so 12.3456 becomes 12.35; every other break
										' keeps 0.
										If ldo_DiscountMatrix.adType = "4" Then
											li_gapStatus = ldo_DiscountMatrix.adQtyBreaks.GetFirst()

											If (li_gapStatus = 0) Then lb_gettingQty = True
											li_qty = 0 'So as to ensure the maximum group amount of 10 is not exceeded

											While (li_gapStatus = 0) And (li_qty < 10)

												db_quantity = CDec(ldo_DiscountMatrix.adQtyBreaks.qbQuantityFrom)

												group(li_qty) = System.Convert.ToInt64(db_quantity)
												discount(li_qty) = 0

												If (ldo_DiscountMatrix.adQtyBreaks.qbType = "1") Then
													If (ldo_DiscountMatrix.adQtyBreaks.qbDiscPercent > 0) Then

														discount(li_qty) = Math.Round(ldo_DiscountMatrix.adQtyBreaks.qbDiscPercent, 2, MidpointRounding.AwayFromZero)

													End If
												End If


												li_gapStatus = ldo_DiscountMatrix.adQtyBreaks.GetNext()

												li_qty = li_qty + 1

												' With 12 breaks, slots 0 to 9 fill, li_qty reaches
												' 10 while GetNext still returns 0, so the message
												' is raised and the rest are dropped. With exactly
												' 10 breaks, GetNext fails first and no message
												' appears.
												If (li_qty = 10) And (li_gapStatus = 0) Then

													OnMessage("More than 10 quantity break lines exist for stock code """ & Trim(ls_stockcode) & """. " & vbCrLf & "A maximum of 10 have be imported.")
													Exit While

												End If


											End While

										End If


										' A loaded line with the same stock code as the last
										' inserted row reuses that row, so its values overwrite
										' the earlier ones and no duplicate key is added.
										If (ls_stockcode = lb_AccStatus) Then
											ld_Row = ld_Row
										Else
											ld_Row = SourceReport.InsertRow()
										End If

										lb_AccStatus = ls_stockcode

										' A failed insert is reported through OnError and the line
										' is skipped, but both loops carry on.
										If ld_Row < 1 Then
											Me.OnError(New InvalidOperationException("Error while inserting rows."))
										Else

											SourceReport.SetItem(CInt(ld_Row), "opco", OperatingCompany)
											SourceReport.SetItem(CInt(ld_Row), "discountmatrix", Trim(ls_stockcode))
											SourceReport.SetItem(CInt(ld_Row), "discountgroup", Trim(ldo_Customer.acCode))
											SourceReport.SetItem(CInt(ld_Row), "discountdesc", ldo_Stock.stDesc(1))
											SourceReport.SetItem(CInt(ld_Row), "discount", ldo_DiscountMatrix.adDiscPercent)
											SourceReport.SetItem(CInt(ld_Row), "discounttype", "S")

											' Example: company "01", stock "AB1" and customer
											' "C100" hash the text "01S", then "AB1" padded to 20
											' characters, then "C100" padded to 20.
											Dim discountSortHash As String = HashString(OperatingCompany & "S" & ls_stockcode.Trim.PadRight(20) & ldo_Customer.acCode.Trim.PadRight(20))
											SourceReport.SetItem(CInt(ld_Row), "customsort", discountSortHash)

											'Load the quantities and discount percents
											If (lb_gettingQty) Then

												' For quantity-break lines the flat discount is
												' cleared and the ten pairs carry the values; unused
												' slots hold 0.
												SourceReport.SetItem(CInt(ld_Row), "discount", 0)
												SourceReport.SetItem(CInt(ld_Row), "quantity1", group(0))
												SourceReport.SetItem(CInt(ld_Row), "qtydiscount1", discount(0))
												SourceReport.SetItem(CInt(ld_Row), "quantity2", group(1))
												SourceReport.SetItem(CInt(ld_Row), "qtydiscount2", discount(1))
												SourceReport.SetItem(CInt(ld_Row), "quantity3", group(2))
												SourceReport.SetItem(CInt(ld_Row), "qtydiscount3", discount(2))
												SourceReport.SetItem(CInt(ld_Row), "quantity4", group(3))
												SourceReport.SetItem(CInt(ld_Row), "qtydiscount4", discount(3))
												SourceReport.SetItem(CInt(ld_Row), "quantity5", group(4))
												SourceReport.SetItem(CInt(ld_Row), "qtydiscount5", discount(4))
												SourceReport.SetItem(CInt(ld_Row), "quantity6", group(5))
												SourceReport.SetItem(CInt(ld_Row), "qtydiscount6", discount(5))
												SourceReport.SetItem(CInt(ld_Row), "quantity7", group(6))
												SourceReport.SetItem(CInt(ld_Row), "qtydiscount7", discount(6))
												SourceReport.SetItem(CInt(ld_Row), "quantity8", group(7))
												SourceReport.SetItem(CInt(ld_Row), "qtydiscount8", discount(7))
												SourceReport.SetItem(CInt(ld_Row), "quantity9", group(8))
												SourceReport.SetItem(CInt(ld_Row), "qtydiscount9", discount(8))
												SourceReport.SetItem(CInt(ld_Row), "quantity10", group(9))
												SourceReport.SetItem(CInt(ld_Row), "qtydiscount10", discount(9))

											End If


											li_RowCount = li_RowCount + 1

											OnSourceRowRetrieved(CInt(li_RowCount))
										End If
									End If
								End If
							End If

							dbStatus = CDec(ldo_DiscountMatrix.GetNext())

						Loop

					End If			  'acc status

					GC.Collect()
					li_status = ldo_Customer.GetNext()

				Loop

			Else
				' A failed first read means end of file (no customer at or after the start) or a
				' toolkit error. End of file gives only a message and other errors go to OnError;
				' both return -1.
				Dim ls_error As String = ExchequerToolkit.LastErrorString
				If LCase(ls_error).Contains("end of file reached") Then
					OnMessage("No customer discounts found in the Exchequer data.")
				Else
					Me.OnError(New InvalidOperationException(ls_error))
				End If
				Return -1
			End If
		Finally
			If ldo_Stock IsNot Nothing Then
				Marshal.FinalReleaseComObject(ldo_Stock)
				ldo_Stock = Nothing
			End If
			If ldo_Customer IsNot Nothing Then
				Marshal.FinalReleaseComObject(ldo_Customer)
				ldo_Customer = Nothing
			End If
			If ldo_DiscountMatrix IsNot Nothing Then
				Marshal.FinalReleaseComObject(ldo_DiscountMatrix)
				ldo_DiscountMatrix = Nothing
			End If
			If lc_StockConverter IsNot Nothing Then
				lc_StockConverter.Dispose()
				lc_StockConverter = Nothing
			End If
			If lc_DateConverter IsNot Nothing Then
				lc_DateConverter.Dispose()
				lc_DateConverter = Nothing
			End If
			GC.Collect()
		End Try

		' Returns the last inserted row number, not li_RowCount.
		Return CLng(ld_Row)


	End Function


End Class
