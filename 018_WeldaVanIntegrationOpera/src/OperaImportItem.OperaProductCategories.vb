' Imports product categories and gives each source row a customsort key, which is a hash of its
' upper-cased category code, so that source and target rows can be matched on it. The unassigned
' category code is read from system options during initialisation and stops that category's target
' row from being deleted. After the ancestor finishes, a row is added to prodcatg_xtra for each
' category that does not have one there.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class OperaProductCategories
Inherits OperaImportItem

Private Const SYSTEMOPTION_UNASSIGNED_PRODUCT_CATEGORY As String = "unassigned product category code"
Private Const COLUMN_CUSTOMSORT As String = "customsort"

Private _unassignedProductCategory As String

Public Sub New( appObject As WeldaVan.App )
	MyBase.New( appObject)
	
		MyBase.SetTargetPrimaryKeys(New String() {COLUMN_CUSTOMSORT})
End Sub


Public Overrides Function GetNewSourceReport() As DataStore
	Return New DataStore( "d_accimp_opera_prodcatg_source", GetLibraryLocation())
End Function

Public Overrides Function GetNewTargetReport() As DataStore
	Return New DataStore( "d_accimp_opera_prodcatg_target", GetLibraryLocation())
End Function

''' <summary>
''' The source is declared unsorted and the target is declared already sorted.
''' </summary>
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
	Dim ll_rowCount As Integer
	Dim ls_productCategory, ls_customSort As String
	
	'Update customsort with hashing of Product Category item 
	ll_rowCount = SourceReport.RowCount
    If ll_rowCount > 0 Then
		' Only the last source row is keyed on each call. Trimming and upper-casing first make "
		' abc" and "ABC" give the same hash.
		ls_productCategory = Trim( SourceReport.GetItem( ll_rowCount, "prodcateg" ) )
		ls_customSort = UCase( ImportItem.HashString( UCase( ls_productCategory ) ) )
		SourceReport.SetItem( ll_rowCount, COLUMN_CUSTOMSORT, ls_customSort )
	End If
	
	'Then call ancestor event and bail
	MyBase.ProcessSourceReportIntoBatches( ab_end, ab_sorted )
End Sub

Public Overrides Function GetTitle() As String
	Return "Product Categories"
End Function

Public Overrides Sub InitialiseImportItem()
	MyBase.InitialiseImportItem()
	_unassignedProductCategory = Trim(AppObject.GetPsSystem().GetSystemOption( SYSTEMOPTION_UNASSIGNED_PRODUCT_CATEGORY, OperatingCompany ) )
End Sub

Protected Overrides Function CanDeleteRow(ai_targetRow As Integer) As Boolean
	Dim ls_category As String
	
	'if row is the unassigned category then we can't and shouldn't delete it
	ls_category = GetTargetColumnValue( ai_targetRow, "prodcateg" )
	' This is an exact comparison against the trimmed option value. The target value itself is not
	' trimmed here.
	If ls_category = _unassignedProductCategory Then
		Return False
	End If
		
	Return MyBase.CanDeleteRow( ai_targetRow )

End Function

Protected Overrides Sub OnFinished(e As EventArgs)
	Dim ll_rowCount As Integer
	
	MyBase.OnFinished( e)
	
	' ON EXISTING SKIP leaves existing prodcatg_xtra rows alone, so only categories without one
	' are added. The count shown is whatever ExecuteNonQuery returns.
	ll_rowCount = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("BEGIN INSERT INTO dba.prodcatg_xtra ON EXISTING SKIP WITH AUTO NAME SELECT opco_code, prodcateg FROM dba.prodcatg; COMMIT; END;")
	
	OnMessage( String.Format( "Processed: {0} rows in {1}.", ll_rowCount.ToString(), "prodcatg_xtra" ) )
	
End Sub
End Class
