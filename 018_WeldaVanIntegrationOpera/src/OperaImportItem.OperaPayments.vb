' Configures the sales-payments import: source and target rows are matched on invoiceno, existing
' target rows are updated, and the run is incremental. Both reports are retrieved manually,
' catalogue priority checks are off, and the item uses from/to range settings.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class OperaPayments
	Inherits OperaImportItem

	Public Sub New( appObject As WeldaVan.App )
		MyBase.New( appObject )
		
		' Invoice number is the only match key, so two payments sharing an invoiceno map to the
		' same target key.
		MyBase.SetTargetPrimaryKeys( New String() {"invoiceno"} )
		MyBase.ImportProperties = ImportProperties.UpdateExistingRecords
		MyBase.ImportType = ImportType.Incremental
		
		MyBase.PerformCataloguePriorityChecks = False
	End Sub

    Protected Overrides ReadOnly Property SourceRetrievalMethod As RetrievalMethod
        Get
            Return RetrievalMethod.Manually
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetRetrievalMethod As RetrievalMethod
        Get
            Return RetrievalMethod.Manually
        End Get
    End Property

	Public Overrides Function GetNewSourceReport() As DataStore
		Return New DataStore( "d_accimp_opera_salespayments_source", GetLibraryLocation())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore
		Return New DataStore( "d_accimp_opera_salespayments_target", GetLibraryLocation())
	End Function

	Public Overrides Function GetTitle() As String
		Return "Sales Payments"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As WeldaVan.Integration.IntegrationItemSettings
		Return New FromToImportItemSettings(AppObject)
	End Function

End Class
