' Configures the VAT country import: it names the source and target report definitions loaded from
' the Access library location, turns off catalogue priority checks, and uses plain from/to import
' settings. No primary key is set here.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Integration

Public Class VatCountryImportItem

	Inherits AccessImportItem

#Region "Constructor"

	Public Sub New(ByVal appObject As App, ByVal ao_connectionModule As ConnectionModule)

		MyBase.New(appObject, ao_connectionModule)

		'Dimensions CRM does not sort by VAT
		Me.PerformCataloguePriorityChecks = False

	End Sub

#End Region

#Region "Overridden Methods"

	Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
		Return New DataWindow.DataStore("d_accimp_dimensions_vatcountry_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)
	End Function

	Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
		Return New DataWindow.DataStore("d_accimp_dimensions_vatcountry_target", AccessFunctions.GetLibraryLocation(), Me.AppObject)
	End Function

	Public Overrides Function GetTitle() As String
		Return "VAT Countries"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
		Return New FromToImportItemSettings(Me.AppObject)
	End Function

#End Region

End Class
