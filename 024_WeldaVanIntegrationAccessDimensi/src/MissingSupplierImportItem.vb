' Plugs supplier-specific choices into the DivisionImportItem base. The base asks for a ledger
' type, an access report and a settings object, and each override answers with the supplier value
' or a newly built object.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import.Common


''' <summary>
''' Missing-contact import for the supplier ledger. Unlike the customer variant, construction errors
''' here are not caught.
''' </summary>
Public Class MissingSupplierImportItem
    Inherits WeldaVan.Integration.AccessDimensions.DivisionImportItem

    Public Sub New(appObject As App)

        MyBase.New(appObject)

    End Sub

    Public Overrides Function GetLedgerType() As WeldaVan.Import.Common.DivisionImportLedger

        Return DivisionImportLedger.Supplier

    End Function


    Protected Overrides Function GetNewAccessReport() As DataStore

        ' Each call builds a new DataStore from the supplier report name, the Access library path
        ' and the shared AppObject.
        Return New DataStore("d_divimport_supplier_access",
                                 AccessFunctions.GetLibraryLocation(),
                                 AppObject)
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New WeldaVan.Integration.AccessDimensions.MissingXImportItemSettings(AppObject)
    End Function
End Class
