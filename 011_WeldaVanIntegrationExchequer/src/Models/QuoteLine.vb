' Holds one quote line as a plain data record that is exchanged as JSON through Newtonsoft.Json.
' Every property carries NullValueHandling.Ignore. When the line is serialized, any property
' holding Nothing is left out of the output. When it is deserialized, a JSON null is skipped and
' the property keeps its default. The class has no logic, so nothing keeps paired fields such as
' Price and DecimalPrice in step: callers fill and read each one separately. A nested ProductItem
' can travel with the line.
Imports Newtonsoft.Json

Namespace Models
''' <summary>
''' The class has only an implicit parameterless constructor, which Json.NET uses to create the
''' instance before it sets properties. No property sets a PropertyName, so each JSON key is the
''' property name as the serializer's contract resolver maps it.
''' </summary>
Public Class QuoteLine
    ''' <summary>
    ''' Ids are nullable so an unset value is left out of the JSON instead of being sent as 0. For
    ''' example, a line built without a QuoteId produces no QuoteId key at all.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property QuoteId As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property LineId As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property OperatingCompanyCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property ProductItemId As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property Description As String
    ''' <summary>
    ''' Quantity and the other Long? amounts take whole numbers only. A JSON number outside the Long
    ''' range makes deserialization fail rather than being clamped.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property Quantity As Long?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property Price As Long?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property Discount As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property ExtendedDescription As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property ForeignCurrencyPrice As Long?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property CostPrice As Long?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property IsGroup As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property SubTotalGroup As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property NewTableForGroup As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property NewPageForGroup As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property PriceWithGroup As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property AlternateLineReference As String
    ''' <summary>
    ''' Being Decimal?, Sequence keeps fractional ordering values such as 1.5 exactly, with no
    ''' binary rounding.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property Sequence As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property QuantityType As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property QuantityDecimals As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property QuantityFactor As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property AllowSplit As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property Stocked As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property SellDecimals As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property CostDecimals As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property Pack As String
    ''' <summary>
    ''' Json.NET reads date strings into these Date? fields. Time-zone handling follows the
    ''' serializer's DateTimeZoneHandling setting, not anything set in this class.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property LastUpdatedTimestamp As Date?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property LastUpdated As Date?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property LastUpdatedByUserId As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property Created As Date?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property CreatedByUserId As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property StatusFlag As String
    ''' <summary>
    ''' VatPercentage is not nullable, so the Ignore setting never removes it on output: it is
    ''' always written, as 0 if never set. On input, a JSON null is skipped rather than raising a
    ''' conversion error, and the property stays 0.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property VatPercentage As Decimal
    ''' <summary>
    ''' TaxValue is a non-nullable Long, so it behaves like VatPercentage. It is always present in
    ''' the output and defaults to 0 when the key is absent or null. It is therefore distinct from
    ''' DecimalTaxValue, which is left out when Nothing.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property TaxValue As Long
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property GroupTitle As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property UnitDescription As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property UseOverallDiscount As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property UseSettlementDiscount As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property DeliveryDue As Date?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property WarehouseCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property TaxCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property SellPriceType As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property JobCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property JobAnalysisCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property LastEditContactId As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property PpeName As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property PpeDepartment As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property PurchaseCurrency As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property PurchaseCost As Long?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property PurchaseCostDecimals As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property PromotionId As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property SupersededProductItemId As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property Department As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property ForeignSellDecimals As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property DelayHeaderUpdate As Integer?
    ''' <summary>
    ''' LockedOnWeb is typed Object, so its runtime type depends on the incoming JSON. Json.NET
    ''' stores a primitive (such as Boolean, Long or String) for a scalar value and a JToken
    ''' (JObject or JArray) for structured values. Code reading it must check the type before
    ''' casting.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property LockedOnWeb As Object
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property BackToBack As Integer?
    ''' <summary>
    ''' The Decimal? fields hold fractional quantities, prices and values exactly. They are
    ''' independent of the Long? and Integer? fields above, and nothing in this class converts
    ''' between the two sets.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property DecimalQuantity As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property DecimalPrice As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property DecimalForeignPrice As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property DecimalDiscountPercentage As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property DecimalNetValue As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property DecimalForeignNetValue As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property DecimalCostPrice As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property DecimalTaxValue As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property DecimalGrossValue As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property DecimalCostValue As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property DecimalMargin As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property MarginPercentage As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property DecimalMarginValue As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property DecimalMarkup As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property MarkupPercentage As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property DecimalMarkupValue As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property PackId As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property MinimumUnitQuantity As Long?
    ''' <summary>
    ''' When present, the nested ProductItem is serialized recursively, and its own attributes
    ''' decide how its members are written. A line with ProductItem left as Nothing sends no
    ''' ProductItem key.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)> Public Property ProductItem As ProductItem
End Class
End Namespace
