' Imports purchase invoices from the Access data by comparing source and target DataStores, with
' catalogue priority checks off and the range taken from transaction from/to settings.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Integration

Public Class PurchaseInvoicesImportItem
    Inherits AccessImportItem

    Public Sub New(ByVal appObject As App, ao_connectionModule As Database.ConnectionModule)
        MyBase.New(appObject, ao_connectionModule)
        ' Turned off in the constructor so it applies before any run starts.
        Me.PerformCataloguePriorityChecks = False
    End Sub

    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_accimp_dimensions_purchaseinvoice_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        Return New DataStore("d_accimp_dimensions_purchaseinvoice_target", AccessFunctions.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetTitle() As String
        Return "Purchase Invoices"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New TransactionsFromToImportItemSettings(Me.AppObject, True)
    End Function
End Class
