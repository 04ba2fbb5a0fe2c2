' Imports the purchase ledger from the Access data, matching source and target rows on customsort
' with both reports treated as already ordered and catalogue priority checks off. A ledger row the
' base would delete is closed rather than removed. After the run, each pledger row lacking a
' pledger_xtra row gets one, and the count is reported.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Integration

Public Class PurchaseLedgerImportItem
    Inherits AccessImportItem

    Public Sub New(ByVal appObject As App, ao_connectionModule As Database.ConnectionModule)
        MyBase.New(appObject, ao_connectionModule)
        Me.PerformCataloguePriorityChecks = False

        Me.SetTargetPrimaryKeys("customsort")
    End Sub

    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_accimp_dimensions_pledger_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        Return New DataStore("d_accimp_dimensions_pledger_target", AccessFunctions.GetLibraryLocation(), Me.AppObject)
    End Function

    Protected Overrides ReadOnly Property SourceAlreadySorted() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function GetTitle() As String
        Return "Purchase Ledger"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New FromToImportItemSettings(Me.AppObject)
    End Function

    ''' <summary>
    ''' Always returns False so no ledger row is deleted. When the base permits deletion and closed
    ''' is not "1", the row is closed in dba.pledger, keyed by opco (not opco_code as in the product
    ''' tables) and pledgerid.
    ''' </summary>
    Protected Overrides Function CanDeleteRow(ByVal ai_targetRow As Integer) As Boolean
        If MyBase.CanDeleteRow(ai_targetRow) Then
            Dim ls_closed As String = Me.TargetReport.GetItem(ai_targetRow, "closed")
            If ls_closed <> "1" Then
                Dim ls_pledgerID As String = Me.TargetReport.GetItem(ai_targetRow, "pledgerid")
                Dim ls_sql As String = "update dba.pledger set closed = 1 where opco = ? and pledgerid = ?"

                Me.AppObject.GetConnectionFactory.GetConnectionManager.ExecuteNonQuery(ls_sql, Me.OperatingCompany, ls_pledgerID)
            End If
        End If
        Return False
    End Function

    Protected Overrides Sub OnFinished(ByVal e As System.EventArgs)
        MyBase.OnFinished(e)

        Dim pli_rows As Integer
        ' ON EXISTING SKIP keeps existing xtra rows, so repeated runs only add rows for new ledger
        ' entries.
        pli_rows = Me.AppObject.GetConnectionFactory.GetConnectionManager.ExecuteNonQuery("BEGIN INSERT INTO dba.pledger_xtra ON EXISTING SKIP WITH AUTO NAME SELECT opco, pledgerid FROM dba.pledger; COMMIT; END;")
        OnMessage("Processed: " & pli_rows.ToString & " rows in " & "pledger_xtra" & ".")
    End Sub
End Class
