' Imports sales ledger accounts into the target sledger table, matching rows on customsort. Start
' first upserts new or modified ledgers through a sales ledger factory, with its messages and
' errors relayed, and only then runs the base import. Column overrides normalise dates on both
' sides, look up delivery locations and strip carriage returns from address lines. Deletes are
' replaced by marking the ledger closed. After the base finish, each sledger row gets a matching
' sledger_xtra row.
Imports System.ComponentModel
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Integration.AccessDimensions.Factory

Public Class SalesLedgerImportItem
	Inherits AccessImportItem

#Region "Constructors"

	Public Sub New(appObject As App, ao_connectionModule As Database.ConnectionModule,
								  integrationExtension As IntegrationExtension)
		MyBase.New(appObject, ao_connectionModule)
		PerformCataloguePriorityChecks = False
		SetTargetPrimaryKeys({"customsort"})
	End Sub

#End Region

	Protected Overrides ReadOnly Property SourceAlreadySorted As Boolean
		Get
			Return True
		End Get
	End Property

	Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
		Get
			Return True
		End Get
	End Property

	Public Overrides Function GetNewSourceReport() As DataStore
		Return New DataStore("d_accimp_dimensions_salesledger_source", GetLibraryLocation(), AppObject)
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore
		Return New DataStore("d_accimp_dimensions_salesledger_target", GetLibraryLocation(), AppObject)
	End Function

	Public Overrides Function GetTitle() As String
		Return "Sales Ledger"
	End Function

	Public Overrides Sub Start()
		' The factory upsert runs before the base import starts, so the import sees the updated
		' ledgers.
		CreateAndUpdateLedgersFromCRM()
		MyBase.Start()
	End Sub

	''' <summary>
	''' Created on first use in CreateAndUpdateLedgersFromCRM and then reused on later runs.
	''' </summary>
	Private _integrationExtension As IntegrationExtension

	Private Sub CreateAndUpdateLedgersFromCRM()
		If (_integrationExtension Is Nothing) Then _integrationExtension = New IntegrationExtension(AppObject)

		' Using disposes the factory when the loop ends, even if an upsert throws.
		Using ledgerFactory As New Factory.SalesLedgerFactory(_integrationExtension)
			AddHandler ledgerFactory.Message,
							Sub(sender As Object, e As MessageEventArgs)
								OnMessage(e.Message)
							End Sub
			AddHandler ledgerFactory.IntegrationError,
							Sub(sender As Object, e As ErrorEventArgs)
								OnError(e.ErrorObject)
							End Sub

			' Loop through new and modified ledgers to populate in Weldavan
			For Each ledger In ledgerFactory.GetListOfNewOrModifiedLedgers(OperatingCompany)
				' The current ledger id is recorded on the schedule item before each upsert.
				ScheduleItem.SetEntity("SalesLedger", ledger.SalesLedgerId)
				ledgerFactory.UpsertSalesLedger(OperatingCompany, ledger.SalesLedgerId)
			Next
		End Using
	End Sub

	Protected Overrides Function GetSourceColumnValue(ai_sourceRow As Integer, as_column As String) As String
		Dim result As String = MyBase.GetSourceColumnValue(ai_sourceRow, as_column)

		Select Case as_column
			Case "lastinvoice", "lastreceipt"
				If IsDate(result) Then
					' Source and target dates are both reduced to yyyy-MM-dd, and non-dates become
					' empty, so a date with a time part compares equal to the same date without
					' one.
					result = CDate(result).ToString("yyyy-MM-dd")
				Else
					result = ""
				End If
			Case "deliveryaddressid"
				Dim dimensionsAccountSid As String = Trim(SourceReport.GetItem(ai_sourceRow, "accountsid"))
				' The account sid is trimmed before it is used in the query; opco, sledgerid and
				' accountsid must all match.
				Dim ro_deliveryLocation = AppObject.GetConnectionFactory.GetConnectionManager.ExecuteScalar(
					"select locationid from dba.deliverylocations where opco = ? and sledgerid = ? and accountsid = ?",
					{OperatingCompany, SourceReport.GetItem(ai_sourceRow, "sledgerid"), dimensionsAccountSid})
				' If no row is found, CStr(Nothing) yields an empty string, so a missing row,
				' DBNull and an empty id all reach the Return Nothing branch.
				If ro_deliveryLocation IsNot DBNull.Value AndAlso CStr(ro_deliveryLocation) <> "" Then
					result = CStr(ro_deliveryLocation)
				Else
					' Returns Nothing rather than an empty string when no location id is found.
					Return Nothing
				End If
			Case "address1", "address2", "address3", "address4"
				result = RemoveCarriageReturns(result)
		End Select
		Return result
	End Function

	Protected Overrides Function GetTargetColumnValue(ai_targetRow As Integer, as_column As String) As String
		Dim result As String = MyBase.GetTargetColumnValue(ai_targetRow, as_column)
		Select Case as_column
			Case "lastinvoice", "lastreceipt"
				If IsDate(result) Then
					' Uses the same formatting as the source side so both values compare equal.
					result = CDate(result).ToString("yyyy-MM-dd")
				Else
					result = ""
				End If
		End Select
		Return result
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
		Return New FromToImportItemSettings(AppObject)
	End Function

	''' <summary>
	''' Always returns False, so the base never deletes a target row. When the base would allow the
	''' delete and the row is still open (closed = "0"), the ledger is marked closed in dba.sledger
	''' instead.
	''' </summary>
	Protected Overrides Function CanDeleteRow(ai_targetRow As Integer) As Boolean
		If MyBase.CanDeleteRow(ai_targetRow) Then
			If TargetReport.GetItem(ai_targetRow, "closed") = "0" Then
				' If row is not actually being closed, just deleted, at least set it as closed in weldavan
				Dim accountNumber As String = TargetReport.GetItem(ai_targetRow, "sledgerid")
				Dim statement As String = "Update dba.sledger set closed = 1 where opco = ? and sledgerid = ?"
				GetTargetAppObject().GetConnectionFactory.GetConnectionManager.ExecuteNonQuery(statement, {OperatingCompany, accountNumber})
			End If
		End If
		Return False
	End Function

	Protected Overrides Sub OnFinished(e As EventArgs)
		' The base finish runs first; the sledger_xtra sync follows it.
		MyBase.OnFinished(e)
		Dim rowsUpdated As Integer
		' ON EXISTING SKIP leaves existing sledger_xtra rows untouched, and WITH AUTO NAME maps
		' opco and sledgerid by column name. The returned count is passed straight into the
		' message.
		rowsUpdated = AppObject.GetConnectionFactory.GetConnectionManager.ExecuteNonQuery($"BEGIN INSERT INTO dba.sledger_xtra ON EXISTING SKIP WITH AUTO NAME SELECT opco, sledgerid FROM dba.sledger; COMMIT; END;", New Object() {})
		OnMessage($"Processed: {rowsUpdated.ToString()} rows in {"sledger_xtra"}.")
	End Sub

End Class
