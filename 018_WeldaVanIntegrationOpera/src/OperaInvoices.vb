' Configures the shared transactions import for sales invoices. It supplies the salesinvoice
' source and target report definitions from the library location, a title, a log section, the
' invoice from-range system option name and TransactionType.Invoice. OperaTransactionsImportItem
' calls these overrides to run the import.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.PsSystemOptions
Imports WeldaVan.Enumerations

Public Class OperaInvoices
    Inherits OperaTransactionsImportItem

    Private Const LOG_SECTION As String = "operainvoices"
    ''' <summary>
    ''' Despite the INVOICE part of the name that OperaCredit also uses, this is the invoice option,
    ''' which the base reads through GetAutoRangeSystemOptionName.
    ''' </summary>
    Private Const SYSTEMOPTION_INVOICE_FROMRANGE As String = "accimp fromrange invoice"

#Region "Constructors"

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetNewSourceReport() As DataStore

        Dim ldw_report As New DataStore("d_accimp_opera_salesinvoice_source", GetLibraryLocation())
        Return ldw_report

    End Function

    Public Overrides Function GetNewTargetReport() As DataStore

        Dim ldw_report As New DataStore("d_accimp_opera_salesinvoice_target", GetLibraryLocation())
        Return ldw_report

    End Function

    Public Overrides Function GetTitle() As String

        Return "Sales Invoices"

    End Function

#End Region

#Region "Properties"

    Protected Overrides Function GetAutoRangeSystemOptionName() As String
        Return SYSTEMOPTION_INVOICE_FROMRANGE
    End Function

    Protected Overrides Function GetLogSection() As String
        Return LOG_SECTION
    End Function

    Protected Overrides Function GetTransactionType() As TransactionType
        Return TransactionType.Invoice
    End Function

#End Region

End Class
