' Imports outstanding purchase orders. It uses the ancestor's default match keys and import flags,
' its own source and target report definitions, and from/to range settings. Catalogue priority
' checks are switched off.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class OperaPurchaseOrder
	Inherits OperaImportItem

	Public Sub New( appObject As WeldaVan.App)
        MyBase.New( appObject )

        MyBase.PerformCataloguePriorityChecks = False
	End Sub


	Public Overrides Function GetNewSourceReport() As DataStore
		Return New DataStore( "d_accimp_opera_purchaseorder_source", GetLibraryLocation())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore
		Return New DataStore( "d_accimp_opera_purchaseorder_target", GetLibraryLocation())
	End Function

	Public Overrides Function GetTitle() As String
		Return "P.O.'s (Outstanding)"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As WeldaVan.Integration.IntegrationItemSettings
		Return New FromToImportItemSettings(AppObject)
	End Function

End Class
