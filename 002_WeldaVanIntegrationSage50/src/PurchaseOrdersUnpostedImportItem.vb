' Defines the unposted purchase invoice import item: paired source and target definitions from the
' shared library, catalogue priority checks off, and transaction from/to settings.
Imports WeldaVan.DataWindow

Public Class PurchaseOrdersUnpostedImportItem
	Inherits SageImportItem

	Public Sub New(ao_connectionModule As Database.ConnectionModule, app As App)
		MyBase.New(ao_connectionModule, app)
		PerformCataloguePriorityChecks = false
	End Sub

	Public Overrides Function GetNewSourceReport() As DataStore

		Return New DataStore("d_accimp_sage_purchaseinvoice_unposted_source", SageImportItem.GetLibraryLocation(), GetSourceAppObject())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore

		Return New DataStore("d_accimp_sage_purchaseinvoice_unposted_target", SageImportItem.GetLibraryLocation(), GetTargetAppObject())
	End Function

	Public Overrides Function GetTitle() As String
		Return "Complete Purchase Orders (Unposted)"
	End Function

	''' <summary>
	''' Each call creates a new TransactionsFromToImportItemSettings bound to AppObject, the only
	''' settings type this item supplies.
	''' </summary>
	Protected Overrides Function GetNewIntegrationItemSettings() As WeldaVan.Integration.IntegrationItemSettings

		Return New TransactionsFromToImportItemSettings(AppObject)
	End Function

End Class
