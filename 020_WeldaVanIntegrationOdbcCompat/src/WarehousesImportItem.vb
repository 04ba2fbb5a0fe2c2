' Describes the warehouses import, read through the main accounts connection and written to the
' CRM warehouse report, keeping the base settings and catalogue checks.
Imports WeldaVan.Import
Imports WeldaVanFramework.CRM.Integration
Imports WeldaVanFramework.Database

Public Class WarehousesImportItem
    Inherits ImportItem

    Public Sub New()
        SourceConnectionModule = ConnectionModule.MainAccountsAbra
    End Sub

    Public Overrides Function GetTitle() As String
        Return "Warehouses"
    End Function

    Public Overrides Function GetNewSourceReport() As Report
        Dim reportName As String = "import_odbc_warehouse"
        ' Company-prefixed name first, then the bare "import_odbc_warehouse" if construction
        ' raises MethodFailureException.
        Try
            Return New Report(OperatingCompany & "_" & reportName, LibraryList.ImportReportsViaOdbc)
        Catch ex As Sybase.DataWindow.MethodFailureException
            Return New Report(reportName, LibraryList.ImportReportsViaOdbc)
        End Try
    End Function

    Public Overrides Function GetNewTargetReport() As Report
        Return New Report("d_import_warehouse_prospect", LibraryList.CRM, "Warehouses")
    End Function

End Class
