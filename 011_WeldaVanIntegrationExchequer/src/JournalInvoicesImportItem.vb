''' <summary>
''' Journal invoice import taking all behaviour from InvoicesImportItem, changing only its title and
''' its settings, which carry the "SJI" prefix and the dtSJI document type.
''' </summary>
Public Class JournalInvoicesImportItem
    Inherits WeldaVan.Integration.Exchequer.InvoicesImportItem

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetTitle() As String

        Return "Journal Invoice"

    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings

        Return New TransactionsImportItemSettings("SJI", Enterprise04.TDocTypes.dtSJI, Me.AppObject)

    End Function
End Class
