Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Integration


''' <summary>
''' Imports sales payments keyed on invoiceno. The import type is insert and update only, so
''' target rows missing from the source are never removed here.
''' </summary>
Public Class SalesPaymentsImportItem

	Inherits AccessImportItem

#Region "Constructor"

	Public Sub New(ByVal appObject As App, ByVal ao_connectionModule As ConnectionModule)

		MyBase.New(appObject, ao_connectionModule)

		'Dimensions CRM does not sort by invoice number
		Me.PerformCataloguePriorityChecks = False
		'Insert and update only are allowed for this entity
		Me.ImportType = ImportType.InsertUpdateOnly
		'Primary key
		Me.SetTargetPrimaryKeys("invoiceno")
		'We can move forward only, no need to update an already phased import, as data cannot be deleted to update
		Me.ImportProperties = ImportProperties.UseMigrationPhases

	End Sub

#End Region

#Region "Overridden Methods"

	Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
		Return New DataWindow.DataStore("d_accimp_dimensions_salespayments_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)
	End Function

	Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
		Return New DataWindow.DataStore("d_accimp_dimensions_salespayments_target", AccessFunctions.GetLibraryLocation(), Me.AppObject)
	End Function

	Public Overrides Function GetTitle() As String
		Return "Sales Payments"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
		' Passes False where SalesOrdersImportItem passes True to the same settings class.
		Return New TransactionsFromToImportItemSettings(Me.AppObject, False)
	End Function

#End Region

End Class
