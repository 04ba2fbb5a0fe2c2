' Describes a currency record that Json.NET reads and writes. Every property carries
' NullValueHandling.Ignore, so any property left as Nothing is left out of the JSON that is
' written. Numeric and date fields are nullable, so a missing value stays distinct from zero.
Imports Newtonsoft.Json

Namespace Models
Public Class ForeignCurrency

    ''' <summary>
    ''' Keeping this attribute on each property means a partly filled instance serialises to just
    ''' the fields that were set.
    ''' </summary>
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
    Public Property LastUpdatedTimestamp As DateTime?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property LastUpdated As DateTime?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property LastUpdatedByUserId As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Created As DateTime?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CreatedByUserId As String

    ''' <summary>
    ''' Obsolete and HomeCurrency are held as nullable integers rather than Booleans, so they take
    ''' whatever integer the JSON carries.
    ''' </summary>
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


End Class
End Namespace
