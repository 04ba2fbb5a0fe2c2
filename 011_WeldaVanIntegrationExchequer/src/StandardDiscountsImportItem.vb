' Builds the source side of a standard discount import, meaning discounts for all customers. It
' walks Exchequer stock records and turns each qualifying product's quantity breaks into one
' DataStore row with discountgroup "*" and type "A". LoadSourceFromExchequer reads stock in code
' order and decides which breaks count under effective dates. It requires one counted break with a
' positive percent, then copies up to ten counted breaks into the group and discount arrays. The
' customsort hash on each row is the target key set in the constructor, and COM objects and
' converters are released in the Finally block.
Imports System.Runtime.InteropServices
Imports System.Text
Imports Enterprise04
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class StandardDiscountsImportItem

	Inherits ExchequerImportItem

	Friend Const LOG_SECTION As String = "discountmatriximportitem"

	Public Sub New(ByVal appObject As WeldaVan.App)

		MyBase.New(appObject)

		ImportProperties = 15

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

	Public Overrides Function GetNewSourceReport() As DataWindow.DataStore

		Return New DataWindow.DataStore("d_accimp_exch_discmatrix_standard", ExchequerImportItem.GetLibraryLocation, AppObject)

	End Function

	Public Overrides Function GetNewTargetReport() As DataWindow.DataStore

		Return New DataWindow.DataStore("d_accimp_exch_discmatrix_standard", ExchequerImportItem.GetLibraryLocation, AppObject)

	End Function

	Public Overrides Function GetTitle() As String

		Return "Standard Discounts"

	End Function

	Protected Overrides Function GetConnectionModule() As WeldaVan.Database.ConnectionModule

		Return Database.ConnectionModule.MAIN

	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings

		Return New FromToImportItemSettings(AppObject)
	End Function

	Public Function GetIntegrationItemSettings() As FromToImportItemSettings

		Return CType(MyBase.GetIntegrationItemSettings, FromToImportItemSettings)

	End Function

	''' <summary>
	''' Returns -1 when the first stock read fails, otherwise the number of the last row inserted (0
	''' if no product qualified). This loader has no stop-request check and stores percents
	''' unrounded.
	''' </summary>
	Protected Overrides Function LoadSourceFromExchequer() As Long

		Dim group(9) As Long
		Dim discount(9) As Decimal
		Dim db_quantity As Decimal

		Dim li_status, li_RowCount, li_Row As Long

		Dim lc_StockConverter As New StockConverter(ExchequerToolkit, LOG_SECTION, AppObject)
		Dim lc_DateConverter As New DateConverter(ExchequerToolkit, Me, LOG_SECTION, AppObject)
		Dim ls_stockcode As String
		Dim ldo_Stock As IStock5 = Nothing
		Dim li_gapStatus, li_groupLoop, li_qty As Long
		Dim lb_maxCountReached As Boolean
		Dim lb_maxDiscReached As Boolean
		Dim lb_SupportsEffectiveDates As Boolean
		Dim ldo_QuantityBreak As IQuantityBreak2 = Nothing
		Dim lb_InEffectiveDateRange As Boolean
		Dim lb_IsDateInEffectiveRange As Boolean
		Try

			' At version 66 or above, breaks may carry effective dates; below it every break
			' counts.
			If GetExchVersion(ExchequerToolkit) >= 66 Then
				lb_SupportsEffectiveDates = True
			Else
				lb_SupportsEffectiveDates = False
			End If


			li_Row = 0

			ExchequerToolkit.SystemSetup.Refresh()
			lc_StockConverter.AutoRefreshSystemSetup = False


			ldo_Stock = ExchequerToolkit.Stock
			ldo_Stock.Index = TStockIndex.stIdxCode


			'Check whether we're doing a range or entire file
			If GetIntegrationItemSettings().RangeType = RangeType.USERANGE Then
				' Reading starts at the first stock code at or after From; the loop condition ends
				' at the first code beyond the range.
				li_status = ldo_Stock.GetGreaterThanOrEqual(ldo_Stock.BuildCodeIndex(GetIntegrationItemSettings().From))
			Else
				li_status = ldo_Stock.GetFirst()
			End If

			If li_status = 0 Then

				Do While (li_status = 0) And GetIntegrationItemSettings().IsValueInRange(ldo_Stock.stCode)

					ls_stockcode = Trim(ldo_Stock.stCode)

					OnSourceRetrieved("Loading Product: " & ls_stockcode & " - " & CStr(li_RowCount))

					' Only stock types 1 to 3 are considered; other stock gives no row.
					If (ldo_Stock.stType > 0) And (ldo_Stock.stType < 4) Then
						lb_maxCountReached = False
						lb_maxDiscReached = False

						li_gapStatus = ldo_Stock.stQtyBreaks.GetFirst()
						li_groupLoop = 0
						' The break list is cast to IQuantityBreak2 for its effective-date fields,
						' and every later pass moves through the breaks with this reference.
						ldo_QuantityBreak = CType(ldo_Stock.stQtyBreaks, IQuantityBreak2)

						If li_gapStatus = 0 Then

							' Sets lb_IsDateInEffectiveRange when any dated break is reported in
							' range, then GetFirst rewinds. If a dated break is in range and an
							' undated break also exists, only the dated one counts. Once that
							' dated break expires, only the undated one counts, because dated
							' breaks out of range never count.
							If lb_SupportsEffectiveDates Then
								lb_IsDateInEffectiveRange = False
								Do While (li_gapStatus = 0)
									If ldo_QuantityBreak.qbUseEffectiveDates Then
										If lc_DateConverter.IsDateInEffectiveRange(ldo_QuantityBreak.qbDateEffectiveFrom, ldo_QuantityBreak.qbDateEffectiveTo, Me, ls_stockcode, "") Then
											lb_IsDateInEffectiveRange = True
											Exit Do
										End If
									End If
									li_gapStatus = ldo_QuantityBreak.GetNext()
								Loop
							End If

							li_gapStatus = ldo_QuantityBreak.GetFirst()
						End If

						' lb_maxCountReached means at least one break counts. lb_maxDiscReached
						' means a counted break is type "1" with a positive percent, and the loop
						' stops at the first such break.
						Do While li_gapStatus = 0
							If lb_SupportsEffectiveDates Then
								If ldo_QuantityBreak.qbUseEffectiveDates Then
									If lc_DateConverter.IsDateInEffectiveRange(ldo_QuantityBreak.qbDateEffectiveFrom, ldo_QuantityBreak.qbDateEffectiveTo, Me, ls_stockcode, "") Then
										lb_InEffectiveDateRange = True
									Else
										lb_InEffectiveDateRange = False
									End If
								ElseIf lb_IsDateInEffectiveRange Then
									lb_InEffectiveDateRange = False
								Else
									lb_InEffectiveDateRange = True
								End If
							Else
								lb_InEffectiveDateRange = True
							End If

							If lb_InEffectiveDateRange Then
								lb_maxCountReached = True

								If ldo_QuantityBreak.qbType = "1" Then
									If (ldo_QuantityBreak.qbDiscPercent > 0) Then
										lb_maxDiscReached = True
										Exit Do
									End If
								End If
							End If

							li_gapStatus = ldo_QuantityBreak.GetNext()
						Loop

						' A product gets a row only when both flags are set.
						If lb_maxCountReached And lb_maxDiscReached Then

							li_gapStatus = ldo_QuantityBreak.GetFirst()

							'Initialise all the variables to default values
							li_groupLoop = 0

							For li_qty = 0 To 9
								discount(li_qty) = 0
								group(li_qty) = 0
							Next

							' li_groupLoop advances only for counted breaks, so skipped breaks
							' leave no gaps in the ten slots.
							While (li_gapStatus = 0) And (li_groupLoop < 10)

								If lb_SupportsEffectiveDates Then
									If ldo_QuantityBreak.qbUseEffectiveDates Then
										If lc_DateConverter.IsDateInEffectiveRange(ldo_QuantityBreak.qbDateEffectiveFrom, ldo_QuantityBreak.qbDateEffectiveTo, Me, ls_stockcode, "") Then
											lb_InEffectiveDateRange = True
										Else
											lb_InEffectiveDateRange = False
										End If
									ElseIf lb_IsDateInEffectiveRange Then
										lb_InEffectiveDateRange = False
									Else
										lb_InEffectiveDateRange = True
									End If
								Else
									lb_InEffectiveDateRange = True
								End If

								If lb_InEffectiveDateRange Then
									db_quantity = CDec(ldo_QuantityBreak.qbQuantityFrom)

									group(li_groupLoop) = System.Convert.ToInt64(db_quantity)
									discount(li_groupLoop) = 0

									If (ldo_QuantityBreak.qbType = "1") Then
										If (ldo_QuantityBreak.qbDiscPercent > 0) Then
											discount(li_groupLoop) = ldo_QuantityBreak.qbDiscPercent
										End If
									End If
									li_groupLoop = li_groupLoop + 1
								End If

								li_gapStatus = ldo_QuantityBreak.GetNext()

								' Once ten counted breaks are stored, any further break, counted
								' or not, raises the message and ends the copy.
								If (li_groupLoop = 10) And (li_gapStatus = 0) Then
									OnMessage("More than 10 quantity break lines exist for stock code """ & Trim(ls_stockcode) & vbCrLf & "A maximum of 10 have been imported.")
									Exit While
								End If
							End While

							li_Row = SourceReport.InsertRow()

							If li_Row < 1 Then
								Me.OnError(New InvalidOperationException("Error while inserting rows."))
							Else

								SourceReport.SetItem(CInt(li_Row), "opco", OperatingCompany)
								SourceReport.SetItem(CInt(li_Row), "discountmatrix", Trim(ls_stockcode))
								SourceReport.SetItem(CInt(li_Row), "discountgroup", "*")
								SourceReport.SetItem(CInt(li_Row), "discountdesc", ldo_Stock.stDesc(1))
								SourceReport.SetItem(CInt(li_Row), "discount", 0)
								SourceReport.SetItem(CInt(li_Row), "discounttype", "A")

								' Uses "A" and "*" padded to 20, so the key differs from a
								' customer row for the same stock code.
								Dim discountSortHash As String = HashString(OperatingCompany & "A" & ls_stockcode.Trim.PadRight(20) & "*".PadRight(20))
								SourceReport.SetItem(CInt(li_Row), "customsort", discountSortHash)

								SourceReport.SetItem(CInt(li_Row), "quantity1", group(0))
								SourceReport.SetItem(CInt(li_Row), "qtydiscount1", discount(0))
								SourceReport.SetItem(CInt(li_Row), "quantity2", group(1))
								SourceReport.SetItem(CInt(li_Row), "qtydiscount2", discount(1))
								SourceReport.SetItem(CInt(li_Row), "quantity3", group(2))
								SourceReport.SetItem(CInt(li_Row), "qtydiscount3", discount(2))
								SourceReport.SetItem(CInt(li_Row), "quantity4", group(3))
								SourceReport.SetItem(CInt(li_Row), "qtydiscount4", discount(3))
								SourceReport.SetItem(CInt(li_Row), "quantity5", group(4))
								SourceReport.SetItem(CInt(li_Row), "qtydiscount5", discount(4))
								SourceReport.SetItem(CInt(li_Row), "quantity6", group(5))
								SourceReport.SetItem(CInt(li_Row), "qtydiscount6", discount(5))
								SourceReport.SetItem(CInt(li_Row), "quantity7", group(6))
								SourceReport.SetItem(CInt(li_Row), "qtydiscount7", discount(6))
								SourceReport.SetItem(CInt(li_Row), "quantity8", group(7))
								SourceReport.SetItem(CInt(li_Row), "qtydiscount8", discount(7))
								SourceReport.SetItem(CInt(li_Row), "quantity9", group(8))
								SourceReport.SetItem(CInt(li_Row), "qtydiscount9", discount(8))
								SourceReport.SetItem(CInt(li_Row), "quantity10", group(9))
								SourceReport.SetItem(CInt(li_Row), "qtydiscount10", discount(9))

							End If

							li_RowCount = li_RowCount + 1
							OnSourceRetrieved("Loading " & CStr(li_RowCount))
							OnSourceRowRetrieved(CInt(li_RowCount))
						End If
					End If

					GC.Collect()
					li_status = ldo_Stock.GetNext()



				Loop
			Else
				' On a failed first read, end of file gives a message and any other error goes to
				' OnError; both return -1.
				Dim ls_error As String = ExchequerToolkit.LastErrorString
				If LCase(ls_error).Contains("end of file reached") Then
					OnMessage("No group discounts found in the Exchequer data.")
				Else
					Me.OnError(New InvalidOperationException(ls_error))
				End If
				Return -1
			End If

		Finally
			If lc_StockConverter IsNot Nothing Then
				lc_StockConverter.Dispose()
				lc_StockConverter = Nothing
			End If
			If lc_DateConverter IsNot Nothing Then
				lc_DateConverter.Dispose()
				lc_DateConverter = Nothing
			End If
			If ldo_Stock IsNot Nothing Then
				Marshal.FinalReleaseComObject(ldo_Stock)
				ldo_Stock = Nothing
			End If
			If ldo_QuantityBreak IsNot Nothing Then
				Marshal.FinalReleaseComObject(ldo_QuantityBreak)
				ldo_QuantityBreak = Nothing
			End If
			GC.Collect()
		End Try

		' Returns the last inserted row number, not li_RowCount.
		Return li_Row


	End Function

End Class
