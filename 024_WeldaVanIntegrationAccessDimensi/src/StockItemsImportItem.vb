' Configures the stock-item import into proditem, keyed by customsort, with both reports declared
' presorted. The target's webcatalog column is writable only when a system option is "1". Updates
' are limited by category and product type, and items missing from the source are flagged obsolete
' by direct SQL instead of being deleted. After the run, proditem_xtra rows are created for
' proditem rows that lack one.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Integration

Public Class StockItemsImportItem

	Inherits AccessImportItem

#Region "Constructor"

	Public Sub New(ByVal appObject As App, ByVal ao_connectionModule As ConnectionModule)

		MyBase.New(appObject, ao_connectionModule)

		Me.ImportProperties = ImportProperties.UseNotes + ImportProperties.UseDateCreated + ImportProperties.UseDateModified

		'This means Dimensions CRM stock items and services
		Me.SetTargetPrimaryKeys("customsort")

	End Sub

#End Region

#Region "Overridden Properties"

	'Access dimensions report is sorted by varsort and e/inv
	Protected Overrides ReadOnly Property SourceAlreadySorted As Boolean
		Get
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
		Return New DataWindow.DataStore("d_accimp_dimensions_stockitem_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)
	End Function

	Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
		Dim targetReport As New DataWindow.DataStore("d_accimp_dimensions_stockitem_target", AccessFunctions.GetLibraryLocation(), Me.AppObject)
		Dim webcatalogCol As DWColumn = targetReport.GetControlObject(Of DWColumn)("webcatalog")
		'Update webcatalog column
		Dim webcatalogAllowed As Boolean = False
		' Only the exact value "1" enables the column. A missing option falls back to "", which
		' leaves webcatalog read-only, so updates never write it.
		If Me.AppObject.ODataHelper.GetSystemOption("use access dimensions publish to www", Me.OperatingCompany, "") = "1" Then
			webcatalogAllowed = True
		End If
		webcatalogCol.Updateable = webcatalogAllowed
		Return targetReport
	End Function

	Public Overrides Function GetTitle() As String
		Return "Stock Items"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
		Return New AccessFromToImportItemSettings(Me.AppObject)
	End Function

	Protected Overrides Function CanUpdateRow(ai_sourceRow As Integer, ai_targetRow As Integer) As Boolean
		If MyBase.CanUpdateRow(ai_sourceRow, ai_targetRow) = True Then
			Dim sourceCategory As String = MyBase.SourceReport.GetItem(ai_sourceRow, "prodcateg").ToUpper()
			Dim targetCategory As String = MyBase.TargetReport.GetItem(ai_targetRow, "prodcateg").ToUpper()
			Dim targetProdType As String = MyBase.TargetReport.GetItem(ai_targetRow, "prodtype").ToUpper()
			'Update stock items, and non stock items only where the category differs
			If sourceCategory <> targetCategory OrElse targetProdType = "STOCK" Then
				Return True
			End If
		End If
		Return False

	End Function

	Protected Overrides Function GetSourceColumnValue(ByVal ai_sourceRow As Integer, ByVal as_column As String) As String
		Select Case as_column
			Case "privatememo"
				Return AccessFunctions.ConvertText(MyBase.GetSourceColumnValue(ai_sourceRow, "stk_stock_stk_notes"))
			Case Else
				Return MyBase.GetSourceColumnValue(ai_sourceRow, as_column)
		End Select
	End Function

	Protected Overrides Function CanDeleteRow(ai_targetRow As Integer) As Boolean
		'Set non stock items as obsolete
		If MyBase.CanDeleteRow(ai_targetRow) = False Then
			Return False
		End If
		Dim targetProdType As String = MyBase.TargetReport.GetItem(ai_targetRow, "obsolete")
		' The "obsolete" column is read here; "1" means the item was already flagged, so no SQL
		' runs.
		If targetProdType = "1" Then
			'Already obsolete, do not delete or update
			Return False
		End If
		'Update (obsolete)
		Dim targetKey As String = MyBase.TargetReport.GetItem(ai_targetRow, "prodref")
		Dim sqlString As String = "update dba.proditem set obsolete = 1 where opco_code = ? and prodref = ?"
		' The row is flagged obsolete by operating company and prodref. Every path returns False,
		' so the base class never deletes a product row.
		MyBase.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(sqlString, OperatingCompany, targetKey)
		Return False
	End Function

	Protected Overrides Sub OnFinished(e As EventArgs)
		MyBase.OnFinished(e)
		'Insert into dba.proditem_xtra running the script to set the default values
		Dim sqlString As String = "BEGIN "
		' ON EXISTING SKIP leaves existing rows untouched, and WITH AUTO NAME matches the selected
		' columns by name, so other columns take their defaults. There is no company filter, so
		' proditem rows of every operating company are covered.
		sqlString += "INSERT INTO dba.proditem_xtra ON EXISTING SKIP WITH AUTO NAME "
		sqlString += "SELECT opco_code, prodref FROM dba.proditem; "
		sqlString += "COMMIT; END;"
		Dim records As Integer = MyBase.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(sqlString)
		' The count reported is whatever ExecuteNonQuery returns for the whole block.
		OnMessage(String.Format("Processed: {0} rows in {1}.", records.ToString(), "proditem_xtra"))
	End Sub

#End Region

End Class
