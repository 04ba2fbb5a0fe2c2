Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Integration

''' <summary>
''' Imports stock per warehouse keyed on customsort. Both reports are taken as already sorted.
''' </summary>
Public Class StockLevelsImportItem

	Inherits AccessImportItem

#Region "Constructor"

	Public Sub New(ByVal appObject As App, ByVal ao_connectionModule As ConnectionModule)

		MyBase.New(appObject, ao_connectionModule)

		'Dimensions CRM does not sort by customsort
		'Item sorted by varsort, warehouse sorted by varsort also
		Me.ImportProperties = ImportProperties.UseNotes + ImportProperties.UseDateCreated + ImportProperties.UseDateModified
		'These are three keys for Dimensions CRM
		Me.SetTargetPrimaryKeys("customsort")

	End Sub

#End Region

#Region "Overridden Properties"

	'Access dimensions report is sorted by varsort and e/inv
	Protected Overrides ReadOnly Property SourceAlreadySorted As Boolean
		Get
			' Returning True claims the source order. A change to the report sort must be
			' matched here.
			Return True
		End Get
	End Property

	'Access dimensions report is sorted by varsort
	Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
		Get
			Return True
		End Get
	End Property

#End Region

#Region "Overridden Methods"

	Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
		' The consolidated warehouse setting picks the basic source report. Both variants feed
		' the one target report, so they need matching output columns.
		If AccessFunctions.UseConsolidatedWarehouse(Me.AppObject, Me.OperatingCompany) Then
			Return New DataWindow.DataStore("d_accimp_dimensions_stockbywarehouse_basic_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)
		Else
			Return New DataWindow.DataStore("d_accimp_dimensions_stockbywarehouse_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)
		End If
	End Function

	Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
		Return New DataWindow.DataStore("d_accimp_dimensions_stockbywarehouse_target", AccessFunctions.GetLibraryLocation(), Me.AppObject)
	End Function

	Public Overrides Function GetTitle() As String
		Return "Stock Levels"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
		Return New AccessFromToImportItemSettings(Me.AppObject)
	End Function

#End Region

End Class
