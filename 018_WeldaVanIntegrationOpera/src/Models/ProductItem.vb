' Defines a product record as a flat set of optional properties that Newtonsoft.Json maps to and
' from JSON, by property name unless serializer settings change the naming. Every member carries
' the same attribute, which drops null values. A serialized item therefore contains only the
' fields that were set, and on reading, a JSON null leaves the property at whatever value it
' already holds. Nullable value types let an absent number, flag or date stay Nothing instead of
' becoming zero or the minimum date. The one non-nullable member is the exception.
Imports Newtonsoft.json

Namespace Models
''' <summary>
''' The class is a plain property bag with no constructor or logic. A new instance starts with every
''' property Nothing and UnitWeightDecimals at 0, and the serializer or caller code fills it in.
''' Nothing here checks that fields agree with one another.
''' </summary>
Public Class ProductItem
    ''' <summary>
    ''' NullValueHandling.Ignore means a property left as Nothing is not written at all. For
    ''' example, an item with only OperatingCompanyCode and ProductItemId set serializes to an
    ''' object with just those two keys. When deserializing, a null token is skipped instead of
    ''' assigned, which matters if an existing instance is being populated.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property OperatingCompanyCode As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ProductItemId As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Description As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CategoryId As String

    ''' <summary>
    ''' Because this is Integer?, the price is written only when it has a value. A value of 0 is
    ''' still written, since Ignore drops only Nothing and not zero.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SellingPrice As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DiscountMatrixId As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Sequence As Integer?

    ''' <summary>
    ''' Flag-like members such as this one are integers rather than Boolean, so they travel as JSON
    ''' numbers. Nothing stays distinct from 0, so "not sent" and "sent as 0" remain different
    ''' states.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Obsolete As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CostPrice As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ExtendedDescription As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property QuantityType As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property QuantityDecimal As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property QuantityFactor As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AllowSplit As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Stocked As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SellDecimals As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CostDecimals As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Pack As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AlternateReference1 As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AlternateReference2 As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AlternateReference3 As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AlternateReference4 As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property InternalNotes As String

    ''' <summary>
    ''' Dates are Date? so that an unset timestamp is omitted. A non-nullable Date would default to
    ''' the minimum date value and always be written.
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
    Public Property AllowLineDiscount As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AllowOverallDiscount As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AllowSettlementDiscount As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SalePrice As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property NextPrice As Integer?

    ''' <summary>
    ''' SaleFrom and SaleTo are separate optional dates. Nothing here requires both to be set, or
    ''' SaleFrom to come before SaleTo.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SaleFrom As Date?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SaleTo As Date?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property NextPriceStart As Date?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property VatCode As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property UnitDescription As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property PurchaseAnalysis As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SalesAnalysis As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Warranty As Integer?

    ''' <summary>
    ''' This property is typed as Object, so any JSON token is accepted. After deserialization it
    ''' holds whatever runtime type Json.NET picks for that token, such as a primitive, or a JToken
    ''' for objects and arrays. Code reading it must test its type before use.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property WarrantyDefault As Object

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DefaultWarehouse As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property UnitWeight As Integer?

    ''' <summary>
    ''' Unlike its neighbours, this is a non-nullable Integer, so the null-ignoring attribute never
    ''' omits it. A fresh item serializes it as 0. An incoming JSON null is skipped, leaving the
    ''' property at 0 or at its current value.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property UnitWeightDecimals As Integer

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property UnitWeightDescription As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property UnitVolume As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property UnitVolumeDecimals As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property UnitVolumeDescription As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Type As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property WebCatalog As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property WebProductReference As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property WebDescription As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property WebExtendedDescription As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property WebAllowSplit As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property HazardousSubstance As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DateNextAvailable As Date?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property QuantityAvailable As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Barcode As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ParentProductId As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property VariationDescription As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Specification As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SystemObjectsKey As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property PurchaseCurrencyId As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property PurchaseCostPrice As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property PurchaseCostDecimals As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CatalogueCode As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CatalogueReference As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Manufacturer As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ManufacturerReference As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property TemplateProductItemId As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property IsTemplate As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property BinLocation As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CostCentre As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Department As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property WebValidation As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryChargeType As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ExcludeFromOverallPromotion As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DefaultSupersededBy As String

    ''' <summary>
    ''' Decimal? members hold fractional values as decimal rather than binary floating point. For
    ''' example, 0.1 read from JSON stays exactly 0.1 here.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SupersededQuantityRatio As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SupersededQuantityMultiply As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SearchTerms As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ImageVersion As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ImageName As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalTotalAvailable As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property RestrictionId As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property PackId As Integer?

    ''' <summary>
    ''' This minimum is only stored. Nothing in the class compares it against any quantity field.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property MinimumUnitQuantity As Decimal?

    ''' <summary>
    ''' Several prices and quantities appear both as an Integer? member and as a Decimal-prefixed
    ''' Decimal? member, for example CostPrice and DecimalCostPrice, or QuantityAvailable and
    ''' DecimalQuantityAvailable. They are independent properties, and nothing here keeps each pair
    ''' in step, so code that sets one must set the other itself if both are expected.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalCostPrice As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalSellingPrice As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalPurchaseCostPrice As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalQuantityAvailable As Decimal?

    ''' <summary>
    ''' The preseason quantities are separate optional values. Each is omitted on output unless set,
    ''' just like the ordinary quantity fields above.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property QuantityAvailablePreseason As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property TotalAvailablePreseason As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property QuantityOvercommitted As Decimal?

    ''' <summary>
    ''' As with every other member, leaving this Nothing removes it from the output. A sender
    ''' therefore cannot transmit an explicit JSON null for any field through this class.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property QuantityOvercommittedPreseason As Decimal?
End Class
End Namespace
