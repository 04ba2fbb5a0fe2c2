' Expands Sage's VAT tax code table into one source row per tax code, country type and transaction
' type. LoadSource retrieves the codes into a temporary datastore on the source connection. For
' each code it writes twelve rows: four country types (H, U, N, R) times three transaction types
' (P, S, U), each copying the code's description, rate1 and rate1date. The datastore is disposed
' in Finally, and the update flags on SourceReport are cleared afterwards.
Imports WeldaVan.DataWindow

Imports WeldaVan.DataWindow.DataStore
Public Class VatRatesImportItem

	Inherits SageImportItem

	Public Sub New(ao_connectionModule As WeldaVan.Database.ConnectionModule, app As WeldaVan.App)
		MyBase.New(ao_connectionModule, app)
		Me.PerformCataloguePriorityChecks = False
	End Sub

	Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
		' Source and target share a layout, so the expanded rows line up with the target columns.
		Return New DataStore("d_accimp_sage_vatrate_target", SageImportItem.GetLibraryLocation(), Me.GetSourceAppObject())
	End Function

	Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
		Return New DataStore("d_accimp_sage_vatrate_target", SageImportItem.GetLibraryLocation(), Me.GetTargetAppObject())
	End Function

	Public Overrides Function GetTitle() As String
		Return "VAT Rates"
	End Function

	Public Overrides Function LoadSource() As Long

		Dim ll_rows As Long
		Dim li_insertedRow As Integer

		' Get a datastore to represent the Sage data.
		'
		Dim lds_rates As DataStore

		lds_rates = New DataStore("d_accimp_sage_vatrate_source", SageImportItem.GetLibraryLocation(), Me.AppObject)
		Try
		lds_rates.SetTransaction(Me.GetSourceConnection(True).GetTransactionObject())
		lds_rates.FixedTransaction = True
		ll_rows = lds_rates.Retrieve()


		Dim li_taxcodeCount As Integer
		Dim li_taxratesCount As Integer
		Dim li_countrytypesCount As Integer


		Dim ll_taxcodes As Integer = lds_rates.RowCount

		' For example, 5 tax codes produce 5 × 4 × 3 = 60 rows in SourceReport.
		For li_taxcodeCount = 1 To ll_taxcodes

			' Loop through country types
			For li_countrytypesCount = 1 To 4

				' The fourth countrytype is ignored within PowerBuilder.
				For li_taxratesCount = 1 To 3

					li_insertedRow = Me.SourceReport.InsertRow()

					Me.SourceReport.SetItem(li_insertedRow, "taxcode", lds_rates.GetItem(li_taxcodeCount, "taxcode"))
					Me.SourceReport.SetItem(li_insertedRow, "description", lds_rates.GetItem(li_taxcodeCount, "description"))
					' Only rate1 and its date are copied, so all twelve rows of one code carry the
					' same rate.
					Me.SourceReport.SetItem(li_insertedRow, "rate1", lds_rates.GetItem(li_taxcodeCount, "rate1"))
					Me.SourceReport.SetItem(li_insertedRow, "rate1date", lds_rates.GetItem(li_taxcodeCount, "rate1date"))

					' The outer counter picks the country type letter, 1 to 4 mapping to H, U, N,
					' R.
					Select Case li_countrytypesCount
						Case 1
							Me.SourceReport.SetItem(li_insertedRow, "countrytype", "H")
						Case 2
							Me.SourceReport.SetItem(li_insertedRow, "countrytype", "U")
						Case 3
							Me.SourceReport.SetItem(li_insertedRow, "countrytype", "N")
						Case 4
							Me.SourceReport.SetItem(li_insertedRow, "countrytype", "R")

					End Select

					' The inner counter picks the transaction type, 1 to 3 mapping to P, S, U.
					Select Case li_taxratesCount
						Case 1
							Me.SourceReport.SetItem(li_insertedRow, "transactiontype", "P")
						Case 2
							Me.SourceReport.SetItem(li_insertedRow, "transactiontype", "S")
						Case 3
							Me.SourceReport.SetItem(li_insertedRow, "transactiontype", "U")
					End Select

				Next

			Next

		Next

		Finally
			' Disposal runs even if the retrieve throws; in that case the reset below is skipped.
			lds_rates.Dispose()
		End Try

		' Reached only when the loop completes, so the inserted rows are not left flagged as new.
		Me.SourceReport.ResetUpdateStatus()

	End Function


End Class
