' Imports sales ledgers. It first upserts each ledger that SalesLedgerFactory reports as new or
' modified for the operating company, then loads the source through the ancestor. Deletion never
' removes a target row: temporary accounts are left untouched and other open ledgers are closed.
' After finishing, a sledger_xtra row is added for each ledger missing one.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class OperaSalesLedger
	Inherits OperaImportItem

	Private _integrationExtension As IntegrationExtension

	Public Sub New(  appObject As WeldaVan.App, integrationExtension As IntegrationExtension)
		MyBase.New( appObject )
		_integrationExtension = integrationExtension

		MyBase.PerformCataloguePriorityChecks = False

	End Sub


	Public Overrides Function GetNewSourceReport() As DataStore
		Return New DataStore( "d_accimp_opera_salesledger_source", GetLibraryLocation())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore
		Return New DataStore( "d_accimp_opera_salesledger_target", GetLibraryLocation())
	End Function

	Public Overrides Function GetTitle() As String
		Return "Sales Ledgers"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As WeldaVan.Integration.IntegrationItemSettings
		Return New FromToImportItemSettings(AppObject)
	End Function

	Public Overrides Function LoadSource() As Long
		' The upsert runs before the ancestor loads the source, so that load happens after the
		' ledgers are brought up to date.
		CreateOrUpdateSledgers()
		Return MyBase.LoadSource()
	End Function

	Private Sub CreateOrUpdateSledgers()
		' Using disposes the factory once every listed ledger has been upserted, or as soon as an
		' upsert throws.
		Using ledgerFactory As New SalesLedgerFactory(_integrationExtension)
			For Each modifiedLedger As SalesLedgerFactory.ModifiedSalesLedger In ledgerFactory.GetListOfNewOrModifiedLedgers(OperatingCompany)
				ledgerFactory.UpsertSalesLedger(OperatingCompany, modifiedLedger.SalesLedgerId)
			Next
		End Using
	End Sub


	''' <summary>
	''' Unlike the other ledger items, this does not consult the ancestor's CanDeleteRow.
	''' </summary>
	Protected Overrides Function CanDeleteRow( ai_targetRow As Integer) As Boolean
		Dim targetPrimaryKey As String
		Dim updateSQL As String
		
		'Opera delete action is to set tempaccount = 1
		'if sledger.tempaccount = 1 then do nothing in target opera db
		'if sledger.tempaccount = 0 then update sledger table in Opera with closed = 1	
		
		If TargetReport.GetItem( ai_targetRow, "tempaccount" ) = "1" Then
			'I do not want to delete the sledger from Opera, ever.
			Return False
		End If
		
		' Only a closed value of exactly "0" triggers the update. Any other value leaves the row
		' as it is.
		If TargetReport.GetItem( ai_targetRow, "closed" ) = "0" Then
			'close sledger record in Opera
			targetPrimaryKey = TargetReport.GetItem( ai_targetRow, "sledgerid" )
			updateSQL = "Update dba.sledger set closed = 1 where opco = ? and sledgerid = ?"
			' This update goes through the target application object's connection, whereas
			' OnFinished uses AppObject's.
			GetTargetAppObject().GetConnectionFactory().GetConnectionManager().ExecuteNonQuery( updateSQL, OperatingCompany, targetPrimaryKey )

		End If
		Return False
	End Function


	Protected Overrides Sub OnFinished(e As EventArgs)
		Dim ll_rowCount As Integer
		
		MyBase.OnFinished( e )
		
		ll_rowCount = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery( "BEGIN INSERT INTO dba.sledger_xtra ON EXISTING SKIP WITH AUTO NAME SELECT opco, sledgerid FROM dba.sledger; COMMIT; END;")
		
		MyBase.OnMessage( String.Format( "Processed: {0} rows in {1}.", ll_rowCount.ToString(), "sledger_xtra" ) )
		
	End Sub

End Class
