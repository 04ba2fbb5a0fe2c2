' Carries pricing figures for one product reference within an operating company: price and cost
' with their base values, discount, tax and quantity. It is a plain property bag mapped by
' Newtonsoft.Json, with no logic of its own.
Imports Newtonsoft.Json

Namespace Models
    Public Class ProductPrice

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property OperatingCompanyCode As String

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property ProductReference As String

        ''' <summary>
        ''' Each Decimal? here stays Nothing when the JSON omits or nulls it. A missing price is
        ''' therefore distinct from a price of 0, and it is dropped again on output.
        ''' </summary>
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Price As Decimal?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property BasePrice As Decimal?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property CostPrice As Decimal?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property BaseCostPrice As Decimal?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Discount As Decimal?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property TaxValue As Decimal?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property TaxRate As Decimal?

        ''' <summary>
        ''' Unlike ProductPricingRequest.Quantity, this is Decimal?, so it can be absent and is then
        ''' left out of the serialized JSON.
        ''' </summary>
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Quantity As Decimal?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property TaxCode As String

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Description As String

    End Class
End Namespace
