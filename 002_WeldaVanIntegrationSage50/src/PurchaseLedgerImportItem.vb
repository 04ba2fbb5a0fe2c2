' Purchase ledger import: supplier accounts from Sage are compared with the pledger table through
' named report objects and from/to settings. A blank name is replaced by the account id. Accounts
' that disappear are closed rather than deleted. Once the run finishes, every pledger row gets a
' matching row in pledger_xtra.
Imports WeldaVan.Core
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class PurchaseLedgerImportItem
    Inherits SageImportItem

    Public Sub New(ao_connectionModule As ConnectionModule, app As App)
        MyBase.New(ao_connectionModule, app)
        ' Turns off the catalogue priority checks for this import, as the sales ledger, sales
        ' order and posted invoice imports also do.
        MyBase.PerformCataloguePriorityChecks = false
    End Sub


    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_accimp_sage_pledger_source", GetLibraryLocation(), GetSourceAppObject())
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        Return New DataStore("d_accimp_sage_pledger_target", GetLibraryLocation(), GetTargetAppObject())
    End Function

    Public Overrides Function GetTitle() As String
        Return "Purchase Ledger"
    End Function
    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New FromToImportItemSettings(AppObject)
    End Function
    Protected Overrides Function GetSourceColumnValue(ai_sourceRow As Integer, as_column As String) As String
        Select Case as_column
            Case "name"
                Dim ls_column As String = MyBase.GetSourceColumnValue(ai_sourceRow, as_column)
                ' The fallback reads pledgerid through the base method, bypassing this override. A
                ' null name also falls back, since Trim of Nothing is "".
                If Trim(ls_column) = "" Then ' If name is empty or null, then use catalogue id instead.
                    ls_column = MyBase.GetSourceColumnValue(ai_sourceRow, "pledgerid")
                End If

                Return ls_column
            Case Else
                Return MyBase.GetSourceColumnValue(ai_sourceRow, as_column)

        End Select
    End Function
    ''' <summary>
    ''' Always returns False, so no account row is deleted. When the base rules allow the delete and
    ''' the account is still open, closed is set to 1. The key column here is opco, not opco_code as
    ''' on the product tables.
    ''' </summary>
    Protected Overrides Function CanDeleteRow(ai_targetRow As Integer) As Boolean

        If MyBase.CanDeleteRow(ai_targetRow) Then
            If TargetReport.GetItem(ai_targetRow, "closed") <> "1" Then
                'Do not delete row, just update the closed value, 1.
                Dim ls_catalogueId As String = TargetReport.GetItem(ai_targetRow, "pledgerid")
                Dim ls_sql As String = "update dba.pledger set closed = 1 where opco = ? and pledgerid = ?"
                AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(ls_sql, OperatingCompany, ls_catalogueId)
            End If

        End If

        Return False
    End Function
    Protected Overrides Sub OnFinished(e As EventArgs)
        MyBase.OnFinished(e)
        ' Copies each opco/pledgerid pair missing from pledger_xtra; ON EXISTING SKIP leaves
        ' existing rows unchanged, and the returned count is reported.
        Dim li_rows As Integer = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("BEGIN INSERT INTO dba.pledger_xtra ON EXISTING SKIP WITH AUTO NAME SELECT opco, pledgerid FROM dba.pledger; COMMIT; END;")
        MyBase.OnMessage($"Processed: {li_rows.ToString} rows in pledger_xtra.")
    End Sub
End Class
