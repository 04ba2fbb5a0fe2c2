' Describes the product categories import, reading from the main accounts connection into a CRM
' target report.
Imports WeldaVan.Import
Imports WeldaVanFramework.CRM.Integration
Imports WeldaVanFramework.Database

Public Class ProductCategoriesImportItem
    Inherits ImportItem

    Public Sub New()
        SourceConnectionModule = ConnectionModule.MainAccountsAbra
    End Sub

    Public Overrides Function GetTitle() As String
        Return "Product Categories"
    End Function

    Public Overrides Function GetNewSourceReport() As Report
        Dim reportName As String = "import_odbc_prodcateg"
        ' A company-specific source report is preferred: with OperatingCompany "north" it tries
        ' "north_import_odbc_prodcateg", and only a MethodFailureException falls back to the
        ' unprefixed name.
        Try
            Return New Report(OperatingCompany & "_" & reportName, LibraryList.ImportReportsViaOdbc)
        Catch ex As Sybase.DataWindow.MethodFailureException
            Return New Report(reportName, LibraryList.ImportReportsViaOdbc)
        End Try
    End Function

    Public Overrides Function GetNewTargetReport() As Report
        Return New Report("d_prospect_prodcatg", LibraryList.CRM, "Product Categories")
    End Function

End Class
