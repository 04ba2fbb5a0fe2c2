' Imports Sage50 price lists into zaccounts.sage50_price_list, matching rows on a synthetic
' customsort key rather than on table columns. The target computes customsort in SQL from hashes
' of the upper-cased type and pricing_ref. The source stamps the same kind of key onto its rows in
' Visual Basic before batching.
Imports WeldaVan
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class SagePriceListImportItem
	Inherits SageImportItem


	Public Sub New(ao_connectionModule As Database.ConnectionModule, app As App)
		MyBase.New(ao_connectionModule, app)
		ImportProperties = Import.ImportProperties.TrimStrings  + ImportProperties.RTrimZeroes + ImportProperties.DeleteBlankRows
		' Both sides are keyed only on customsort, so two rows whose type and pricing_ref differ
		' only in letter case collapse to the same key.
		SetSourcePrimaryKeys({"customsort"})
		SetTargetPrimaryKeys({"customsort"})
		PerformCataloguePriorityChecks = false

	End Sub

	Public Overrides Function GetTitle() As String
		return "Sage50 Price List"
	End Function

	Public Overrides Function GetNewSourceReport() As DataStore
		Return new DataStore("d_accimp_sage_price_list_source", GetLibraryLocation(), GetSourceAppObject())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore
		Dim wc As WhereClause = new WhereClause("opco_code = '" & Replace(OperatingCompany, "'", "''") & "'" )

		return CType(GetTargetDataStoreFactory, DataWindow.DataStoreFactory).GetUpdateableReport("zaccounts.sage50_price_list", GetTargetColumns(), wc, nothing, "customsort asc")
	End Function

	Private Function GetTargetColumns() as List(Of String)
		Dim ll_columns As List(Of String)
		ll_columns = new List(Of String)
		ll_columns.Add("opco_code")
		' The SQL side hashes the upper-cased type and pricing_ref separately, joins the two
		' hashes and hashes the result. Keys only line up if HashString yields the same text as
		' this database hash.
		ll_columns.Add("(hash(string(hash(upper(""type"")), hash(upper(pricing_ref))))) as customsort")
		ll_columns.AddRange({"type", "pricing_ref", "name", "currency", "has_static_prices", "record_create_date", "record_modify_date", "record_deleted"})
		Return ll_columns
	End Function

	''' <summary>
	''' Only the last row in SourceReport gets a key each time this runs. With no rows, nothing is
	''' stamped and the base batching still runs.
	''' </summary>
	Protected Overrides Sub ProcessSourceReportIntoBatches(ab_end As Boolean, ab_sorted As Boolean)
		Dim ll_rows As Integer, ls_hash As String
		ll_rows = SourceReport.RowCount
		If ll_rows > 0 Then
			' For example, type "a" and ref "x" become HashString(HashString("A") &
			' HashString("X")), mirroring the target expression.
			ls_hash = HashString(HashString(SourceReport.GetItem(ll_rows, "sage50_price_list_type").ToUpper) & HashString(SourceReport.GetItem(ll_rows, "sage50_price_list_pricing_ref").ToUpper))
			SourceReport.SetItem(ll_rows, "customsort", ls_hash)
		End IF
		MyBase.ProcessSourceReportIntoBatches(ab_end, ab_sorted)
	End Sub

	Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
		Get
			return true
		End Get
	End Property

End Class
