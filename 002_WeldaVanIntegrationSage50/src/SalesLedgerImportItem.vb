' Sales ledger import: before the normal load, ledgers that CRM lists as new or modified for the
' operating company are upserted through SalesLedgerFactory. Customer accounts are then compared
' with the sledger table. Blank names fall back to the account id, and vanished accounts are
' closed rather than deleted. The load runs synchronously, and after the run every sledger row
' gets a matching sledger_xtra row. Finish runs CleanupImport before the base finish.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Integration.CRM
Imports WeldaVan.Integration.Sage50.Factory

Public Class SalesLedgerImportItem
    Inherits SageImportItem
    ''' <summary>
    ''' Handed to SalesLedgerFactory in CreateAndUpdateLedgersFromCRM.
    ''' </summary>
    Private _integrationExtension As IntegrationExtension
    Public Sub New(ao_connectionModule As ConnectionModule, app As App, integrationExtension As IntegrationExtension)
        MyBase.New(ao_connectionModule, app)
        _integrationExtension = integrationExtension
        MyBase.PerformCataloguePriorityChecks = False
    End Sub

    Public Overrides Function GetTitle() As String
        Return "Sales Ledger"
    End Function

    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_accimp_sage_sledger_source", GetLibraryLocation(), GetSourceAppObject())
    End Function
    Public Overrides Function GetNewTargetReport() As DataStore
        Return New DataStore("d_accimp_sage_sledger_target", GetLibraryLocation(), GetTargetAppObject())
    End Function

    Protected Overrides ReadOnly Property LoadDataAsynchronously As Boolean
        Get
            Return False ' Sage is not supporting this feature in version 2009, the version of the SDK we are using.
        End Get
    End Property
    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New FromToImportItemSettings(AppObject)
    End Function
    Protected Overrides Function GetSourceColumnValue(ai_sourceRow As Integer, as_column As String) As String
        Dim ls_column As String
        Select Case as_column
            Case "name"
                ls_column = MyBase.GetSourceColumnValue(ai_sourceRow, as_column)
                ' A null name also falls back here, since Trim of Nothing is "". The id is read
                ' through the base method, not this override.
                If Trim(ls_column) = "" Then ' If name is empty or null, then use catalogue id instead.
                    ls_column = MyBase.GetSourceColumnValue(ai_sourceRow, "sledgerid")
                End If
                Return ls_column
            Case Else
                Return MyBase.GetSourceColumnValue(ai_sourceRow, as_column)

        End Select
    End Function
    ''' <summary>
    ''' The CRM step runs before the base load. An exception from it is reported through OnError and
    ''' does not stop MyBase.LoadSource from running.
    ''' </summary>
    Public Overrides Function LoadSource() As Long
        Try
            OnSourceRetrieved("Creating/updating ledgers modified offline...")

            CreateAndUpdateLedgersFromCRM()
        Catch ex As Exception
            OnError(ex)
        End Try
        Return MyBase.LoadSource()
    End Function
    ''' <summary>
    ''' Always returns False, so no account row is deleted. When the base rules allow the delete and
    ''' the account is still open, closed is set to 1 for the operating company.
    ''' </summary>
    Protected Overrides Function CanDeleteRow(ai_targetRow As Integer) As Boolean

        If MyBase.CanDeleteRow(ai_targetRow) Then
            If TargetReport.GetItem(ai_targetRow, "closed") <> "1" Then
                'Do not delete row, just update the closed value, 1.
                Dim ls_catalogueId As String = TargetReport.GetItem(ai_targetRow, "sledgerid")
                Dim ls_sql As String = "update dba.sledger set closed = 1 where opco = ? and sledgerid = ?"
                AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(ls_sql, OperatingCompany, ls_catalogueId)
            End If

        End If

        Return False
    End Function
    ''' <summary>
    ''' Each ledger is handled in its own Try, so a failing upsert is reported and the loop moves on
    ''' to the next one. SetEntity records the ledger id on the schedule item before the upsert. The
    ''' Using block disposes the factory after the loop.
    ''' </summary>
    Private Sub CreateAndUpdateLedgersFromCRM()
        Using salesLedgerFactory As New Factory.SalesLedgerFactory(_integrationExtension, Nothing)

            For Each mod_ledger As Factory.SalesLedgerFactory.ModifiedSalesLedger In salesLedgerFactory.GetListOfNewOrModifiedLedgers(OperatingCompany)
                Try
                    ScheduleItem.SetEntity("SalesLedger", mod_ledger.SalesLedgerId)
                    salesLedgerFactory.UpsertSalesLedger(OperatingCompany, mod_ledger.SalesLedgerId)
                Catch ex As Exception
                    OnError(ex)
                End Try
            Next
        End Using
    End Sub
    Protected Overrides Sub OnFinished(e As EventArgs)
        MyBase.OnFinished(e)
        ' Copies each opco/sledgerid pair missing from sledger_xtra, skipping existing keys, and
        ' reports the count the statement returns.
        Dim li_rows As Integer = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("BEGIN INSERT INTO dba.sledger_xtra ON EXISTING SKIP WITH AUTO NAME SELECT opco, sledgerid FROM dba.sledger; COMMIT; END;")
        MyBase.OnMessage($"Processed: {li_rows.ToString} rows in sledger_xtra.")
    End Sub
    ''' <summary>
    ''' CleanupImport must run before the base Finish, which comes last.
    ''' </summary>
    Public Overrides Sub Finish()
        CleanupImport()

        MyBase.Finish()
    End Sub
End Class
