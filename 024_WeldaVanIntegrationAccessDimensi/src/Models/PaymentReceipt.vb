' Defines the JSON shapes of two records serialised with Newtonsoft.Json. In PaymentReceipt every
' property is either a reference type or a Nullable value type and is marked to be omitted when
' null. An object with only a few properties set therefore serialises to just those members. When
' a receipt is deserialised, any member missing from the JSON stays Nothing.
Imports Newtonsoft.Json

Namespace Models
    ''' <summary>
    ''' A CRM card payment receipt (OData set PaymentReceipts), with the members ReceiptFactory reads and patches.
    ''' Nulls are left out, so a patch carries only what is set.
    ''' </summary>
    Public Class PaymentReceipt
        ''' <summary>
        ''' The attribute changes only null handling: a set Status of 0 or a Value of 0.00 is still
        ''' written, and only an unset value is left out.
        ''' </summary>
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property PaymentId As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property ReceiptTransactionReference As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property SalesLedgerId As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property QuoteId As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property CardTransactionRef As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property CardTransactionDate As Date?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property IsoCurrency As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Status As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Value As Decimal?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property GeneralLedgerCode As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property TypeId As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property CardAuthorisationCode As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property CardTransactionInfo As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property OperatingCompanyCode As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property DefaultJobCode As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property DefaultJobAnalysis As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property CustomerReference As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property OrderNumber As String
    End Class

    ''' <summary>
    ''' The ledger code of a payment type in a currency (OData set PaymentTypeCurrencies).
    ''' </summary>
    Public Class PaymentTypeCurrency
        ''' <summary>
        ''' These properties have no NullValueHandling attribute, so under the serializer's default
        ''' settings a null member is written out as null rather than omitted.
        ''' </summary>
        Public Property TypeCode As String
        Public Property OperatingCompanyCode As String
        Public Property CurrencyCode As String
        Public Property GeneralLedgerCode As String
    End Class
End Namespace
