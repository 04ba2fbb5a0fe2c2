' Imports Sage sales credit notes through fixed source and target DataWindow objects. Only inserts
' are allowed, including source-only inserts. It takes its date-range settings from
' TransactionsFromToImportItemSettings and clears the cost figures from every source row it
' serves.
Imports WeldaVan.Database
Imports WeldaVan.Import
Imports WeldaVan.DataWindow
Imports Sybase.DataWindow
Public Class OldSalesCreditsImportItem
    Inherits SageImportItem

    Public Sub New(ao_connectionModule As ConnectionModule, app As WeldaVan.App)
        MyBase.New(ao_connectionModule, app)
        PerformCataloguePriorityChecks = False
        ImportProperties = Import.ImportProperties.AllowInsert Or Import.ImportProperties.AllowSourceOnlyInsert
    End Sub

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        Return New WeldaVan.DataWindow.DataStore("d_accimp_sage_credit_source", GetLibraryLocation, GetSourceAppObject())
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Return New WeldaVan.DataWindow.DataStore("d_accimp_sage_credit_target", GetLibraryLocation, GetTargetAppObject())
    End Function

    Public Overrides Function GetTitle() As String
        Return "Sales Credits"
    End Function
    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New TransactionsFromToImportItemSettings(Me.AppObject)
    End Function

    Protected Overrides Function GetSourceColumnValue(ai_sourceRow As Integer, [as_column] As String) As String
        Dim ls_value As String
        ls_value = MyBase.GetSourceColumnValue(ai_sourceRow, [as_column])
        Select Case [as_column]
            ' Cost price and cost value come back as Nothing whatever Sage holds, so credits carry
            ' no cost figures to the target.
            Case "costprice", "costvalue"
                ls_value = Nothing
        End Select
        Return ls_value
    End Function
End Class
