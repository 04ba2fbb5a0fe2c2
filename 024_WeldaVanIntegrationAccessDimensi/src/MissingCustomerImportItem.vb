' Imports contacts for customer-ledger divisions. It fixes the ledger type to Customer, supplies
' the Access customer report that DivisionImportItem retrieves contacts from, and uses
' MissingXImportItemSettings for its settings.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import.Common

Public Class MissingCustomerImportItem
    Inherits WeldaVan.Integration.AccessDimensions.DivisionImportItem

    Public Sub New(appObject As App)

        MyBase.New(appObject)

    End Sub


    Public Overrides Function GetLedgerType() As WeldaVan.Import.Common.DivisionImportLedger

        Return DivisionImportLedger.Customer

    End Function


    ''' <summary>
    ''' If construction fails, the error goes to OnError and Nothing is returned instead of a
    ''' report.
    ''' </summary>
    Protected Overrides Function GetNewAccessReport() As DataStore

        Try

            Return New DataStore("d_divimport_customer_access",
                                 AccessFunctions.GetLibraryLocation(),
                                 AppObject)

        Catch ex As Exception

            OnError(ex)
            Return Nothing

        End Try

    End Function


    ''' <summary>
    ''' Same pattern: a failure is reported and Nothing is returned.
    ''' </summary>
    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings

        Try
            Return New WeldaVan.Integration.AccessDimensions.MissingXImportItemSettings(AppObject)
        Catch ex As Exception

            OnError(ex)
            Return Nothing

        End Try

    End Function

End Class
