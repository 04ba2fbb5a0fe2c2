' Sets up the division import for the customer ledger: its source report of missing customers is
' built from the installation's CRM library list, and it tells the base import that its ledger is
' the customer ledger.
Imports WeldaVan.Import.Common

Public Class ExchequerDivisionCustomerImport
    Inherits ExchequerDivisionImport

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub
    Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
        Using installationConfig = New Configuration.Installation(AppObject)
            Return New DataWindow.DataStore("d_divimport_missingcustomers", installationConfig.GetCrmLibraryList, AppObject)
        End Using
    End Function

    Public Overrides Function GetLedgerType() As DivisionImportLedger
        Return DivisionImportLedger.Customer
    End Function


End Class
