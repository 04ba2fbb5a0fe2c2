' Imports historical sales payments with the transaction from/to settings. The constructor
' switches the import to the DeleteSelection type and makes invoiceno the target key. It also sets
' blank rows not to be imported.
Imports WeldaVan.DataWindow

Public Class SalesPaymentsHistoryImportItem
    Inherits SageImportItem

    Dim io_nullDate As Date = Date.MinValue

    Public Sub New(ao_connectionModule As Database.ConnectionModule, app As App)
        MyBase.New(ao_connectionModule, app)
        PerformCataloguePriorityChecks = False
		ImportType = Import.ImportType.DeleteSelection
        SetTargetPrimaryKeys({"invoiceno"})
        ' This assignment replaces any import properties the base constructor set, leaving
        ' BlankRowsNotImported as the only one.
        ImportProperties = Import.ImportProperties.BlankRowsNotImported
    End Sub

    Public Overrides Function GetNewSourceReport() As DataStore

        Return New DataStore("d_accimp_sage_salespayments_history_source2", SageImportItem.GetLibraryLocation(), GetSourceAppObject())
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore

        Return New DataStore("d_accimp_sage_salespayments_history_target", SageImportItem.GetLibraryLocation(), GetTargetAppObject())
    End Function

    Public Overrides Function GetTitle() As String
        Return "Sales Payments (Historical)"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New TransactionsFromToImportItemSettings(AppObject)
    End Function

    ''' <summary>
    ''' The cast succeeds only while the settings come from GetNewIntegrationItemSettings; callers
    ''' holding a base-typed reference get the untyped base method.
    ''' </summary>
    Public Shadows Function GetIntegrationItemSettings() As TransactionsFromToImportItemSettings
        Return CType(MyBase.GetIntegrationItemSettings(), TransactionsFromToImportItemSettings)
    End Function


End Class
