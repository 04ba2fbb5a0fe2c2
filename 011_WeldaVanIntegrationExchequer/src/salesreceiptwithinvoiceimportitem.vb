''' <summary>
''' Sales receipt with invoice import: it reuses the invoice import and only changes the title and
''' the transaction settings, which are bound to "SRI" and iSRI.
''' </summary>
Public Class SalesReceiptWithInvoiceImportItem
    Inherits InvoicesImportItem

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetTitle() As String
        Return "Sales Receipt with Invoice"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New TransactionsImportItemSettings("SRI", Enterprise04.TDocTypes.iSRI, Me.AppObject)
    End Function

End Class
