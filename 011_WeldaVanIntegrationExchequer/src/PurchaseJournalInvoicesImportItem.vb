' Reuses the purchase invoice import, changing only its title and settings so that it handles
' Exchequer PJI documents.
Option Strict On
Option Explicit On
Imports WeldaVan.Database
Imports Enterprise04

#Region "PurchaseJournalInvoicesImportItem"

Public Class PurchaseJournalInvoicesImportItem
    Inherits PurchaseInvoiceImportItem

#Region "Constructors"

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.new(appObject)
    End Sub

#End Region

#Region "Overridden Methods"

    Public Overrides Function GetTitle() As String
        Return "Purchase Journal Invoices"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        ' The "PJI" text and dtPJI name the same document type and must be kept in step.
        Return New TransactionsImportItemSettings("PJI", TDocTypes.dtPJI, MyBase.AppObject)
    End Function

#End Region

End Class

#End Region
