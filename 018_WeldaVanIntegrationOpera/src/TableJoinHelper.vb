' Resolves a quote number to the report for one related table by walking a fixed chain of joins
' that starts at the quote header. Evaluate picks the chain from the target table name. Each chain
' is a list of TableJoinHelper steps built by the JoinTo functions. EvaluatePath then retrieves
' each step's report in order, feeding row 1 of the previous report into the next step's key.
' Every step owns its own report cache and lazily created DataStoreFactory, and Evaluate disposes
' every step while still returning the last step's report.
Imports WeldaVan.DataWindow
Imports WeldaVan.Integration
Imports WeldaVan.Import

Public Class TableJoinHelper
	Inherits BaseObject

	''' <summary>
	''' Keyed by table name only, so a later GetReport for the same table returns the first report
	''' even when as_pk differs.
	''' </summary>
	Private _reportCache As New Dictionary(Of String, DataStore)
	Private _dataStoreFactory As WeldaVan.Import.DataStoreFactory

	''' <summary>
	''' Set only by the private constructor: Table and JoinColumn choose the report, and exactly one
	''' of JoinOnValue (a literal key) or JoinOnLookup (a column of the previous step's report) is
	''' filled.
	''' </summary>
	Private Property JoinColumn As String
	Private Property JoinOnValue As String
	Private Property JoinOnLookup As String
	Private Property Table As String

	''' <summary>
	''' Read several times per step; the cache in GetReport makes each read return the same
	''' DataStore, so a Retrieve done through it is visible when the next step reads it.
	''' </summary>
	Private ReadOnly Property Report As DataStore
		Get
			Return GetReport(Table, JoinColumn)
		End Get
	End Property

	''' <summary>
	''' Think of any of the new(as_table...) calls as being the table and column that the FROM table joins to, for example
	''' (TableJoinHelper = company) as_table = division and as_column = divno
	''' </summary>
	Sub New(appObject As WeldaVan.App)
		MyBase.New(appObject)
	End Sub

	Private Sub New(appObject As WeldaVan.App, as_table As String, as_column As String, as_value As String, Optional ab_isLookup As Boolean = True)
		MyBase.New(appObject)
		Table = as_table
		JoinColumn = as_column
		If ab_isLookup Then
			JoinOnLookup = as_value
		Else
			JoinOnValue = as_value
		End If
	End Sub

	Private Function GetDataStoreFactory() As WeldaVan.Import.DataStoreFactory
		If _dataStoreFactory Is Nothing Then _dataStoreFactory = New WeldaVan.Import.DataStoreFactory(AppObject)
		Return _dataStoreFactory
	End Function

	Public Function GetReport(as_table As String, as_pk As String) As DataStore
		If _reportCache.ContainsKey(as_table) Then Return _reportCache(as_table)

		' Builds an updateable report on as_table filtered by one numeric argument, e.g. as_pk
		' "divno" gives the where clause "divno = :arg".
		Dim lr_report As DataStore = GetDataStoreFactory.GetUpdateableReport(as_table, New Database.WhereClause(as_pk & " = :arg"), {New KeyValuePair(Of String, String)("arg", "number")}.ToList())
		_reportCache.Add(as_table, lr_report)

		Return lr_report
	End Function

	Private Function Create(as_table As String, as_column As String, as_value As String, Optional ab_isLookup As Boolean = True) As IEnumerable(Of TableJoinHelper)
		Return {New TableJoinHelper(AppObject, as_table, as_column, as_value, ab_isLookup)}
	End Function

	''' <summary>
	''' Root of every chain: a single step keyed by the literal quote number, converted to text.
	''' </summary>
	Private Function JoinToQuote(ai_quoteno As Integer, Optional as_table As String = "quotehdr") As IEnumerable(Of TableJoinHelper)
		Return Create(as_table, "quoteno", ai_quoteno, False)
	End Function

	Private Function JoinToContact(ai_quoteno As Integer, Optional as_table As String = "contact") As IEnumerable(Of TableJoinHelper)
		' Each chain appends one step; "quotehdr_contno" is read from row 1 of the quote header
		' report and supplies contact.contno.
		Return JoinToQuote(ai_quoteno).Concat(Create(as_table, "contno", "quotehdr_contno"))
	End Function

	Private Function JoinToDivision(ai_quoteno As Integer, Optional as_table As String = "division") As IEnumerable(Of TableJoinHelper)
		Return JoinToContact(ai_quoteno).Concat(Create(as_table, "divno", "contact_divno"))
	End Function

	Private Function JoinToCompany(ai_quoteno As Integer, Optional as_table As String = "company") As IEnumerable(Of TableJoinHelper)
		Return JoinToDivision(ai_quoteno).Concat(Create(as_table, "compno", "division_compno"))
	End Function

	Private Function JoinToLead(ai_quoteno As Integer, Optional as_table As String = "lead") As IEnumerable(Of TableJoinHelper)
		Return JoinToQuote(ai_quoteno).Concat(Create(as_table, "leadno", "quotehdr_leadno"))
	End Function

	Private Function JoinToQuoteLne(ai_quoteno As Integer, Optional as_table As String = "quotelne") As IEnumerable(Of TableJoinHelper)
		Return JoinToQuote(ai_quoteno).Concat(Create(as_table, "quoteno", "quotehdr_quoteno"))
	End Function

	Private Function EvaluatePath(as_opco As String, ao_path As IEnumerable(Of TableJoinHelper)) As DataStore
		Dim lo_join_prev As TableJoinHelper = Nothing

		For Each lo_join As TableJoinHelper In ao_path
			' A literal value wins; otherwise the key comes from row 1 of the previous step's
			' report, so only the first retrieved row drives the next join.
			Dim ls_lookup_value As String = If(lo_join.JoinOnValue, lo_join_prev.Report.GetItem(1, lo_join.JoinOnLookup))
			Dim args = GetDataStoreFactory.GetRetrievalArgumentsDefinition(lo_join.Report)

			' Reports whose retrieval arguments include "opco" take the operating company first,
			' then the key.
			If args.Any(Function(arg) arg.Key = "opco") Then
				lo_join.Report.Retrieve(as_opco, ls_lookup_value)
			Else
				lo_join.Report.Retrieve(ls_lookup_value)
			End If

			lo_join_prev = lo_join
		Next

		' The last step's report is the result; earlier steps only supply keys.
		Return lo_join_prev.Report
	End Function

	Public Function Evaluate(as_opco As String, as_toTable As String, ai_quoteNo As Integer) As DataStore
		Dim path As IEnumerable(Of TableJoinHelper)
		' An "_xtra" name replaces only the final step's table, e.g. "division_xtra" for quote 42
		' retrieves quotehdr by 42, contact by quotehdr_contno, then division_xtra by
		' contact_divno.
		Select Case as_toTable
			Case "company", "company_xtra"
				path = JoinToCompany(ai_quoteNo, as_toTable)
			Case "division", "division_xtra"
				path = JoinToDivision(ai_quoteNo, as_toTable)
			Case "contact", "contact_xtra"
				path = JoinToContact(ai_quoteNo, as_toTable)
			Case "lead", "lead_xtra"
				path = JoinToLead(ai_quoteNo, as_toTable)
			Case "quotehdr", "quote_xtra"
				path = JoinToQuote(ai_quoteNo, as_toTable)
			Case "quotelne", "quoteline_xtra"
				path = JoinToQuoteLne(ai_quoteNo, as_toTable)
			Case Else
				Throw New ApplicationException("Unsupported table " & as_toTable)
		End Select

		Dim lo_steps As List(Of TableJoinHelper) = path.ToList()
		Try
			Return EvaluatePath(as_opco, lo_steps)
		Finally
			' The returned report outlives its step: a step's Dispose leaves its reports open.
			For Each lo_step As TableJoinHelper In lo_steps
				lo_step.Dispose()
			Next
		End Try
	End Function

	Protected Overrides Function GetNewInternalObject() As Object
		Return Nothing
	End Function

	Protected Overrides Sub Dispose(disposing As Boolean)
		MyBase.Dispose(disposing)

		If disposing Then
			If _dataStoreFactory IsNot Nothing Then
				_dataStoreFactory.Dispose()
				_dataStoreFactory = Nothing
			End If
		End If
	End Sub
End Class
