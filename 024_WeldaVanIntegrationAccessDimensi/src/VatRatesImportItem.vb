' Configures the VAT rate import from source and target report definitions in the Access library,
' with catalogue priority checks off. It does not override the integration settings, so those come
' from AccessImportItem.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Integration

Public Class VatRatesImportItem

	Inherits AccessImportItem

#Region "Constructor"

		Public Sub New(ByVal appObject As App, ByVal ao_connectionModule As ConnectionModule)

			MyBase.New(appObject, ao_connectionModule)

			'Dimensions CRM does not sort by VAT rates
			Me.PerformCataloguePriorityChecks = False

		End Sub

#End Region

#Region "Overridden Methods"

		Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
			Return New DataWindow.DataStore("d_accimp_dimensions_vatrate_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)
		End Function

		Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
			Return New DataWindow.DataStore("d_accimp_dimensions_vatrate_target", AccessFunctions.GetLibraryLocation(), Me.AppObject)
		End Function

		Public Overrides Function GetTitle() As String
			Return "VAT Rates"
		End Function

#End Region

	End Class
