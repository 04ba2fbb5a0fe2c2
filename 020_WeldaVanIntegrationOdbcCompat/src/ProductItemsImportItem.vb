' Describes the products import: source rows come from the main accounts connection and go to the
' CRM product item report, with a from-to settings object in place of the base one.
Imports WeldaVan.Import
Imports WeldaVanFramework.CRM.Integration
Imports WeldaVanFramework.Database

Public Class ProductItemsImportItem
    Inherits ImportItem

    Public Sub New()
        SourceConnectionModule = ConnectionModule.MainAccountsAbra
    End Sub

    Public Overrides Function GetTitle() As String
        Return "Products"
    End Function

    Public Overrides Function GetNewSourceReport() As Report
        Dim reportName As String = "import_odbc_proditem"
        ' Tries the company-prefixed report name first; a MethodFailureException falls back to the
        ' plain name, while other exceptions propagate to the caller.
        Try
            Return New Report(OperatingCompany & "_" & reportName, LibraryList.ImportReportsViaOdbc)
        Catch ex As Sybase.DataWindow.MethodFailureException
            Return New Report(reportName, LibraryList.ImportReportsViaOdbc)
        End Try
    End Function

    Public Overrides Function GetNewTargetReport() As Report
        Return New Report("d_prospect_proditem", LibraryList.CRM, "Products")
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New FromToImportItemSettings()
    End Function

End Class
