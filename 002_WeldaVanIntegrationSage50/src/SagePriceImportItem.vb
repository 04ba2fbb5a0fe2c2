' Imports Sage50 price rows into the zaccounts.sage50_price table. The source comes from a library
' DataStore definition. The target is an updatable report over that table, limited to the current
' operating company and ordered by price_id; both sides are declared already sorted.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow

Public Class SagePriceImportItem
	Inherits SageImportItem


	Public Sub New(ao_connectionModule As Database.ConnectionModule, app As App)
		MyBase.New(ao_connectionModule, app)
		' The three import flags are combined by adding their enum values, replacing whatever the
		' base constructor set.
		ImportProperties = Import.ImportProperties.TrimStrings  + ImportProperties.RTrimZeroes + ImportProperties.DeleteBlankRows
		PerformCataloguePriorityChecks = false

	End Sub

	Public Overrides Function GetTitle() As String
		return "Sage50 Price"
	End Function

	Public Overrides Function GetNewSourceReport() As DataStore
		Return new DataStore("d_accimp_sage_price_source", GetLibraryLocation(), GetSourceAppObject())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore
		' Single quotes in the company code are doubled before the code is embedded, so a code
		' AB'C becomes opco_code = 'AB''C'.
		Dim wc As WhereClause = new WhereClause("opco_code = '" & Replace(OperatingCompany, "'", "''") & "'" )
		return CType(GetTargetDataStoreFactory, DataWindow.DataStoreFactory).GetUpdateableReport("zaccounts.sage50_price", GetTargetColumns(), wc, nothing, "price_id asc")
	End Function

	''' <summary>
	''' Lists opco_code first, then the price columns, in the order the updatable report selects
	''' them.
	''' </summary>
	Private Function GetTargetColumns() as List(Of String)
		Dim ll_columns As List(Of String)
		ll_columns = new List(Of String)
		ll_columns.Add("opco_code")
		ll_columns.AddRange({"price_id", "type", "pricing_ref", "stock_code", "calc_value", "calc_method", "stored_price", "rounder_method", "rounder_direction",
                            "rounder_multiple_of", "rounder_adjustment", "record_create_date", "record_modify_date", "record_deleted"})
		Return ll_columns
	End Function

	''' <summary>
	''' Both sorted flags return True. The target's order comes from the price_id asc sort in
	''' GetNewTargetReport; the source is not resorted here.
	''' </summary>
	Protected Overrides ReadOnly Property SourceAlreadySorted As Boolean
		Get
			return true
		End Get
	End Property

	Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
		Get
			return true
		End Get
	End Property


End Class
