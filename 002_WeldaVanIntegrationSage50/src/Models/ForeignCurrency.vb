' Holds one currency record as a plain property bag that Newtonsoft.Json maps to and from JSON,
' with no behaviour of its own. Every property is a String or a nullable value and carries
' NullValueHandling.Ignore. An object that is only partly filled therefore serializes to just the
' fields that were set, and a JSON null leaves the property at Nothing.
Imports Newtonsoft.Json

Namespace Models
    Public Class ForeignCurrency
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property OperatingCompanyCode As String

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property CurrencyCode As String

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Description As String

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Decimals As Integer?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property CurrencyRate As Integer?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Multiply As Integer?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Mask As String

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property LastUpdatedTimestamp As Date?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property LastUpdated As Date?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property LastUpdatedByUserId As String

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Created As Date?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property CreatedByUserId As String

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Obsolete As Integer?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property HomeCurrency As Integer?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property IsoCode As String

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property RoundingMethod As Integer?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Sequence As Integer?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property CacheId As String

        ''' <summary>
        ''' Like every other property here, this one is left out of the JSON output when it is
        ''' Nothing.
        ''' </summary>
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property AccountsId As String

    End Class
End Namespace
