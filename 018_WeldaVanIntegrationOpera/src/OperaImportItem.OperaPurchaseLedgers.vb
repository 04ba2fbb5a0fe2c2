' Imports purchase ledgers with the update, link-to-existing and create flags combined. A deletion
' is replaced by closing the ledger in the target database. After finishing, a pledger_xtra row is
' added for each ledger missing one.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class OperaPurchaseLedgers
	Inherits OperaImportItem

	Public Sub New( appObject As WeldaVan.App)
		MyBase.New( appObject )

		' The flags are combined with Or, so all three behaviours are requested together.
		MyBase.ImportProperties = ImportProperties.UpdateExistingRecords Or ImportProperties.LinkToExisting Or ImportProperties.CreateNewRecords
		MyBase.PerformCataloguePriorityChecks = False
	End Sub


	Public Overrides Function GetNewSourceReport() As DataStore
		Return New DataStore( "d_accimp_opera_purchaseledger_source", GetLibraryLocation())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore
		Return New DataStore( "d_accimp_opera_purchaseledger_target", GetLibraryLocation())
	End Function

	Public Overrides Function GetTitle() As String
		Return "Purchase Ledgers"
	End Function

	Protected Overrides Function GetNewIntegrationItemSettings() As WeldaVan.Integration.IntegrationItemSettings
		Return New FromToImportItemSettings(AppObject)
	End Function

	Protected Overrides Function CanDeleteRow( ai_targetRow As Integer) As Boolean
		Dim targetPrimaryKey As String
		Dim updateSQL As String

		' The ancestor still decides whether the row may go. If it may, the ledger is closed
		' unless its closed column already reads "1". The method returns False in every case, so
		' the ancestor never deletes a purchase ledger row.
		If MyBase.CanDeleteRow( ai_targetRow ) Then
			'update purchase ledger to be closed in Opera	
			If TargetReport.GetItem( ai_targetRow, "closed" ) = "1" Then
				'already closed
			Else
				'Close this record in Opera
				targetPrimaryKey = TargetReport.GetItem( ai_targetRow, "pledgerid" )
				updateSQL = "update dba.pledger set closed = 1 where opco = ? and pledgerid = ?"
				' Parameters bind in order to opco and pledgerid.
				AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery( updateSQL, OperatingCompany, targetPrimaryKey )

			End If
		End If
		
		Return False
	End Function


	Protected Overrides Sub OnFinished(e As EventArgs)
		Dim ll_rowCount As Integer
		
		MyBase.OnFinished( e )
		
		ll_rowCount = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("BEGIN INSERT INTO dba.pledger_xtra ON EXISTING SKIP WITH AUTO NAME SELECT opco, pledgerid FROM dba.pledger; COMMIT; END;")
		
		MyBase.OnMessage( String.Format( "Processed: {0} rows in {1}.", ll_rowCount.ToString(), "pledger_xtra" ) )
		
	End Sub

End Class
