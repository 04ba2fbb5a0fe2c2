' Configures the sales-order import: it picks the source and target report definitions, keys
' target rows by customsort and declares both reports presorted. It also appends a sort-key filter
' to the source retrieval arguments. The per-column lookup is overridden so that quantity columns
' are derived from raw ordered, delivered and invoiced quantities, scaled by a quantity factor and
' a decimal count. Extended descriptions are passed through text conversion.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Integration

Public Class SalesOrdersImportItem

	Inherits AccessImportItem

#Region "Constructor"

	Public Sub New(ByVal appObject As App, ByVal ao_connectionModule As ConnectionModule)

		MyBase.New(appObject, ao_connectionModule)

		'Dimensions CRM does not sort by sales order number
		Me.PerformCataloguePriorityChecks = False
		'Configuration
		Me.ImportProperties = ImportProperties.UseNotes + ImportProperties.UseDateCreated + ImportProperties.UseDateModified
		'Primary key
		Me.SetTargetPrimaryKeys("customsort")

	End Sub

#End Region

#Region "Overridden Properties"

	'Access dimensions report is sorted by customsort and varsort
	Protected Overrides ReadOnly Property SourceAlreadySorted As Boolean
		Get
			Return True
		End Get
	End Property

	'Access dimensions report is sorted by varsort and e/inv
	Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
		Get
			Return True
		End Get
	End Property

#End Region


#Region "Overridden Methods"

	Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
		Return New DataWindow.DataStore("d_accimp_dimensions_salesorder_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)
	End Function

	Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
		Return New DataWindow.DataStore("d_accimp_dimensions_salesorder_target", AccessFunctions.GetLibraryLocation(), Me.AppObject)
	End Function

	Public Overrides Function GetTitle() As String
		Return "Sales Orders"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
		Return New TransactionsFromToImportItemSettings(Me.AppObject, True)
	End Function

	Public Overrides Function GetSourceArgs() As Object()
		Dim baseArgs() As Object = MyBase.GetSourceArgs()
		' The filter is read per operating company. A missing option becomes an empty string, so
		' the source still receives the same number of arguments.
		Dim filter As String = AppObject.GetPsSystem().GetSystemOption("access sort key filter", Me.OperatingCompany)
		If filter Is Nothing Then
			filter = String.Empty
		End If
		'According to old processing program
		Dim args() As Object = {filter}
		' The filter is appended after the base arguments, so it is always the last retrieval
		' argument.
		Dim result() As Object = baseArgs.Concat(args).ToArray()
		Return result
	End Function

	Protected Overrides Function GetSourceColumnValue(ByVal ai_sourceRow As Integer, ByVal as_column As String) As String

		Select Case as_column
			Case "inv_orderqty"
				' The nested call for "qtydecimals" goes back through this override, so the
				' decimal count is computed by CheckDecimals rather than read raw. CDbl and CInt
				' throw if any value is empty or not numeric.
				Return CStr(AccessFunctions.ConvertAccessQtyToPscrm(CDbl(GetSourceColumnValue(ai_sourceRow, "ord_detail_od_qtyord")), CDbl(GetSourceColumnValue(ai_sourceRow, "qtyfactor")), CInt(GetSourceColumnValue(ai_sourceRow, "qtydecimals"))))
			Case "qtydecimals"
				' The decimal count is derived from the ordered, delivered and ledger-detail
				' quantities, the quantity factor and the system quantity decimal places.
				Return CStr(AccessFunctions.CheckDecimals(CDbl(GetPBSourceValue(ai_sourceRow, "ord_detail_od_qtyord")), CDbl(GetPBSourceValue(ai_sourceRow, "ord_detail_od_qtydelvd")), CDbl(GetPBSourceValue(ai_sourceRow, "sl_pl_nl_detail_det_quantity")), CDbl(GetPBSourceValue(ai_sourceRow, "qtyfactor")), CInt(GetPBSourceValue(ai_sourceRow, "sys_datainfo_quantity_dps"))))
			Case "inv_invoiceqty"
				Return CStr(AccessFunctions.ConvertAccessQtyToPscrm(CDbl(GetPBSourceValue(ai_sourceRow, "ord_detail_od_qtyinvd")), CDbl(GetPBSourceValue(ai_sourceRow, "qtyfactor")), CInt(GetPBSourceValue(ai_sourceRow, "qtydecimals"))))
			Case "qtydelivered"
				Return CStr(AccessFunctions.ConvertAccessQtyToPscrm(CDbl(GetPBSourceValue(ai_sourceRow, "ord_detail_od_qtydelvd")), CDbl(GetPBSourceValue(ai_sourceRow, "qtyfactor")), CInt(GetPBSourceValue(ai_sourceRow, "qtydecimals"))))
			Case "inv_extendeddesc"
				' The raw value is read from the base under the same column name and then
				' converted, so this case never recurses into itself.
				Return AccessFunctions.ConvertText(MyBase.GetSourceColumnValue(ai_sourceRow, "inv_extendeddesc"))
			Case Else
				Return MyBase.GetSourceColumnValue(ai_sourceRow, as_column)
		End Select

	End Function

#End Region

End Class
