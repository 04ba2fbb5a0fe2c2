' Imports product-supplier links and keys each source row by a hash over its product reference,
' supplier account and supplier reference. Catalogue priority checks are on. The target is
' declared already sorted and the source is not.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class OperaProductSupplier
	Inherits OperaImportItem

	Private Const COLUMN_CUSTOMSORT As String = "customsort"

	Public Sub New( appObject As WeldaVan.App)
		MyBase.New( appObject)
		
		MyBase.SetTargetPrimaryKeys(New String() {COLUMN_CUSTOMSORT} )
		MyBase.PerformCataloguePriorityChecks = True
	End Sub

	Public Overrides Function GetNewSourceReport() As DataStore
		Return New DataStore( "d_accimp_opera_proditemsupplier_source", GetLibraryLocation())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore
		Return New DataStore( "d_accimp_opera_proditemsupplier_target", GetLibraryLocation())
	End Function

	Public Overrides Function GetTitle() As String
		Return "Product Item Suppliers"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As WeldaVan.Integration.IntegrationItemSettings
		Return New FromToImportItemSettings(AppObject)
	End Function

    Protected Overrides ReadOnly Property SourceAlreadySorted As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Sub ProcessSourceReportIntoBatches(ab_end As Boolean, ab_sorted As Boolean)

        Dim rowCount As Integer, productReference As String, supplierReference As String, supAccount As String, customSort As String

		'Update customsort with hashing of prodref item 
		rowCount = SourceReport.RowCount
		If rowCount > 0 Then
			' Each part is padded to a fixed 100 characters before joining, so field boundaries
			' stay put. Without padding, "AB"+"C" and "A"+"BC" would give the same joined text and
			' the same hash. Values longer than 100 characters are not cut, so padding has no
			' effect on them.
			productReference = GetSourceColumnValue( rowCount, "prodref" ).PadRight(100)
			supAccount = GetSourceColumnValue( rowCount, "supaccount" ).PadRight(100)
			supplierReference = GetSourceColumnValue( rowCount, "supref" ).PadRight(100)
			' The joined text is upper-cased before hashing and the hash is upper-cased after, so
			' input case does not change the key.
			customSort = UCase( ImportItem.HashString( UCase( productReference + supAccount + supplierReference ) ) )
			SourceReport.SetItem( rowCount, COLUMN_CUSTOMSORT, customSort )
		End If
		
		'Then call ancestor event and bail
		MyBase.ProcessSourceReportIntoBatches( ab_end, ab_sorted )
	End Sub

End Class
