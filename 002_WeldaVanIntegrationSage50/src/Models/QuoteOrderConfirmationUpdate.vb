' Carries an order number, status id and ledger id for JSON serialization with Newtonsoft.Json,
' leaving out any string property that is Nothing.
Imports Newtonsoft.Json

Namespace Models
Public Class QuoteOrderConfirmationUpdate

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property OrderNumber As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property StatusId As Integer

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SalesLedgerOrderPlacedOnId As String

End Class
End Namespace
