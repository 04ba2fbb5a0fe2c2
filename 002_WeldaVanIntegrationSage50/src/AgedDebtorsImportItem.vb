' Loads aged debtor balances straight from the Sage company through a late-bound SalesRecord COM
' object, writing one source row per sales ledger account instead of reading a predefined source.
' LoadSource walks the records in order, gets an aged-balances object for each and calculates it.
' It then copies the future, current, total, older and per-period balances into that account's
' row. Every COM object it obtains is released in the Finally block, which runs before the
' SdoHelper is disposed.
Imports WeldaVan.DataWindow

Public Class AgedDebtorsImportItem
	Inherits SageImportItem

	Private Const LOG_SECTION = "sageintegration.ageddebtors"

	Public Sub New(ao_connectionModule As Database.ConnectionModule, app As App)
		MyBase.New(ao_connectionModule, app)
		PerformCataloguePriorityChecks = false
	End Sub


	''' <summary>
	''' Source and target use the same DataStore definition and pass an empty library location; only
	''' the app object differs.
	''' </summary>
	Public Overrides Function GetNewSourceReport() As DataStore

		Return New DataStore("br_rber_accimp_ageddebtors_prospect", "", GetSourceAppObject)
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore

		Return New DataStore("br_rber_accimp_ageddebtors_prospect", "", GetTargetAppObject)
	End Function

	Public Overrides Function GetTitle() As String
		Return "Aged Debtors"
	End Function

	Public Overrides Function LoadSource() As Long
		Dim l_rtn As Long, li_row As Integer, l_report As Long

		AppObject.GetLogger.WriteLine("Before connect to SDO Helper", LOG_SECTION)
		' The Using block disposes the helper only after the Finally block has released the record
		' objects, so they never outlive their workspace.
		Using oSdo As SdoHelper = New SdoHelper(GetSourceConnection(true).ConnectionName, AppObject)

			Dim o As Object = Nothing
			Dim o_agedBalances As Object = Nothing

			Try
				AppObject.GetLogger.WriteLine("Before create SalesRecord", LOG_SECTION)
				'create an instance of the "helper" so we can get at some functions not available in a normal report
				o = oSdo.Workspace.CreateObject("SalesRecord")

				AppObject.GetLogger.WriteLine("Before Move First", LOG_SECTION)
				' If MoveFirst finds no records, no rows are inserted. Do...Loop While handles the
				' current record before calling MoveNext, so the first record is not skipped.
				If o.MoveFirst Then
					Do
						li_row = SourceReport.InsertRow
						l_report = SourceReport.SetItem(li_row, "opco", OperatingCompany)
						l_report = SourceReport.SetItem(li_row, "sledgerid", o.Fields.Item("ACCOUNT_REF").Value)

						AppObject.GetLogger.WriteLine("Get Aged Balances", LOG_SECTION)
						' The previous account's aged-balances object is released before a new one
						' is fetched, so at most one is held at a time and the Finally block only
						' has the last one to free.
						If o_agedBalances IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(o_agedBalances) Then
							System.Runtime.InteropServices.Marshal.FinalReleaseComObject(o_agedBalances)
							o_agedBalances = Nothing
						End If
						o_agedBalances = o.GetAgedBalances()

						AppObject.GetLogger.WriteLine("Set Aged Balance Date", LOG_SECTION)
						o_agedBalances.SetAgedBalanceDate(Now)

						AppObject.GetLogger.WriteLine("Set Include Payment Date", LOG_SECTION)
						o_agedBalances.SetIncludePaymentDate(Now)
						o_agedBalances.SetAgedMode(0)
						o_agedBalances.SetIncludeFuture(0)
						o_agedBalances.Calculate()

						l_report = SourceReport.SetItem(li_row, "balancefuture", o_agedBalances.GetFutureBalance)
						l_report = SourceReport.SetItem(li_row, "balancecurrent", o_agedBalances.GetCurrentBalance)
						l_report = SourceReport.SetItem(li_row, "balancetotal", o_agedBalances.GetTotalBalance)
						l_report = SourceReport.SetItem(li_row, "balanceolder", o_agedBalances.GetOlderBalance)

						AppObject.GetLogger.WriteLine("Before periods", LOG_SECTION)
						' Period numbering restarts at 1 for each account. The first enumerated
						' item goes to balanceperiod1, the second to balanceperiod2, and so on,
						' each stored as its ToString text.
						Dim al_temp As Integer = 1
						For Each item In o_agedBalances
							l_report = SourceReport.SetItem(li_row, "balanceperiod" & al_temp, item.ToString)
							al_temp = al_temp + 1
						Next
						AppObject.GetLogger.WriteLine("After periods", LOG_SECTION)

					Loop While o.MoveNext
					AppObject.GetLogger.WriteLine("End of aged debtors code", LOG_SECTION)
				End If

			Finally
				AppObject.GetLogger.WriteLine("About to destroy COM objects", LOG_SECTION)
				' FinalReleaseComObject drops every runtime wrapper reference at once, even when
				' the loop has thrown. The IsComObject check skips values that are Nothing or not
				' COM.
				If o IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(o) Then
					AppObject.GetLogger.WriteLine("Before Release COM object SalesRecord", LOG_SECTION)
					System.Runtime.InteropServices.Marshal.FinalReleaseComObject(o)
					o = Nothing
				End If
				If o_agedBalances IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(o_agedBalances) Then
					AppObject.GetLogger.WriteLine("Before Release COM object Aged Balances", LOG_SECTION)
					System.Runtime.InteropServices.Marshal.FinalReleaseComObject(o_agedBalances)
					o_agedBalances = Nothing
				End If

				AppObject.GetLogger.WriteLine("End of finalise", LOG_SECTION)
			End Try
		End Using
		Return l_rtn
	End Function
End Class
