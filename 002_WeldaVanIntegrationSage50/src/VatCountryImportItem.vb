' Imports Sage's country list into the VAT country report. LoadSource opens an SDO helper on the
' source connection to read the default country code from Sage's setup data. It then retrieves the
' country table into a temporary datastore and copies each country into SourceReport, marking the
' country whose code matches the default as the VAT home country. The temporary datastore and the
' helper are disposed in nested Finally blocks, even when retrieval fails.
Imports System.Runtime.InteropServices

Imports WeldaVan.DataWindow

Imports WeldaVan.DataWindow.DataStore

Public Class VatCountryImportItem

	Inherits SageImportItem

	Public Sub New(ao_connectionModule As WeldaVan.Database.ConnectionModule, app As WeldaVan.App)
		MyBase.New(ao_connectionModule, app)
		Me.PerformCataloguePriorityChecks = False

	End Sub

	Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
		' The source uses the target layout, so columns such as vathome and ecmember exist to be
		' filled.
		Return New DataStore("d_accimp_sage_vatcountry_target", SageImportItem.GetLibraryLocation(), Me.GetSourceAppObject())
	End Function

	Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
		Return New DataStore("d_accimp_sage_vatcountry_target", SageImportItem.GetLibraryLocation(), Me.GetTargetAppObject())
	End Function

	Public Overrides Function GetTitle() As String
		Return "VAT Countries"
	End Function

	Public Overrides Function LoadSource() As Long

		Dim ll_rows As Long
		Dim li_insertedRow As Integer
		Dim ll_retrieveCount As Integer

		Dim ls_sageDefaultCountryCode As String

		Dim lo_sdoHelper As SdoHelper

		lo_sdoHelper = New WeldaVan.Integration.Sage50.SdoHelper(Me.GetSourceConnection(True).ConnectionName, Me.AppObject)

		Try
			Dim ldw_countries As DataStore = New DataStore("d_accimp_sage_vatcountry_source", SageImportItem.GetLibraryLocation(), Me.AppObject)

			Try
				' Retrieve the default country code from Sage's setup data.
				'
				ls_sageDefaultCountryCode = Me.GetSageDefaultCountryCode(lo_sdoHelper)

				' Runs the retrieve over the source connection's transaction object rather than
				' the datastore's own.
				ldw_countries.SetTransaction(Me.GetSourceConnection(True).GetTransactionObject())
				ldw_countries.FixedTransaction = True
				ll_rows = ldw_countries.Retrieve()


				For ll_retrieveCount = 1 To ldw_countries.RowCount

					' Insert the row into the source report.
					li_insertedRow = Me.SourceReport.InsertRow()
					Me.SourceReport.SetItem(li_insertedRow, "countrycode", ldw_countries.GetItem(ll_retrieveCount, "code"))
					Me.SourceReport.SetItem(li_insertedRow, "country", ldw_countries.GetItem(ll_retrieveCount, "name"))

					' Only an exact match with the default code gives vathome 1; every other
					' country gets 0.
					If ldw_countries.GetItem(ll_retrieveCount, "code") = ls_sageDefaultCountryCode Then
						Me.SourceReport.SetItem(li_insertedRow, "vathome", "1")
					Else
						Me.SourceReport.SetItem(li_insertedRow, "vathome", "0")
					End If

					Me.SourceReport.SetItem(li_insertedRow, "ecmember", ldw_countries.GetItem(ll_retrieveCount, "eu_member"))
					' Every country starts out as not VAT registered.
					Me.SourceReport.SetItem(li_insertedRow, "vatregistered", "0")

				Next

				' Clears the insert and modify flags so the loaded rows count as unchanged rather
				' than as pending inserts.
				Me.SourceReport.ResetUpdateStatus()
			Finally
				If ldw_countries IsNot Nothing Then
					ldw_countries.Dispose()
				End If
			End Try
		Finally

			If lo_sdoHelper IsNot Nothing Then
				lo_sdoHelper.Dispose()
			End If

		End Try

	End Function

	''' <summary>
	''' Creates Sage's SetupData object through the helper's workspace, using late binding, and
	''' reads CUSTOMER_COUNTRY_CODE. The object is released before returning so the object is not
	''' held until garbage collection.
	''' </summary>
	Private Function GetSageDefaultCountryCode(ByVal ao_sdoHelper As SdoHelper) As String
		' We need to access the Sage setup data to identify the country code.
		'
		Dim o_setupData = ao_sdoHelper.Workspace.CreateObject("SetupData")
		Dim ls_result As String = o_setupData.Fields.Item("CUSTOMER_COUNTRY_CODE").Value
		If Marshal.IsComObject(o_setupData) Then Marshal.ReleaseComObject(o_setupData)
		o_setupData = Nothing

		Return ls_result

	End Function


End Class
