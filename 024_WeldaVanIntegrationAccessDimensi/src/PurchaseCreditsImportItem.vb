' Supplies the base access import with the source and target DataStore layouts, title and settings
' for purchase credits.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Integration

''' <summary>
''' Purchase credits import. It uses the default keys and import properties, with catalogue priority
''' checks off.
''' </summary>
Public Class PurchaseCreditsImportItem
    Inherits AccessImportItem

    Public Sub New(ByVal appObject As App, ao_connectionModule As Database.ConnectionModule)
        ' The base constructor runs first, so the flag set next replaces whatever value it leaves.
        MyBase.New(appObject, ao_connectionModule)
        Me.PerformCataloguePriorityChecks = False
    End Sub

    Public Overrides Function GetNewSourceReport() As DataStore
        ' Each call builds a new DataStore from the library location, so callers never share one
        ' instance.
        Return New DataStore("d_accimp_dimensions_purchasecredit_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        Return New DataStore("d_accimp_dimensions_purchasecredit_target", AccessFunctions.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetTitle() As String
        Return "Purchase Credits"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        ' Each call returns a new settings object bound to the same application object.
        Return New TransactionsFromToImportItemSettings(Me.AppObject, True)
    End Function
End Class
