' Defines the Sage customer price list import item: paired source and target definitions from the
' shared library, catalogue priority checks off, and a from/to settings type supplied in place of
' the base one.
Imports WeldaVan.DataWindow

Public Class PricelistCustomerImportItem
	Inherits SageImportItem

	Public Sub New(ao_connectionModule As Database.ConnectionModule, app As App)
		MyBase.New(ao_connectionModule, app)
		PerformCataloguePriorityChecks = false
	End Sub

	Public Overrides Function GetNewSourceReport() As DataStore

		Return New DataStore("d_accimp_sage_pricelist_customer_source", SageImportItem.GetLibraryLocation(), GetSourceAppObject())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore

		Return New DataStore("d_accimp_sage_pricelist_customer_target", SageImportItem.GetLibraryLocation(), GetTargetAppObject())
	End Function

	Public Overrides Function GetTitle() As String
		Return "Price List (Customer)"
	End Function

	''' <summary>
	''' Each call creates a new FromToImportItemSettings bound to AppObject; this is the only
	''' settings type this item supplies.
	''' </summary>
	Protected Overrides Function GetNewIntegrationItemSettings() As WeldaVan.Integration.IntegrationItemSettings

		Return New WeldaVan.Import.FromToImportItemSettings(AppObject)
	End Function
End Class
