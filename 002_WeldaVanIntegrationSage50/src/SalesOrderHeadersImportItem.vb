' Imports Sage sales order headers into the salesorder_header table. The target report is narrowed
' by operating company and, when the settings ask for a range, by numeric order number. A
' shadowing accessor exposes the settings as the transaction from/to type so the From, To and
' RangeType values can be read.
Imports WeldaVan.Integration
Imports WeldaVan.DataWindow

Public Class SalesOrderHeadersImportItem
	Inherits SageImportItem

	Public Sub New(ao_connectionModule As Database.ConnectionModule, app As App)
		MyBase.New(ao_connectionModule, app)
		PerformCataloguePriorityChecks = false
	End Sub

	Public Overrides Function GetNewSourceReport() As DataStore

		Return New DataStore("d_accimp_sage_salesorderheaders_source", SageImportItem.GetLibraryLocation(), GetSourceAppObject())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore
		Dim ls_rangeWhereClause As String, ls_whereClause As String

		' Keeps only all-digit order numbers (the LIKE pattern rejects any non-digit). The
		' From..To bound applies only when RangeType is 1. With RangeType 1, From 100 and To 200,
		' order "150" is kept, "250" is dropped and "A12" is always dropped; any other RangeType
		' keeps every numeric order.
		ls_rangeWhereClause = String.Format("opco = '{0}' and ordernumber NOT LIKE '%[^0-9]%' and ((CAST(ordernumber AS INTEGER) >= '{1}' and CAST(ordernumber AS INTEGER) <= '{2}') or {3} <> 1)", Replace(OperatingCompany, "'", "''"), GetIntegrationItemSettings().From, GetIntegrationItemSettings().To, CInt(GetIntegrationItemSettings().RangeType))
		ls_whereClause = ls_rangeWhereClause
		Return CType(GetSourceDataStoreFactory, DataWindow.DataStoreFactory).GetUpdateableReport("salesorder_header", new Database.WhereClause(ls_whereClause))
	End Function

	''' <summary>
	''' Neither side is declared sorted, since the target query sets no order.
	''' </summary>
	Protected Overrides ReadOnly Property SourceAlreadySorted As Boolean
		Get
			Return False
		End Get
	End Property

	Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
		Get
			Return False
		End Get
	End Property


	Public Overrides Function GetTitle() As String
		Return "Sales Order Headers"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As WeldaVan.Integration.IntegrationItemSettings

		Return New TransactionsFromToImportItemSettings(AppObject)
	End Function

	''' <summary>
	''' The CType holds only while the stored settings are the object GetNewIntegrationItemSettings
	''' creates; any other type would throw InvalidCastException. A call made through a
	''' SageImportItem reference reaches the base method instead, because it is Shadows rather than
	''' Overrides.
	''' </summary>
	Public Shadows Function GetIntegrationItemSettings() As TransactionsFromToImportItemSettings
		Return CType(MyBase.GetIntegrationItemSettings(), TransactionsFromToImportItemSettings)
	End Function

End Class
