''' <summary>
''' Supplies the "Sales Ledger Acc Specific" import item: the base AccessImportItem gets its source
''' and target DataStore definitions from the library location, with catalogue priority checks off
''' and target rows keyed on "customsort". Both sides are declared already sorted, and its settings
''' come from Import.FromToImportItemSettings instead of the base class's own.
''' </summary>
Public Class SalesLedgerSpecificImportItem
	Inherits AccessImportItem

	Public Sub New(ByVal appObject As WeldaVan.App, ByVal ao_connectionModule As WeldaVan.Database.ConnectionModule)
		MyBase.New(appObject, ao_connectionModule)

		MyBase.PerformCataloguePriorityChecks = False
		MyBase.SetTargetPrimaryKeys(New String() {"customsort"})
	End Sub

	Protected Overrides ReadOnly Property SourceAlreadySorted() As Boolean
		Get
			Return True
		End Get
	End Property

	Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
		Get
			Return True
		End Get
	End Property

	Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
		Return New DataWindow.DataStore("d_accimp_dimensions_salesledger_specific_source", AccessFunctions.GetLibraryLocation(), AppObject)
	End Function

	Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
		Return New DataWindow.DataStore("d_accimp_dimensions_salesledger_specific_target", AccessFunctions.GetLibraryLocation(), AppObject)
	End Function

	Public Overrides Function GetTitle() As String
		Return "Sales Ledger Acc Specific"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
		Return New Import.FromToImportItemSettings(AppObject)
	End Function

End Class
