' Imports stock levels by warehouse from Sage, using separate source and target report layouts and
' From/To settings. LoadSource adds nothing to the base class, so source rows come from
' SageImportItem's own retrieval into the source layout.
Imports WeldaVan.DataWindow

Public Class StockLevelsImportItem

	Inherits SageImportItem

	Public Sub New(ByVal ao_connectionModule As WeldaVan.Database.ConnectionModule, ByVal app As WeldaVan.App)
		MyBase.New(ao_connectionModule, app)
		' Catalogue priority checks are turned off, as in the other Sage items here.
		Me.PerformCataloguePriorityChecks = False
	End Sub

	Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
		Return New DataStore("d_accimp_sage_stockbywarehouse_source", SageImportItem.GetLibraryLocation(), Me.GetSourceAppObject())

	End Function

	Public Overrides Function LoadSource() As Long

		Return MyBase.LoadSource()
	End Function

	Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
		Return New DataStore("d_accimp_sage_stockbywarehouse_target", SageImportItem.GetLibraryLocation(), Me.GetTargetAppObject())

	End Function

	Public Overrides Function GetTitle() As String
		Return "Stock Levels"

	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
		Return New WeldaVan.Import.FromToImportItemSettings(Me.AppObject)

	End Function

End Class
