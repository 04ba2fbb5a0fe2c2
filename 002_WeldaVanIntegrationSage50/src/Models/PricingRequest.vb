' Request body that asks for prices of several products, given by reference and quantity, for one
' operating company and quote.
Imports Newtonsoft.Json

Namespace Models
    Public Class PricingRequest

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Products As List(Of ProductPricingRequest)

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property OperatingCompanyCode As String

        ''' <summary>
        ''' This is a value type and never Nothing, so the attribute cannot drop it: an unset
        ''' request sends 0.
        ''' </summary>
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property QuoteId As Integer

    End Class

    Public Class ProductPricingRequest

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property ProductReference As String

        ''' <summary>
        ''' This is a non-nullable Decimal, so it is always serialized, as 0 when unset.
        ''' </summary>
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Quantity As Decimal

    End Class
End Namespace
