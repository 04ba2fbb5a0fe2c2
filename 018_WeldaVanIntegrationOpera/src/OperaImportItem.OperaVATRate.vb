' Imports VAT rates with the ancestor's default keys, flags and settings, its own source and
' target report definitions and title, and catalogue priority checks switched off.
Imports WeldaVan.DataWindow

Public Class OperaVATRate
	Inherits OperaImportItem

    Public Sub New(appObject As WeldaVan.App)
        MyBase.New(appObject)

        MyBase.PerformCataloguePriorityChecks = False
	End Sub


	Public Overrides Function GetNewSourceReport() As DataStore
		Return New DataStore( "d_accimp_opera_vatrate_source", GetLibraryLocation())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore
		Return New DataStore( "d_accimp_opera_vatrate_target", GetLibraryLocation())
	End Function

	Public Overrides Function GetTitle() As String
		Return "VAT Rates"
	End Function

End Class
