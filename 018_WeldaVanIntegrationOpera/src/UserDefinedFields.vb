' Imports user-defined field values from the accounting database into a CRM table and its "_xtra"
' companion, with one import item per ledger or product table. OperaUDFImportItem does the work:
' Start loads the schedule's column mappings, LoadData runs a preparatory SQL statement, and the
' source and target reports are built from those mappings. Each source column is aliased to the
' name of its target column. Subclasses supply only table, key and operating-company column names,
' the connection module and the source SQL. FieldMapping turns one mapping row into SQL column
' expressions, and SqlArgument renders range arguments as SQL literals.
Imports WeldaVan.DataWindow
Imports WeldaVan.Database
Imports WeldaVan.Integration
Imports WeldaVan.Import

Public MustInherit Class OperaUDFImportItem
	Inherits OperaImportItem

	''' <summary>
	''' Set by Start; FieldMappings reads it, so Start must run before any report is built.
	''' </summary>
	Private _mappingReport As WeldaVan.DataWindow.DataStore
	Private _fieldMappings As FieldMapping()

	Protected MustOverride ReadOnly Property TableName As String
	Protected MustOverride ReadOnly Property OpCoColumnName As String
	Protected MustOverride ReadOnly Property CrmPrimaryKeyColumn As String
	Protected MustOverride ReadOnly Property AccPrimaryKeyColumn As String
	Protected MustOverride ReadOnly Property SourceReportSql As String
	Protected MustOverride ReadOnly Property ConnectionModule As ConnectionModule

	''' <summary>
	''' The MustOverride properties are read here, during construction, so overrides return
	''' constants that need no instance state. Source and target keys get the same name, e.g.
	''' "sledger_sledgerid", which is the alias both report builders give the key column.
	''' </summary>
	Public Sub New(appObject As WeldaVan.App)
		MyBase.New(appObject)
		PerformCataloguePriorityChecks = False
		MyBase.ConnectionModule = ConnectionModule
		Call SetTargetPrimaryKeys({TableName & "_" & CrmPrimaryKeyColumn})
		Call SetSourcePrimaryKeys({TableName & "_" & CrmPrimaryKeyColumn})
		ImportProperties = ImportProperties.Tables
	End Sub

	Protected ReadOnly Property FieldMappings As FieldMapping()
		Get
			' Built once per Start from the mapping report: row i (1-based) becomes element i-1,
			' so zero rows give an empty array rather than Nothing.
			If _fieldMappings Is Nothing Then
				_mappingReport.Retrieve()
				ReDim _fieldMappings(_mappingReport.RowCount - 1)
				For i As Integer = 1 To _mappingReport.RowCount
					_fieldMappings(i - 1) = New FieldMapping(_mappingReport.GetItem(i, "crmtablename"), _mappingReport.GetItem(i, "crmcolumnname"), _mappingReport.GetItem(i, "acctablename"), _mappingReport.GetItem(i, "acccolumnname")) With {
						.AliasAccFieldAsCrmName = True
						}
				Next
			End If
			Return _fieldMappings
		End Get
	End Property

	Public Overrides Sub Start()
		Try
			' Clearing the cache forces FieldMappings to re-read the newly generated mapping
			' report on this run.
			_fieldMappings = Nothing
			' The mapping SQL is filled by text replacement of the schedule item id, the table
			' name and its "_xtra" name.
			_mappingReport = getDataStoreFactory().GenerateDataStoreBySql(My.Resources.GetScheduleUDFMappingsSQL.Replace("{SCHEDULEID}", ScheduleItem.ScheduleItemID).Replace("{TABLE}", TableName).Replace("{XTRA_TABLE}", TableName + "_xtra"))
			If FieldMappings.Length = 0 Then
				Throw New Exception("No " & GetTitle() & " mappings set up")
			End If
			Call MyBase.Start()
		Catch ex As Exception
			OnError(ex)
			Throw New Exception("Aborting import")
		End Try
	End Sub

	Protected Overrides ReadOnly Property LoadDataAsynchronously As Boolean
		Get
			Return False
		End Get
	End Property

	''' <summary>
	''' A failure here is logged and flagged with SetErrorLoading, but the base load still runs
	''' afterwards.
	''' </summary>
	Protected Overrides Function LoadData() As Long
		Try
			Dim sql As String = My.Resources.SQL_USERDEFINEDFIELDS
			' Tokens are replaced as plain text with the subclass's names and the operating
			' company.
			sql = sql.Replace("[TABLE_NAME]", TableName)
			sql = sql.Replace("[OPCO_FIELD]", OpCoColumnName)
			sql = sql.Replace("[PK_FIELD]", CrmPrimaryKeyColumn)
			sql = sql.Replace("[OPCO_VALUE]", OperatingCompany)
			AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(sql)
		Catch ex As Exception
			OnError(ex)
			SetErrorLoading()
		End Try

		Return MyBase.LoadData()
	End Function

	Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
		' For sales ledger with one mapping from t.c to sledger_xtra.udf1 this gives "SELECT
		' (upper(sn_account)) as sledger_sledgerid, ( t.c) AS sledger_xtra_udf1 " followed by the
		' SQL_UDF_SLEDGER text.
		Dim baseSql As String = "SELECT (" & AccPrimaryKeyColumn & ") as " + TableName + "_" + CrmPrimaryKeyColumn + ", " & String.Join(", ", GetSourceReportColumns()) & " " & SourceReportSql
		Return GenerateOperaReport(baseSql, True)
	End Function

	Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
		Return GetNewReport(True, True)
	End Function

	Protected Function GetTargetReportColumns() As String()
		' Quoted CRM expressions, e.g. "sledger_xtra"."udf1".
		Return FieldMappings.Select(Function(x) CStr(x.CrmSqlField)).ToArray()
	End Function

	Protected Function GetSourceReportColumns() As String()
		' Accounting expressions aliased to <crmtable>_<crmcolumn>, because FieldMappings sets
		' AliasAccFieldAsCrmName on every mapping.
		Return FieldMappings.Select(Function(x) CStr(x.AccSqlField)).ToArray()
	End Function

	Protected Overridable Function GetNewReport(ab_includeOpco As Boolean, ab_updateable As Boolean) As DataWindow.DataStore
		Dim re_and_xtra As DataWindow.DataStore

		Dim sql As WhereClause = New Database.WhereClause(OpCoColumnName, CriteriaMatchType.IsEqualTo, "'" & OperatingCompany & "'")
		Dim baseSql As String = "SELECT "
		If (ab_includeOpco) Then
			baseSql += TableName & "." & OpCoColumnName + ", "
			baseSql += TableName & "_xtra" & "." & OpCoColumnName + ", "
		End If
		' Upper-casing the CRM key and aliasing it to <table>_<key> gives it the same name as the
		' source report's key column.
		baseSql += "upper(" & TableName & "." & CrmPrimaryKeyColumn + ") as " + TableName + "_" + CrmPrimaryKeyColumn + ", "
		baseSql += TableName & "_xtra" & "." & CrmPrimaryKeyColumn + ", "
		baseSql += String.Join(",", GetTargetReportColumns())
		' Inner join, so a base row without a matching "_xtra" row for the same key and operating
		' company is not returned.
		baseSql += " FROM dba." & TableName & " JOIN dba." & TableName & "_xtra ON "
		baseSql += TableName & "." & CrmPrimaryKeyColumn & " = " & TableName & "_xtra." & CrmPrimaryKeyColumn & " AND "
		baseSql += TableName & "." & OpCoColumnName & " = " & TableName & "_xtra" & "." & OpCoColumnName & " AND "
		' Rows are limited to OperatingCompany, with single quotes doubled inside the literal; a
		' Nothing company becomes an empty string.
		baseSql += TableName & "." & OpCoColumnName & "= '" & If(OperatingCompany, "").Replace("'", "''") & "'"

		re_and_xtra = getDataStoreFactory().GenerateDataStoreBySql(baseSql)

		If ab_updateable Then
			' Each table is updated separately, keyed on its own key and operating-company columns
			' named <table>_<column>, e.g. "sledger_xtra_sledgerid".
			re_and_xtra.Table.PerformMultiTableUpdates = True
			re_and_xtra.Table.MultiTableUpdateService.AddToUpdate(TableName, {TableName & "_" & CrmPrimaryKeyColumn, TableName & "_" & OpCoColumnName})
			re_and_xtra.Table.MultiTableUpdateService.AddToUpdate(TableName & "_xtra", {TableName & "_xtra_" & CrmPrimaryKeyColumn, TableName & "_xtra_" & OpCoColumnName})
		End If

		Return re_and_xtra
	End Function
End Class

Public Class FieldMapping
	Private Function UnwrapQuotes(as_field As String) As String
		' Removes all leading and trailing double quotes, so a name stored quoted or unquoted ends
		' up the same.
		Return as_field.TrimStart(""""c).TrimEnd(""""c)
	End Function
	Private Function WrapQuotes(as_field As String) As String
		' Trims the name, then adds double quotes unless it already starts with one.
		as_field = as_field.Trim()
		If Not as_field.StartsWith("""") AndAlso Not as_field.StartsWith("""") Then
			as_field = """" & as_field & """"
		End If
		Return as_field
	End Function

	Public Sub New(as_crmTableName As String, as_crmColumnName As String, as_accTableName As String, as_accColumnName As String)
		CrmTableName = UnwrapQuotes(as_crmTableName)
		CrmColumnName = UnwrapQuotes(as_crmColumnName)
		AccTableName = UnwrapQuotes(as_accTableName)
		AccColumnName = UnwrapQuotes(as_accColumnName)
	End Sub

	Public Property CrmTableName As String
	Public Property CrmColumnName As String
	Public Property AccTableName As String
	Public Property AccColumnName As String
	Public Property AccTableOwner As String
	Public Property CrmTableOwner As String
	Public ReadOnly Property CrmSqlField
		Get
			' Every part is quoted and the owner prefix appears only when set, e.g.
			' "dba"."sledger_xtra"."udf1" or "sledger_xtra"."udf1".
			Return If(Not String.IsNullOrEmpty(CrmTableOwner), WrapQuotes(CrmTableOwner) & ".", "") & WrapQuotes(CrmTableName) & "." & WrapQuotes(CrmColumnName)
		End Get
	End Property
	Public ReadOnly Property AccSqlField
		Get
			' (CUSTACC.CTTEXT4) AS CONCATENATE(AN.TABLENAME,AN.COLUMNNAME)
			Dim ls_sqlField = If(Not String.IsNullOrEmpty(AccTableOwner), AccTableOwner + ".", "") & AccTableName & "." & AccColumnName

			If AliasAccFieldAsCrmName Then
				' Gives e.g. "( t.c) AS sledger_xtra_udf1", so the source column carries the CRM
				' report field name.
				ls_sqlField = "( " & ls_sqlField & ") AS " & CrmReportField
			End If

			Return ls_sqlField
		End Get
	End Property
	Public ReadOnly Property CrmReportField
		Get
			Return CrmTableName & "_" & CrmColumnName
		End Get
	End Property
	Public Property AliasAccFieldAsCrmName As Boolean = True
End Class

Public Class ProductItemUDFImportItem
	Inherits OperaUDFImportItem

	Public Sub New(appObject As WeldaVan.App)
		MyBase.New(appObject)
	End Sub

	''' <summary>
	''' Product items key on prodref in CRM and on cn_ref in the accounting source; the source key
	''' is not upper-cased.
	''' </summary>
	Protected Overrides ReadOnly Property TableName As String
		Get
			Return "proditem"
		End Get
	End Property

	Protected Overrides ReadOnly Property OpCoColumnName As String
		Get
			Return "opco_code"
		End Get
	End Property

	Protected Overrides ReadOnly Property CrmPrimaryKeyColumn As String
		Get
			Return "prodref"
		End Get
	End Property

	Protected Overrides ReadOnly Property AccPrimaryKeyColumn As String
		Get
			Return "cn_ref"
		End Get
	End Property

	Protected Overrides ReadOnly Property ConnectionModule As Database.ConnectionModule
		Get
			Return Database.ConnectionModule.Prodical
		End Get
	End Property

	''' <summary>
	''' Range bounds are passed as quoted strings and rangetype as an unquoted number, following
	''' SqlArgument.SqlValue.
	''' </summary>
	Protected Overrides ReadOnly Property DataTableArgs As System.Collections.Generic.List(Of SqlArgument)
		Get
			Return New List(Of SqlArgument) From {
				New SqlArgument("from", GetImportItemSettings.From, GetType(String)),
				New SqlArgument("to", GetImportItemSettings.To, GetType(String)),
				New SqlArgument("rangetype", GetImportItemSettings.RangeTypeString, GetType(Integer))
			}
		End Get
	End Property

	Protected Overrides ReadOnly Property SourceReportSql As String
		Get
			Return My.Resources.SQL_UDF_PRODITEM
		End Get
	End Property

	Public Overrides Function GetTitle() As String
		Return "Product UDF"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
		Return New FromToImportItemSettings(AppObject)
	End Function

	''' <summary>
	''' Casts the base settings to the type this class creates in GetNewIntegrationItemSettings.
	''' </summary>
	Public Function GetImportItemSettings() As FromToImportItemSettings
		Return DirectCast(MyBase.GetImportItemSettings(), FromToImportItemSettings)
	End Function
End Class

Public Class PurchaseLedgerUDFImportItem
	Inherits OperaUDFImportItem

	Public Sub New(appObject As WeldaVan.App)
		MyBase.New(appObject)
	End Sub

	''' <summary>
	''' Purchase ledger keeps the base DataTableArgs and settings; only the names, connection module
	''' and source SQL differ.
	''' </summary>
	Protected Overrides ReadOnly Property TableName As String
		Get
			Return "pledger"
		End Get
	End Property

	Protected Overrides ReadOnly Property OpCoColumnName As String
		Get
			Return "opco"
		End Get
	End Property

	Protected Overrides ReadOnly Property CrmPrimaryKeyColumn As String
		Get
			Return "pledgerid"
		End Get
	End Property

	Protected Overrides ReadOnly Property AccPrimaryKeyColumn As String
		Get
			Return "pn_account"
		End Get
	End Property

	Protected Overrides ReadOnly Property ConnectionModule As Database.ConnectionModule
		Get
			Return Database.ConnectionModule.PurchaseLedger
		End Get
	End Property

	Protected Overrides ReadOnly Property SourceReportSql As String
		Get
			Return My.Resources.SQL_UDF_PLEDGER
		End Get
	End Property

	Public Overrides Function GetTitle() As String
		Return "Purchase Ledger UDF"
	End Function
End Class

Public Class SalesLedgerUDFImportItem
	Inherits OperaUDFImportItem

	Public Sub New(appObject As WeldaVan.App)
		MyBase.New(appObject)
	End Sub

	Protected Overrides ReadOnly Property TableName As String
		Get
			Return "sledger"
		End Get
	End Property

	Protected Overrides ReadOnly Property OpCoColumnName As String
		Get
			Return "opco"
		End Get
	End Property

	Protected Overrides ReadOnly Property CrmPrimaryKeyColumn As String
		Get
			Return "sledgerid"
		End Get
	End Property

	Protected Overrides ReadOnly Property AccPrimaryKeyColumn As String
		Get
			' Upper-casing the account on the source side pairs with the upper() applied to the
			' CRM key in GetNewReport.
			Return "upper(sn_account)"
		End Get
	End Property

	Protected Overrides ReadOnly Property ConnectionModule As Database.ConnectionModule
		Get
			Return Database.ConnectionModule.SalesLedger
		End Get
	End Property

	Protected Overrides ReadOnly Property DataTableArgs As System.Collections.Generic.List(Of SqlArgument)
		Get
			Return New List(Of SqlArgument) From {
				New SqlArgument("from", GetImportItemSettings.From, GetType(String)),
				New SqlArgument("to", GetImportItemSettings.To, GetType(String)),
				New SqlArgument("rangetype", GetImportItemSettings.RangeTypeString, GetType(Integer))
			}
		End Get
	End Property

	Protected Overrides ReadOnly Property SourceReportSql As String
		Get
			Return My.Resources.SQL_UDF_SLEDGER
		End Get
	End Property

	Public Overrides Function GetTitle() As String
		Return "Sales Ledger UDF"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
		Return New FromToImportItemSettings(AppObject)
	End Function

	Public Function GetImportItemSettings() As FromToImportItemSettings
		Return DirectCast(MyBase.GetImportItemSettings(), FromToImportItemSettings)
	End Function
End Class

Public Class SqlArgument
	Public Property Name As String
	Public Property Type() As System.Type
	Public Property Value As String

	Public ReadOnly Property SqlValue As String
		Get
			' Nothing becomes the SQL keyword null, strings are wrapped in single quotes, and
			' other types are emitted raw, e.g. ("from","A100",String) gives 'A100' and
			' ("rangetype","2",Integer) gives 2.
			If Value Is Nothing Then Return "null"
			Return If(Type Is GetType(String), "'" & Value & "'", Value).ToString
		End Get
	End Property

	Public Sub New(as_name As String, as_value As String, ao_type As System.Type)
		' Values containing a single quote or semicolon are refused up front, since SqlValue
		' quotes strings without escaping.
		If as_value IsNot Nothing AndAlso (as_value.Contains("'") OrElse as_value.Contains(";")) Then
			Throw New FormatException("Invalid characters detected in SQL")
		End If
		Name = as_name
		Value = as_value
		Type = ao_type
	End Sub
End Class
