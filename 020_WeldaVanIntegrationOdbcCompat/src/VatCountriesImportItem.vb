' Describes the VAT countries import from the main accounts connection into the CRM, with
' catalogue priority checks disabled and the inherited settings object.
Imports WeldaVan.Import
Imports WeldaVanFramework.CRM.Integration
Imports WeldaVanFramework.Database

Public Class VatCountriesImportItem
    Inherits ImportItem

    Public Sub New()
        PerformCataloguePriorityChecks = False
        SourceConnectionModule = ConnectionModule.MainAccountsAbra
    End Sub

    Public Overrides Function GetTitle() As String
        Return "VAT Countries"
    End Function

    Public Overrides Function GetNewSourceReport() As Report
        Dim reportName As String = "import_odbc_vatcountry"
        ' A MethodFailureException on the company-prefixed name, such as
        ' "north_import_odbc_vatcountry", retries with the plain name; other exceptions are not
        ' caught.
        Try
            Return New Report(OperatingCompany & "_" & reportName, LibraryList.ImportReportsViaOdbc)
        Catch ex As Sybase.DataWindow.MethodFailureException
            Return New Report(reportName, LibraryList.ImportReportsViaOdbc)
        End Try
    End Function

    Public Overrides Function GetNewTargetReport() As Report
        Return New Report("d_import_vatcountry_prospect", LibraryList.CRM, "VAT Countries")
    End Function

End Class
