' Describes the VAT rates import: main accounts connection as source, a CRM report as target, and
' catalogue priority checks off.
Imports WeldaVan.Import
Imports WeldaVanFramework.CRM.Integration
Imports WeldaVanFramework.Database

Public Class VatRatesImportItem
    Inherits ImportItem

    Public Sub New()
        ' Disabled here, as in the ledger and VAT country items.
        PerformCataloguePriorityChecks = False
        SourceConnectionModule = ConnectionModule.MainAccountsAbra
    End Sub

    Public Overrides Function GetTitle() As String
        Return "VAT Rates"
    End Function

    Public Overrides Function GetNewSourceReport() As Report
        Dim reportName As String = "import_odbc_vatrate"
        ' Tries the operating company's own variant first, e.g. "north_import_odbc_vatrate", and
        ' falls back to "import_odbc_vatrate" only on MethodFailureException.
        Try
            Return New Report(OperatingCompany & "_" & reportName, LibraryList.ImportReportsViaOdbc)
        Catch ex As Sybase.DataWindow.MethodFailureException
            Return New Report(reportName, LibraryList.ImportReportsViaOdbc)
        End Try
    End Function

    Public Overrides Function GetNewTargetReport() As Report
        Return New Report("d_import_vatrate_prospect", LibraryList.CRM, "VAT Rates")
    End Function

End Class
