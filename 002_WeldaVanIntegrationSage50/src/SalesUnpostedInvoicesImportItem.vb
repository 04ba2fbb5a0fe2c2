' Defines the unposted sales invoice import item, which changes some source values before they are
' compared: the money columns are rounded to whole numbers, and the cost columns are emptied.
Imports WeldaVan.DataWindow

Public Class SalesUnpostedInvoicesImportItem
	Inherits SageImportItem

	Public Sub New(ao_connectionModule As Database.ConnectionModule, app As App)
		MyBase.New(ao_connectionModule, app)
		PerformCataloguePriorityChecks = false
	End Sub

	Public Overrides Function GetNewSourceReport() As DataStore

		Return New DataStore("d_accimp_sage_salesinvoice_unposted_source", SageImportItem.GetLibraryLocation(), GetSourceAppObject())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore

		Return New DataStore("d_accimp_sage_salesinvoice_unposted_target", SageImportItem.GetLibraryLocation(), GetTargetAppObject())
	End Function

	Public Overrides Function GetTitle() As String
		Return "Sales Invoices (Unposted)"
	End Function

	Protected Overrides Function GetSourceColumnValue(ai_sourceRow As Integer, as_column As String) As String
		Dim ls_value As String = MyBase.GetSourceColumnValue(ai_sourceRow, as_column)

		Select Case as_column
			' Money columns round to whole units away from zero, so 12.5 becomes 13, -12.5 becomes
			' -13 and 12.49 becomes 12. A non-numeric value becomes "0".
			Case "inv_price", "valuegross", "inv_linevalue", "basevalue", "basevaluegross"
				If IsNumeric(ls_value) Then
					ls_value = Math.Round(CDec(ls_value), 0, MidpointRounding.AwayFromZero)
				Else
					'unlikely, but still, if it's not numeric, then let it go through as a zero value
					ls_value = "0"
				End If
			' Cost columns always come back as Nothing, whatever the source held; every other
			' column is returned unchanged.
			Case "costprice", "costvalue"
				ls_value = Nothing
		End Select

		Return ls_value
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As WeldaVan.Integration.IntegrationItemSettings

		Return New TransactionsFromToImportItemSettings(AppObject)
	End Function

End Class
