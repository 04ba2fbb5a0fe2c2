' Imports alphanumeric sales invoice lines into a target report, with rows matched on the
' customsort key. The base import class drives the run. This class supplies both report
' definitions, a from/to-and-date settings object, the sort key filter as an extra retrieval
' argument, and conversions of dates, quantities and extended text. A run that finishes without a
' stop or load error, while the range type is 2, saves a from date six months before today.
Imports System.ComponentModel
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class SalesInvoicesAlphanumericImportItem
	Inherits AccessImportItem

#Region "Constructors"

	Public Sub New(appObject As App, ao_connectionModule As Database.ConnectionModule)
		MyBase.New(appObject, ao_connectionModule)
		PerformCataloguePriorityChecks = False
		' Create, update and skip counts are shown; no summary flag is set.
		ImportProperties = ImportProperties.ShowCreate + ImportProperties.ShowUpdate + ImportProperties.ShowSkip
		' Source and target rows are paired on customsort alone.
		SetTargetPrimaryKeys({"customsort"})
	End Sub

#End Region

	Protected Overrides ReadOnly Property SourceAlreadySorted As Boolean
		Get
			' Both reports are declared already sorted, so no sorting is requested for either
			' side.
			Return True
		End Get
	End Property

	Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
		Get
			Return True
		End Get
	End Property

	Public Overrides Function GetNewSourceReport() As DataStore
		Return New DataStore("d_accimp_dimensions_salesinvoice_alphanumeric_source", GetLibraryLocation(), AppObject)
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore
		Return New DataStore("d_accimp_dimensions_salesinvoice_alphanumeric_target", GetLibraryLocation(), AppObject)
	End Function

	Public Overrides Function GetTitle() As String
		Return "Sales Invoices Alphanumeric"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
		' True is passed here, as in the sales invoice import; the credit import passes False.
		Return New FromToAndDateImportItemSettings(AppObject, True)
	End Function

	Public Function GetIntegrationItemSettings() As FromToAndDateImportItemSettings
		Return CType(GetImportItemSettings(), FromToAndDateImportItemSettings)
	End Function

	Public Overrides Function GetSourceArgs() As Object()
		Dim rtn As Object() = MyBase.GetSourceArgs()
		' The option is read for the current operating company. A missing value is replaced with
		' an empty string, so the retrieval always receives one more argument than the base
		' supplies.
		Dim dimensionsCoordinates = AppObject.GetPsSystem().GetSystemOption("access sort key filter", OperatingCompany)
		If dimensionsCoordinates Is Nothing Then dimensionsCoordinates = String.Empty
		Return rtn.Concat({dimensionsCoordinates}).ToArray
	End Function

	Protected Overrides Function GetSourceColumnValue(ai_sourceRow As Integer, as_column As String) As String
		Dim value As String = ""
		Select Case as_column
			Case "orderdate"
				' Only orderdate is date-converted; other columns pass through unchanged unless
				' listed below.
				value = ConvertAccessDateToMibelor(MyBase.GetSourceColumnValue(ai_sourceRow, "orderdate"))
			Case "inv_orderqty"
				' The inputs are read through this same override, so qtydecimals is computed by
				' CheckDecimals before the conversion uses it.
				value = ConvertAccessQtyToMibelor(GetSourceColumnValue(ai_sourceRow, "ord_detail_od_qtyord"), GetSourceColumnValue(ai_sourceRow, "qtyfactor"), GetSourceColumnValue(ai_sourceRow, "qtydecimals"))
			Case "qtydecimals"
				' CheckDecimals receives the ordered, delivered and invoiced quantities together
				' with the factor and the stored decimal places.
				value = CheckDecimals(GetPBSourceValue(ai_sourceRow, "ord_detail_od_qtyord"), GetPBSourceValue(ai_sourceRow, "ord_detail_od_qtydelvd"), GetPBSourceValue(ai_sourceRow, "sl_pl_nl_detail_det_quantity"), GetPBSourceValue(ai_sourceRow, "qtyfactor"), GetPBSourceValue(ai_sourceRow, "sys_datainfo_quantity_dps"))
			Case "inv_invoiceqty"
				' The invoiced and delivered cases read their inputs with GetPBSourceValue, which
				' bypasses this override.
				value = ConvertAccessQtyToMibelor(GetPBSourceValue(ai_sourceRow, "sl_pl_nl_detail_det_quantity"), GetPBSourceValue(ai_sourceRow, "qtyfactor"), GetPBSourceValue(ai_sourceRow, "qtydecimals"))
			Case "qtydelivered"
				value = ConvertAccessQtyToMibelor(GetPBSourceValue(ai_sourceRow, "ord_detail_od_qtydelvd"), GetPBSourceValue(ai_sourceRow, "qtyfactor"), GetPBSourceValue(ai_sourceRow, "qtydecimals"))
			Case "inv_extendeddesc"
				value = ConvertText(MyBase.GetSourceColumnValue(ai_sourceRow, "inv_extendeddesc"))
			Case Else
				value = MyBase.GetSourceColumnValue(ai_sourceRow, as_column)
		End Select
		Return value
	End Function

	Protected Overrides Sub OnFinished(e As EventArgs)
		' The date is moved back only after a complete run, and it is saved before the base class
		' finishes.
		If Not StopRequested AndAlso Not ErrorLoading AndAlso GetIntegrationItemSettings().RangeType = 2 Then
			GetIntegrationItemSettings.FromDate = Today.AddMonths(-6)
			GetIntegrationItemSettings.SaveSettings()
		End If
		MyBase.OnFinished(e)
	End Sub
End Class
