' Fetches a sales ledger account from the OData service, runs it through SalesLedgerHelper, and
' clears its ModifiedOffline and TempAccount flags once the helper reports no errors.
' CreateSalesLedger and UpdateSalesLedger both call Upsert, and an update skips the helper
' entirely when neither flag is set. The SOP company name the helper needs is read from a system
' option once per operating company and kept in _sopCompanyNames for the life of this instance.
' DoesSalesLedgerExist queries the accounts table directly.
Imports WeldaVan.Integration.Models

Imports System.Collections.Generic

Namespace Factory
    Public Class SalesLedgerFactory
        Inherits WeldaVan.Integration.SalesLedgerFactory

        ''' <summary>
        ''' Per-instance cache of the system option, keyed by operating company with Nothing stored
        ''' under the empty string; entries are never refreshed, so an option changed later is not
        ''' seen by this instance.
        ''' </summary>
        Private ReadOnly _sopCompanyNames As Dictionary(Of String, String) = New Dictionary(Of String, String)

        Public Sub New(ByVal integrationExtension As IntegrationExtension)
            MyBase.New(integrationExtension)
        End Sub

		Public Overrides Function CreateSalesLedger(opco As String, sledgerId As String) As Integer
			Try
				OnMessage(Me, String.Format("Creating Sales Ledger: {0}", sledgerId))
                AppObject.GetLogger().WriteLine(String.Format("Creating Sales Ledger: {0}", sledgerId), WeldaVan.Configuration.FileLogger.GetLogSectionClass())
                ' Any exception is logged and the function falls through to the Integer default of
                ' 0.
                Return Upsert(opco, sledgerId, creating:=True)
			Catch ex As Exception
				OnError(Me, ex)
                AppObject.GetLogger().WriteLine(ex.ToString(), WeldaVan.Configuration.FileLogger.GetLogSectionClass())
			End Try
		End Function

		Public Overrides Function UpdateSalesLedger(opco As String, sledgerId As String) As Integer
			Try
				OnMessage(Me, String.Format("Updating Sales Ledger: {0}", sledgerId))
                AppObject.GetLogger().WriteLine(String.Format("Updating Sales Ledger: {0}", sledgerId), WeldaVan.Configuration.FileLogger.GetLogSectionClass())
                Return Upsert(opco, sledgerId, creating:=False)
			Catch ex As Exception
				OnError(Me, ex)
                AppObject.GetLogger().WriteLine(ex.ToString(), WeldaVan.Configuration.FileLogger.GetLogSectionClass())
			End Try
		End Function

		Public Overrides Function DoesSalesLedgerExist(opco As String, sledgerId As String) As Boolean
			Try
				Using cm = AppObject.GetConnectionFactory().GetConnectionManager(opco, Database.ConnectionModule.SalesLedger)
					' The account exists when the scalar query yields a value; an exception is
					' logged and the function falls through to False.
					Dim result = cm.ExecuteScalar("SELECT CUCODE FROM SL_ACCOUNTS WHERE CUCODE = ?", sledgerId)
					If result Is Nothing Then
						Return False
					Else
						Return True
					End If
				End Using
			Catch ex As Exception
				OnError(Me, ex)
                AppObject.GetLogger().WriteLine(ex.ToString(), WeldaVan.Configuration.FileLogger.GetLogSectionClass())
			End Try
        End Function

#Region " Helper Functions "

        Private Function Upsert(opco As String, sledgerId As String, creating As Boolean) As Integer
            Dim sledgerItem = GetItem(opco, sledgerId)
            ' GetItem returns Nothing for both a missing account and a failed fetch.
            If sledgerItem Is Nothing Then Return 0

            If Not creating Then
                ' An update runs only for flagged accounts: with ModifiedOffline 0 and TempAccount
                ' 0 it returns 1 here, but with ModifiedOffline 1 and TempAccount 0 it carries on
                ' to the helper.
                If Not sledgerItem.ModifiedOffline = 1 AndAlso Not sledgerItem.TempAccount = 1 Then
                    AppObject.GetLogger().WriteLine(String.Format("Created Sales Ledger: {0}", sledgerId), WeldaVan.Configuration.FileLogger.GetLogSectionClass())
                    OnMessage(Me, "Sales Ledger did not require updating")
                    Return 1
                End If
            End If

            Dim sledgerHelper = New Common.Helper.SalesLedgerHelper(AppObject, opco, GetSOPCompanyName(opco))
            ' Errors go to OnError but do not change the result; the method still returns 1 and
            ' only skips the flag reset.
            Dim errors = sledgerHelper.Process(sledgerItem, creating)
            For Each err As String In errors
                OnError(Me, New Exception(err))
            Next

            ' Clearing the flags only after a clean run keeps a failed account flagged, so the
            ' check above lets it through again on a later update.
            If errors.Count = 0 Then
                Try

                    Dim keys As New Dictionary(Of String, Object)
                    keys.Add("OperatingCompanyCode", opco)
                    keys.Add("SalesLedgerId", sledgerId)

                    ' The anonymous object carries only the two flags, both set to 0.
                    AppObject.ODataHelper.PatchRequest(Of SalesLedger)("SalesLedgers", keys, New With {.ModifiedOffline = 0, .TempAccount = 0})

                Catch ex As Exception
                    ' A failed flag reset is logged without changing the return value of 1.
                    OnError(Me, ex)
                    AppObject.GetLogger().WriteLine(ex.ToString(), WeldaVan.Configuration.FileLogger.GetLogSectionClass())
                End Try
            End If

            Return 1
        End Function

        Private Function GetSOPCompanyName(opco As String) As String
            ' Dictionary keys cannot be Nothing, so a Nothing operating company is cached under
            ' the empty string, while the system option is still requested with the original
            ' value.
            Dim companyCode As String = If(opco, String.Empty)
            Dim sopName As String = Nothing
            If Not _sopCompanyNames.TryGetValue(companyCode, sopName) Then
                ' The empty default is cached as well, so a company without this option is not
                ' queried again.
                sopName = AppObject.ODataHelper.GetSystemOption("sopfactory temp customer name", opco, "")
                _sopCompanyNames.Add(companyCode, sopName)
            End If

            Return sopName
        End Function

        Private Function GetItem(opco As String, sledgerId As String, Optional useCache As Boolean = True) As SalesLedger
            Try
                Dim keys As New Dictionary(Of String, Object)
                keys.Add("OperatingCompanyCode", opco)
                keys.Add("SalesLedgerId", sledgerId)

                ' Expands the related currency, selecting only its CurrencyCode.
                Dim expand As String = "?$expand=Currency($select=CurrencyCode)"

                Return AppObject.ODataHelper.GetRequest(Of SalesLedger)("SalesLedgers", keys, expand).Value.FirstOrDefault()
            Catch ex As Exception
                OnError(Me, ex)
                AppObject.GetLogger().WriteLine(ex.ToString(), WeldaVan.Configuration.FileLogger.GetLogSectionClass())
                Return Nothing
            End Try
        End Function

#End Region

    End Class
End Namespace
