' Configures the shared transactions import for sales credits. It supplies the credit source and
' target report definitions from the library location, a title, a log section, the credit
' from-range system option name and TransactionType.Credit. The base OperaTransactionsImportItem
' calls these overrides to drive the import.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Enumerations
Imports WeldaVan.PsSystemOptions

Public Class OperaCredit
    Inherits OperaTransactionsImportItem

    Private Const LOG_SECTION As String = "operacredits"
    ''' <summary>
    ''' System option name handed to the base import through GetAutoRangeSystemOptionName;
    ''' OperaInvoices returns the invoice option in the same place.
    ''' </summary>
    Private Const SYSTEMOPTION_INVOICE_FROMRANGE As String = "accimp fromrange credit"

#Region "Constructors"

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub
    Public Overrides Function GetNewSourceReport() As DataStore

        Dim ldw_report As New DataStore("d_accimp_opera_credit_source", GetLibraryLocation())
        Return ldw_report

    End Function

    Public Overrides Function GetNewTargetReport() As DataStore

        Dim ldw_report As New DataStore("d_accimp_opera_credit_target", GetLibraryLocation())
        Return ldw_report

    End Function

    Public Overrides Function GetTitle() As String

        Return "Sales Credits"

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
        Return TransactionType.Credit
    End Function

#End Region

End Class
