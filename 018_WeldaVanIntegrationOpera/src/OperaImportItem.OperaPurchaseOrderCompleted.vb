' Builds the import item for completed purchase orders. The constructor turns off catalogue
' priority checks and limits import properties. The item then supplies new source and target
' DataStores built from named report objects at the library location, a display title, and a
' from/to settings object.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

''' <summary>
''' Completed purchase orders. Only CreateNewRecords is set, so neither updating existing records
''' nor linking is requested.
''' </summary>
Public Class OperaPurchaseOrderCompleted
	Inherits OperaImportItem

	Public Sub New( appObject As WeldaVan.App)
        MyBase.New( appObject )

        ' This is set after MyBase.New, so it overrides whatever default the base constructor
        ' gives.
        MyBase.PerformCataloguePriorityChecks = False
		' Plain assignment rather than Or, so any flags the base constructor set are replaced by
		' this single flag.
		MyBase.ImportProperties = ImportProperties.CreateNewRecords
	End Sub


	Public Overrides Function GetNewSourceReport() As DataStore
		' Each call returns a fresh DataStore.
		Return New DataStore( "d_accimp_opera_purchaseorder_comp_source", GetLibraryLocation())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore
		Return New DataStore( "d_accimp_opera_purchaseorder_comp_target", GetLibraryLocation())
	End Function

	Public Overrides Function GetTitle() As String
		Return "P.O.'s (Completed)"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As WeldaVan.Integration.IntegrationItemSettings
		' Returns from/to settings instead of the base default, built from the inherited
		' AppObject.
		Return New FromToImportItemSettings(AppObject)
	End Function

End Class
