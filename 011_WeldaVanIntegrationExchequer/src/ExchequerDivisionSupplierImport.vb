' Supplies the supplier side of the Exchequer division import. Its ledger type makes the shared
' code read supplier ids from pledgerid and query supplier records, and source rows come from the
' "d_divimport_missingsuppliers" store in the CRM library list.
Imports WeldaVan.App
Imports WeldaVan.DataWindow
Imports WeldaVan.Configuration
Imports WeldaVan.Import.Common

Public Class ExchequerDivisionSupplierImport
    Inherits ExchequerDivisionImport

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetLedgerType() As DivisionImportLedger
        Return DivisionImportLedger.Supplier
    End Function

    Public Overrides Function GetNewSourceReport() As DataStore
        Using lo_Install As New Installation(AppObject)
            GetNewSourceReport = New DataStore("d_divimport_missingsuppliers", lo_Install.GetCrmLibraryList, AppObject)
        End Using
    End Function

End Class
