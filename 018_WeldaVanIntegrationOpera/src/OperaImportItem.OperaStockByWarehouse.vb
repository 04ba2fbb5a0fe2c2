' Imports stock levels per warehouse and keys each source row by an upper-cased hash of its
' warehouse code and stock reference. The target report is declared already sorted and the source
' is not.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class OperaStockByWarehouse

 	Inherits OperaImportItem

	Private Const COLUMN_CUSTOMSORT As String = "customsort"

	Public Sub New( appObject As WeldaVan.App)
		MyBase.New( appObject )

		MyBase.SetTargetPrimaryKeys ( New String() { COLUMN_CUSTOMSORT } )


	End Sub


	Public Overrides Function GetNewSourceReport() As DataStore
		Return New DataStore( "d_accimp_opera_stockbywarehouse_source", GetLibraryLocation())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore
		Return New DataStore( "d_accimp_opera_stockbywarehouse_target", GetLibraryLocation())
	End Function

	Public Overrides Function GetTitle() As String
		Return "Stock Levels"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As WeldaVan.Integration.IntegrationItemSettings
		Return New FromToImportItemSettings( AppObject )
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

		Dim rowCount As Integer
		Dim warehouseCode, productRef, customSort As String

		rowCount = SourceReport.RowCount
		
		If rowCount > 0 Then
			' Fixed widths of 20 and 40 keep the join unambiguous. Warehouse "W1" with stock "X"
			' and warehouse "W1X" with stock "" give different strings once padded. Longer values
			' are not truncated.
			warehouseCode = GetSourceColumnValue( rowCount, "warehousecode" ).PadRight(20)
			productRef = GetSourceColumnValue( rowCount, "stockref" ).PadRight(40)
			' Upper-casing before and after hashing makes the key independent of input case and of
			' the case of the hash output.
			customSort = UCase( HashString( UCase( warehouseCode + productRef) ) )
			SourceReport.SetItem( rowCount, COLUMN_CUSTOMSORT, customSort )
        End If
        'Then call ancestor event and bail
        MyBase.ProcessSourceReportIntoBatches(ab_end, ab_sorted)
	End Sub

End Class
