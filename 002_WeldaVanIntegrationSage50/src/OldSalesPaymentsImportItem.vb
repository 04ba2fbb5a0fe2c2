' Imports sales invoice payment status from Sage into a payments report keyed by invoice number
' and line. LoadSource retrieves source rows for the From/To range in the settings and pads each
' invoice number to eight digits. It numbers consecutive rows of the same invoice from zero and
' keeps a paid date only for rows flagged P that hold a valid date on or after 1901-01-01.
' AddPaymentLine writes each row into SourceReport and raises the progress events. A row that
' throws is reported through OnError, and the loop carries on with the next row.
Imports WeldaVan.DataWindow

Imports WeldaVan.DataWindow.DataStore


Imports WeldaVan.ErrorHandler

Imports WeldaVan.UI.ErrorHandler

Public Class OldSalesPaymentsImportItem

	Inherits SageImportItem
	''' <summary>
	''' Holds the default Date value, the same value CDate(Nothing) gives; AddPaymentLine compares
	''' against it to decide whether a paid date was kept.
	''' </summary>
	Private io_nullDate As Date


	Public Sub New(ao_connectionModule As WeldaVan.Database.ConnectionModule, app As WeldaVan.App)
		MyBase.New(ao_connectionModule, app)

		' Initialise nulldate object.
		io_nullDate = Nothing

		Me.PerformCataloguePriorityChecks = False

		' These two keys match the two columns AddPaymentLine fills from the padded invoice number
		' and the computed line number.
		Me.SetTargetPrimaryKeys(New String() {"invoiceno", "inv_line"})
		Me.ImportProperties = Import.ImportProperties.Update

	End Sub

	Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
		' The source report uses the target layout, so rows built by AddPaymentLine already have
		' the target's columns.
		Return New DataStore("d_accimp_sage_payments_target", SageImportItem.GetLibraryLocation(), Me.GetSourceAppObject())
	End Function

	Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
		Return New DataStore("d_accimp_sage_payments_target", SageImportItem.GetLibraryLocation(), Me.GetTargetAppObject())
	End Function

	Public Overrides Function GetTitle() As String
		Return "Sales Payments"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
		Return New TransactionsFromToImportItemSettings(Me.AppObject)

	End Function

	Public Shadows Function GetIntegrationItemSettings() As TransactionsFromToImportItemSettings
		' Re-types the base settings; the cast holds because GetNewIntegrationItemSettings creates
		' a TransactionsFromToImportItemSettings.
		Return CType(MyBase.GetIntegrationItemSettings(), TransactionsFromToImportItemSettings)
	End Function

	Public Overrides Function LoadSource() As Long

		Dim ll_rows As Long
		Dim ll_retrievedCount As Integer

		Dim ls_invoiceNo As String = ""
		Dim ls_paidFlag As String = ""
		Dim ldt_paidDate As Date

		Dim li_currentRow As Integer = 0
		Dim li_lineNo As Integer = -1

		Dim ls_previousInvoiceNo As String = ""
		Dim ls_prevPaidDate As String = ""

		' Paid dates earlier than this are treated as absent.
		Dim ld_minimumPaidDate As Date = CDate("1901-01-01")

		' Retrieve the items from the Sage database.
		'
		Dim ds_invoices As DataStore

		ds_invoices = NEW DataStore("d_accimp_sage_salespayments_source2", SageImportItem.GetLibraryLocation(), Me.AppObject)

		Try
			Me.OnSourceRetrieved("Loading payment details...")

			ll_rows = ds_invoices.Retrieve(CLng(Me.GetIntegrationItemSettings().From), CLng(Me.GetIntegrationItemSettings().To), Me.GetIntegrationItemSettings().RangeTypeInt)

			For ll_retrievedCount = 1 To ds_invoices.RowCount

				Try
					' Counted before any call that can throw, so rows that fail are still included
					' in the total passed to OnSourceEndRetrieved.
					li_currentRow += 1
					Me.OnSourceRetrieved("Processing payment details..." & ll_retrievedCount)

					ls_invoiceNo = ds_invoices.GetItem(ll_retrievedCount, "invoiceno_int")

					' Tedious, but convert the invoice number to a key that can be compared when retrieving
					ls_invoiceNo = Right("00000000" & ls_invoiceNo, 8)

					If ls_previousInvoiceNo <> ls_invoiceNo Then
						' New invoice, new line number please!
						li_lineNo = 0
					Else
						li_lineNo = li_lineNo + 1
					End If

					ls_paidFlag = ds_invoices.GetItem(ll_retrievedCount, "inv_paidflag")

					If ls_paidFlag = "P" Then

						' Holds this row's paid date text. On rows not flagged P it is not
						' updated, so an error message can show the date from an earlier row.
						ls_prevPaidDate = Trim(ds_invoices.GetItem(ll_retrievedCount, "paiddate"))

						If ls_prevPaidDate <> "" AndAlso IsDate(ls_prevPaidDate) = True Then
							' A parsable date before 1901-01-01 falls back to the default Date, so
							' no paid date is written for it.
							If CDate(ls_prevPaidDate) >= ld_minimumPaidDate Then
								ldt_paidDate = CDate(ls_prevPaidDate)
							Else
								ldt_paidDate = CDate(Nothing)
							End If

						Else
							ldt_paidDate = CDate(Nothing)
						End If

					Else
						ldt_paidDate = CDate(Nothing)
					End If

					AddPaymentLine(li_currentRow, ls_invoiceNo, ls_paidFlag, ldt_paidDate, li_lineNo)

					ls_previousInvoiceNo = ls_invoiceNo

				Catch ex As Exception

					Dim lo_errorObject As ErrorObject = WeldaVan.UI.ErrorHandler.ExceptionManager.ProcessException(ex)

					' Adds the invoice and date being processed to the error details so the
					' failing row can be found.
					Dim ls_errorMessage As String = "InvoiceNo: " & ls_invoiceNo & ", PaidDate: " & ls_prevPaidDate

					lo_errorObject.ExceptionDetails.Add("Key Values", ls_errorMessage)

					Me.OnError(lo_errorObject)

				End Try

			Next

		Finally

			If ds_invoices IsNot Nothing Then
				ds_invoices.Dispose()
			End If

		End Try

		' Receives every row attempted, including rows that raised an error.
		Me.OnSourceEndRetrieved(li_currentRow)

	End Function

	''' <summary>
	''' Inserts one source row; the line number is stored as text. It always returns 1.
	''' </summary>
	Private Function AddPaymentLine(ByVal ai_currentRow As Integer, ByVal as_invoiceNo As String, ByVal as_paidFlag As String, ByVal ao_paidDate As Date, ByVal ai_lineNo As Integer) As Integer

		Dim li_addedRow As Integer

		' Insert a row into the source report.
		li_addedRow = Me.SourceReport.InsertRow()
		Me.SourceReport.SetItem(li_addedRow, "invoiceno", as_invoiceNo)
		Me.SourceReport.SetItem(li_addedRow, "inv_paidflag", as_paidFlag)

		Me.SourceReport.SetItem(li_addedRow, "inv_line", CStr(ai_lineNo))

		If as_paidFlag = "P" Then
			' A default Date here means the paid date was missing, invalid or too early, so the
			' column is left empty.
			If ao_paidDate <> io_nullDate Then
				Me.SourceReport.SetItem(li_addedRow, "inv_paiddate", CStr(ao_paidDate))
			End If

		End If


		Me.OnSourceRowRetrieved(ai_currentRow)
		Me.OnSourceRetrieved("Processing Row: " & ai_currentRow)

		Return 1

	End Function

End Class
