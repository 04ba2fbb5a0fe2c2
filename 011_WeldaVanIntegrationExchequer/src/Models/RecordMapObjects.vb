' Plain data classes shaped for Newtonsoft.Json: a payment receipt record, a mapping from payment
' type and currency to a general ledger code, and a product item. They hold no logic or shared
' state, so how they serialize comes only from the attributes on each property. Most properties
' tell the serializer to leave out null values, so partly filled objects produce JSON with only
' the fields that were set.
Imports Newtonsoft.Json

Namespace Models
    ''' <summary>
    ''' Every property here ignores nulls on serialization, and the numeric and date properties are
    ''' nullable, so an unset PaymentId or Created is left out rather than written as 0 or the
    ''' minimum date; for example, a receipt with only SalesLedgerId and Value set serializes to a
    ''' two-field object.
    ''' </summary>
    Public Class PaymentReceipt
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property PaymentId As Integer?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property ReceiptTransactionReference
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property SalesLedgerId As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property QuoteId As Integer?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property CardAuthorisationCode As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property CardTransactionRef As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property CardTransactionDate As Date?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property CardTransactionInfo As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property IsoCurrency As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Status As Integer?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property CustomerReference As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property OperatingCompanyCode As String
        ''' <summary>
        ''' Being nullable lets an absent amount stay out of the JSON instead of reading as zero.
        ''' </summary>
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Value As Decimal?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property OrderNumber As String

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property DefaultJobCode As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property DefaultJobAnalysis As String

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Created As Date?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property CreatedByUserId As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property LastUpdated As Date?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property LastUpdatedByUserId As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property LastUpdatedTimestamp As Date?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property GeneralLedgerCode As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property GeneralLedgerType As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property TypeId As String

    End Class
    ''' <summary>
    ''' No property carries NullValueHandling.Ignore, so under the serializer's default settings a
    ''' null field is written as an explicit JSON null.
    ''' </summary>
    Public Class PaymentTypeCurrency
        Public Property TypeCode As String
        Public Property OperatingCompanyCode As String
        Public Property CurrencyCode As String
        Public Property GeneralLedgerCode As String
        Public Property GeneralLedgerType As String
    End Class

    ''' <summary>
    ''' An item with only Department set serializes without a ProductItemId key.
    ''' </summary>
    Public Class ProductItem
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Department As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property ProductItemId As String
    End Class
End Namespace
