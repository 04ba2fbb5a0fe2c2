' Price-list import that keeps the ancestor's default keys and import flags, and supplies its own
' source and target report definitions, title and from/to range settings.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class OperaPriceList
	Inherits OperaImportItem

	Public Sub New( appObject As WeldaVan.App )
		MyBase.New( appObject)
		
		' Catalogue priority checks are switched on for this item.
		MyBase.PerformCataloguePriorityChecks = True
	End Sub


	Public Overrides Function GetNewSourceReport() As DataStore
		Return New DataStore( "d_accimp_opera_pricelist_source", GetLibraryLocation())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore
		Return New DataStore( "d_accimp_opera_pricelist_target", GetLibraryLocation())
	End Function

	Public Overrides Function GetTitle() As String
		Return "Price List"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As WeldaVan.Integration.IntegrationItemSettings
		Return New FromToImportItemSettings(AppObject)
	End Function

End Class
