' Supplies the import item for PL Analysis, naming the DataStore definitions that the base
' AccessImportItem uses for its source and target reports, both loaded from the library location.
' The constructor turns off catalogue priority checks and keys target rows on "customsort".
Imports WeldaVan.DataWindow

Public Class PLAnalysisImportItem
	Inherits AccessImportItem

	Public Sub New(ByVal appObject As WeldaVan.App, ByVal ao_connectionModule As WeldaVan.Database.ConnectionModule)
		MyBase.New(appObject, ao_connectionModule)

		MyBase.PerformCataloguePriorityChecks = False
		MyBase.SetTargetPrimaryKeys(New String() {"customsort"})
	End Sub

	''' <summary>
	''' Returning True tells the base class the source rows already arrive in order.
	''' </summary>
	Protected Overrides ReadOnly Property SourceAlreadySorted() As Boolean
		Get
			Return True
		End Get
	End Property

	''' <summary>
	''' Returning True tells the base class the target rows already arrive in order.
	''' </summary>
	Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
		Get
			Return True
		End Get
	End Property

	Public Overrides Function GetNewSourceReport() As DataStore
		Return New DataStore("d_accimp_dimensions_pl_analysis_source", AccessFunctions.GetLibraryLocation(), AppObject)
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore
		Return New DataStore("d_accimp_dimensions_pl_analysis_target", AccessFunctions.GetLibraryLocation(), AppObject)
	End Function

	Public Overrides Function GetTitle() As String
		Return "PL Analysis"
	End Function

End Class
