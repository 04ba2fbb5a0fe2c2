' Carries an opco, a sales ledger id, a currency code and a cancelled flag to COM clients. Code
' inside this assembly fills the object through the Friend setters, while COM clients can only
' read it through the getters.
Namespace CrmCore.Dialog
<ComClass(SalesLedgerForQuoteSelect.ClassId, SalesLedgerForQuoteSelect.InterfaceId, SalesLedgerForQuoteSelect.EventsId)> _
Public Class SalesLedgerForQuoteSelect

#Region "Com GUIDs Members"
    Public Const ClassId As String = "76436234-dfdd-481b-97c4-c064651b977f"

    Public Const InterfaceId As String = "f08b42bc-872f-49fe-8c71-4c8bdfe921c6"
    Public Const EventsId As String = "bb4634ad-f73a-499a-b44f-ef74848aba90"
#End Region

    'Member variables.
    Private _opco As String
    Private _sledgerId As String
    Private _currencyCode As String

    ''' <summary>
    ''' Defaults to False, so an object whose SetCancel was never called reports that it was not
    ''' cancelled.
    ''' </summary>
    Private _cancel As Boolean = False

    Friend Sub SetCancel(cancel As Boolean)
        _cancel = cancel
    End Sub

    Friend Sub SetProperties(opco As String, sledgerId As String, currencyCode As String)
        _opco = opco
        _sledgerId = sledgerId
        _currencyCode = currencyCode
    End Sub


#Region "Com Members"
    Public Function GetCancelled() As Boolean
        Return _cancel
    End Function

    Public Function GetOpco() As String
        Return _opco
    End Function

    Public Function GetSledgerId() As String
        Return _sledgerId
    End Function

    Public Function GetCurrencyCode() As String
        Return _currencyCode
    End Function

#End Region

End Class

End Namespace
