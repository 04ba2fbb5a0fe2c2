' Describes one currency as JSON-mapped data, with display fields, rate and rounding settings,
' flags and audit stamps. Every property is nullable and marked NullValueHandling.Ignore. A partly
' filled object serializes to only the keys that were set, and null values in incoming JSON leave
' the property as it was.
Namespace Models
    Public Class ForeignCurrency

        ''' <summary>
        ''' Empty constructor that leaves all properties Nothing. Newtonsoft.Json can call it when
        ''' it builds an instance from JSON.
        ''' </summary>
        Public Sub New()

        End Sub

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property OperatingCompanyCode As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property CurrencyCode As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Description As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Decimals As Integer?

        ''' <summary>
        ''' Integer? holds whole numbers only, so CurrencyRate and Multiply cannot carry a
        ''' fractional rate in this object.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property CurrencyRate As Integer?

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Multiply As Integer?

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Mask As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property LastUpdatedTimestamp As Date?

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property LastUpdated As Date?

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property LastUpdatedByUserId As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Created As Date?

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property CreatedByUserId As String

        ''' <summary>
        ''' Obsolete and HomeCurrency are Integer? rather than Boolean, so whatever numeric flag
        ''' value the JSON carries is kept as a number.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Obsolete As Integer?

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property HomeCurrency As Integer?

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property IsoCode As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property RoundingMethod As Integer?

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Sequence As Integer?

        ''' <summary>
        ''' Plain string with no parsing here. Like the other properties, it is left out of the
        ''' output when Nothing.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property CacheId As String

    End Class
End Namespace
