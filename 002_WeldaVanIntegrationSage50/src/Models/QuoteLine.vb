' Holds one quote line as a flat set of properties that Newtonsoft.Json writes to and reads from
' JSON, with no methods or logic of its own. Every property carries the same attribute. On output
' any Nothing value is dropped, and on input a JSON null is skipped, which leaves the property at
' its default. Most value fields are nullable, so a fresh instance serializes to just the two
' non-nullable keys, VatPercentage and TaxValue, each as zero. Figures that look derived, such as
' net, gross and margin, are only stored here, and nothing computes or checks them.
Imports Newtonsoft.Json
Namespace Models
''' <summary>
''' Each property name is used as its JSON key, so renaming one changes the wire format. The Ignore
''' setting drops only Nothing: an empty string is still written as "".
''' </summary>
Public Class QuoteLine
    ''' <summary>
    ''' With nullable Integer ids, Nothing and zero behave differently: QuoteId = Nothing leaves the
    ''' key out entirely, while QuoteId = 0 writes "QuoteId":0.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property QuoteId As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property LineId As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property OperatingCompanyCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ProductItemId As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Description As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Quantity As Integer?
    ''' <summary>
    ''' Price and the other Integer? amounts hold whole numbers only, so a fractional amount has to
    ''' go through the matching Decimal property, such as DecimalPrice.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Price As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Discount As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ExtendedDescription As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignCurrencyPrice As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CostPrice As Integer?
    ''' <summary>
    ''' These group settings are numbers rather than Boolean, so they are written as JSON numbers
    ''' and not as true or false.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property IsGroup As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SubTotalGroup As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property NewTableForGroup As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property NewPageForGroup As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property PriceWithGroup As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AlternateLineReference As String
    ''' <summary>
    ''' Sequence is Decimal? while the neighbouring count and flag fields are integers, so a value
    ''' such as 2.5 survives a round trip unchanged.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Sequence As Decimal?

    ''' <summary>
    ''' On reading, Newtonsoft by default matches JSON keys to these names without regard to case,
    ''' and it skips keys with no matching property rather than raising an error.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SalesAnalysis As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property QuantityType As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property QuantityDecimals As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property QuantityFactor As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AllowSplit As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Stocked As Integer?
    ''' <summary>
    ''' Nothing in this class applies SellDecimals, CostDecimals or QuantityDecimals to any amount;
    ''' they are carried as plain values for whatever reads them.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SellDecimals As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CostDecimals As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Pack As String
    ''' <summary>
    ''' Under Newtonsoft's default settings, dates are written in ISO 8601 form, and the Kind of
    ''' each Date decides whether an offset or "Z" is appended; an unset date is left out.
    ''' </summary>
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
    Public Property StatusFlag As String
    ''' <summary>
    ''' VatPercentage is a plain Decimal, not Decimal?, so the Ignore setting never applies here. It
    ''' is always written, and an unset value goes out as 0 instead of being left out.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property VatPercentage As Decimal
    ''' <summary>
    ''' TaxValue is a plain Integer, so it is always sent, as 0 when never set. A JSON null for this
    ''' key fails deserialization, and a missing key leaves it at 0.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property TaxValue As Integer
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property GroupTitle As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property UnitDescription As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property UseOverallDiscount As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property UseSettlementDiscount As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryDue As Date?
    ''' <summary>
    ''' Codes such as WarehouseCode and TaxCode are sent exactly as assigned, with no trimming, case
    ''' change or length check in this class.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property WarehouseCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property TaxCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SellPriceType As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property JobCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property JobAnalysisCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property LastEditContactId As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property PpeName As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property PpeDepartment As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property PurchaseCurrency As String
    ''' <summary>
    ''' PurchaseCost is Integer? beside PurchaseCostDecimals, and nothing here combines the two.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property PurchaseCost As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property PurchaseCostDecimals As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property PromotionId As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SupersededProductItemId As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Department As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignSellDecimals As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DelayHeaderUpdate As Integer?
    ''' <summary>
    ''' LockedOnWeb is Object, so its runtime type follows the incoming JSON. A number comes back as
    ''' a boxed Long or Double, true or false as Boolean, and text as String, or as Date when it
    ''' looks like a date under default settings. An object or array comes back as a JToken. Code
    ''' reading this property must check the type before casting.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property LockedOnWeb As Object
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property BackToBack As Integer?
    ''' <summary>
    ''' The Decimal values are separate properties from the Integer ones such as Quantity and Price.
    ''' Nothing in this class keeps the two in step, so a caller that sets one must set the other if
    ''' both are to agree.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalQuantity As Decimal?
    ''' <summary>
    ''' For example, Price = 12 with DecimalPrice = 12.5 sends both keys as they are, so a reader
    ''' sees 12 and 12.5 for the same line.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalPrice As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalForeignPrice As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalDiscountPercentage As Decimal?
    ''' <summary>
    ''' DecimalNetValue, DecimalGrossValue and DecimalTaxValue are not computed from quantity,
    ''' price, discount or VatPercentage; each holds only what was assigned or read.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalNetValue As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalForeignNetValue As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalCostPrice As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalTaxValue As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalGrossValue As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalCostValue As Decimal?
    ''' <summary>
    ''' The margin and markup figures are also stored values only. Setting MarginPercentage does not
    ''' update DecimalMargin or DecimalMarginValue, and setting those does not update
    ''' MarginPercentage.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalMargin As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property MarginPercentage As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalMarginValue As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalMarkup As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property MarkupPercentage As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalMarkupValue As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property PackId As String
    ''' <summary>
    ''' No check ties MinimumUnitQuantity to Quantity or DecimalQuantity; it is serialized on its
    ''' own like every other property.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property MinimumUnitQuantity As Integer?
    ''' <summary>
    ''' The nested object is left out when Nothing. When it is set, it follows its own members'
    ''' serialization settings, not the ones on this class.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ProductItem As ProductItem

End Class
End Namespace
