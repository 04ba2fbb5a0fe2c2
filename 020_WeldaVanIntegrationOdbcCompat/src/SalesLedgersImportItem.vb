' Describes the sales ledger import: it reads through the sales accounts connection, disables
' catalogue priority checks and swaps in from-to settings, targeting the CRM sales ledger report.
Imports WeldaVan.Import
Imports WeldaVanFramework.CRM.Integration
Imports WeldaVanFramework.Database

Public Class SalesLedgersImportItem
    Inherits ImportItem

    Public Sub New()
        PerformCataloguePriorityChecks = False
        SourceConnectionModule = ConnectionModule.SalesAccountsAbra
    End Sub

    Public Overrides Function GetTitle() As String
        Return "Sales Ledgers"
    End Function

    Public Overrides Function GetNewSourceReport() As Report
        Dim reportName As String = "import_odbc_sledger"
        ' The company-prefixed report wins when it can be built; only MethodFailureException
        ' triggers the unprefixed fallback, so other errors still reach the caller.
        Try
            Return New Report(OperatingCompany & "_" & reportName, LibraryList.ImportReportsViaOdbc)
        Catch ex As Sybase.DataWindow.MethodFailureException
            Return New Report(reportName, LibraryList.ImportReportsViaOdbc)
        End Try
    End Function

    Public Overrides Function GetNewTargetReport() As Report
        Return New Report("d_import_sledger_prospect", LibraryList.CRM, "Sales Ledgers")
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New FromToImportItemSettings()
    End Function

End Class
