''' <summary>
''' Sales refund import: it reuses the sales credit import and only changes the title and the
''' transaction settings, which are bound to "SRF" and iSRF.
''' </summary>
Public Class SalesRefundImportItem
    Inherits SalesCreditImportItem

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetTitle() As String
        Return "Sales Refunds"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New TransactionsImportItemSettings("SRF", Enterprise04.TDocTypes.iSRF, Me.AppObject)
    End Function

End Class
