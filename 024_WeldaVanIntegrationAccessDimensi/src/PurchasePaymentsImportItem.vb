' Imports purchase payments from the Access data as an insert-only run keyed on invoiceno, with
' deletes flagged off, catalogue priority checks off and transaction from/to settings.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Integration

Public Class PurchasePaymentsImportItem
    Inherits AccessImportItem

    Public Sub New(ByVal appObject As App, ao_connectionModule As Database.ConnectionModule)
        MyBase.New(appObject, ao_connectionModule)
        Me.PerformCataloguePriorityChecks = False
        Me.ImportType = ImportType.INSERT_ONLY
        Me.SetTargetPrimaryKeys("invoiceno")
        ' Assigned rather than combined, so any flags the base constructor set are replaced by
        ' DELETE_DISABLED alone.
        Me.ImportProperties = ImportProperties.DELETE_DISABLED
    End Sub

    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_accimp_dimensions_purchasepayments_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        Return New DataStore("d_accimp_dimensions_purchasepayments_target", AccessFunctions.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetTitle() As String
        Return "Purchase Payments"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New TransactionsFromToImportItemSettings(Me.AppObject, True)
    End Function
End Class
