' Sales order import: it gives the shared import engine the source and target report objects, a
' title and transaction from/to settings, and turns off catalogue priority checks. All comparison
' and writing is left to the base class.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Database


Public Class SalesOrdersImportItem
    Inherits SageImportItem

    Public Sub New(ao_connectionModule As ConnectionModule, app As App)
        MyBase.New(ao_connectionModule, app)
        MyBase.PerformCataloguePriorityChecks = false
    End Sub
    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_accimp_sage_salesorder_source", GetLibraryLocation(), GetSourceAppObject())
    End Function
    Public Overrides Function GetNewTargetReport() As DataStore
        Return New DataStore("d_accimp_sage_salesorder_target", GetLibraryLocation(), GetTargetAppObject())
    End Function
    Public Overrides Function GetTitle() As String
        Return "Sales Orders"
    End Function

    ''' <summary>
    ''' Uses the transaction-style settings, as the posted invoice import does.
    ''' </summary>
    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New TransactionsFromToImportItemSettings(AppObject)
    End Function
End Class
