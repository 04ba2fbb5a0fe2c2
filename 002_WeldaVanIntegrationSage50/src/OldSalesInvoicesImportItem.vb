' Posted sales invoice import: it names the source and target report objects for the shared import
' engine and sets flags that allow column overrides, create date-times for dates and expect no
' header row in the source. Money columns become whole numbers before comparison. Cost columns are
' blanked, so they never take part in matching.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Database

Public Class OldSalesInvoicesImportItem
    Inherits SageImportItem

    Public Sub New(ao_connectionModule As ConnectionModule, app As App)
        MyBase.New(ao_connectionModule, app)
        MyBase.PerformCataloguePriorityChecks = false
        MyBase.ImportProperties = ImportProperties.AllowColumnValuesOverride + ImportProperties.CreateDateTimesForDates + ImportProperties.SourceNoHeaderRow
    End Sub
    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_accimp_sage_salesinvoice_source", GetLibraryLocation(), GetSourceAppObject())
    End Function
    Public Overrides Function GetNewTargetReport() As DataStore
        Return New DataStore("d_accimp_sage_salesinvoice_target", GetLibraryLocation(), GetTargetAppObject())
    End Function
    Public Overrides Function GetTitle() As String
        Return "Sales Invoices (Posted)"
    End Function
    ''' <summary>
    ''' Money columns are rounded to whole units away from zero, so "12.5" becomes 13 and "-12.5"
    ''' becomes -13. Any non-numeric text, including an empty value, becomes "0".
    ''' </summary>
    Protected Overrides Function GetSourceColumnValue(ai_sourceRow As Integer, as_column As String) As String
        Dim ls_column As String = MyBase.GetSourceColumnValue(ai_sourceRow, as_column)

        Select Case as_column
            Case "inv_price", "valuegross", "inv_linevalue", "basevalue", "basevaluegross"
                If IsNumeric(ls_column) Then
                    ls_column = Math.Round(CDec(ls_column), 0, MidpointRounding.AwayFromZero)
                Else
                    ls_column = "0"
                End If
            Case "costprice", "costvalue"
                ls_column = Nothing  'cost prices are only relative to the EX export they were included in, so there is no way to match them without using the same EX file
        End Select

        Return ls_column
    End Function
    ''' <summary>
    ''' Returns the transaction-style settings object, where the ledger and product imports use
    ''' plain from/to settings.
    ''' </summary>
    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New TransactionsFromToImportItemSettings(AppObject)
    End Function
End Class
