' Holds one quote record as it is exchanged in JSON through Newtonsoft.Json: flat header fields,
' nested Contact, ForeignCurrency and Division objects, and a collection of QuoteLine items
' together with the OData count for that collection. The class has no methods or logic, only
' public read/write properties, so the serializer fills it from incoming JSON and reads it back
' when writing JSON out. Most properties carry NullValueHandling.Ignore, so an unset nullable
' value is left out of outgoing JSON and a JSON null on the way in is skipped. The DeliveryCharge
' properties have no attribute and follow the serializer's own settings instead.
Imports Newtonsoft.Json

Namespace Models
Public Class Quote
    ''' <summary>
    ''' QuoteId is Integer? rather than Integer, so an unset id stays Nothing. With Ignore it is not
    ''' written at all, and the outgoing JSON has no QuoteId key. A JSON null coming in also leaves
    ''' it Nothing.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property QuoteId As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property OperatingCompanyCode As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ContactId As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property LeadId As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ProblemId As Integer?

    ''' <summary>
    ''' StatusId is a plain Integer, so it can never be Nothing and the Ignore setting never drops
    ''' it on output. An unset StatusId is written as 0. An incoming JSON null is skipped, which
    ''' leaves the default 0 in place.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property StatusId As Integer

    ''' <summary>
    ''' Repeat behaves the same as StatusId: it is non-nullable, always serialized, and 0 when never
    ''' assigned.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Repeat As Integer

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property VersionNumber As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property QuoteType As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SalesPersonId As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property OrderNumber As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property OrderedBy As String

    ''' <summary>
    ''' Value, GrossValue, CostValue and Tax hold whole numbers only. The fractional amounts sit in
    ''' the Decimal? properties further down, such as DecimalHomeNetValue. Nothing in this class
    ''' keeps the two sets in step, so setting one never changes the other.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Value As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property GrossValue As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CostValue As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Tax As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CurrencyCode As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignMultiplyFlag As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignExchangeRate As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignCurrencyDecimals As Integer?

    ''' <summary>
    ''' ForeignValue, ForeignGrossValue and ForeignTaxValue are also Integer?. None of them is
    ''' computed from the home-currency values or from ForeignExchangeRate; each is stored exactly
    ''' as supplied.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignValue As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignGrossValue As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignTaxValue As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SalesLedgerOrderPlacedOnId As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Description As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryName As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryAddressLine1 As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryAddressLine2 As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryAddressLine3 As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryAddressLine4 As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryAddressLine5 As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryCountry As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryPostcode As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryNotes1 As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryNotes2 As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CustomerOrderReference As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CustomerCostCentre As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SourceId As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SourceActivity As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SourceOther As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property WarehouseCode As String

    ''' <summary>
    ''' The discount percentages here are Integer?, so a value such as 12.5 cannot be held in them.
    ''' MarginPercentage and MarkupPercentage below are Decimal? and can hold fractions.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property OverallDiscountPercentage As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property OverallDiscountValue As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignOverallDiscountValue As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SettlementDiscountPercentage1 As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SettlementDiscountPercentage2 As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SettlementDays1 As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SettlementDays2 As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SettlementValue1 As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SettlementValue2 As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignSettlementValue1 As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignSettlementValue2 As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CompoundOverallDiscount As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DefaultJobCode As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DefaultJobAnalysisCode As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AuthorisedBy As String

    ''' <summary>
    ''' Date? properties are converted by Newtonsoft.Json from JSON date strings under the
    ''' serializer's date settings. A missing or null value stays Nothing and, with Ignore, is
    ''' omitted when writing.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AuthorisedOn As Date?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CardAuthorisationCode As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CardTransactionReference As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CardTransactionDate As Date?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CardTransactionInfo As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property PaymentType As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CorrelationId As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property PayerId As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property TemporaryToken As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ReserveStock As Integer?

    ''' <summary>
    ''' CardValue is Decimal?, unlike the Integer? amounts above, so it keeps fractional digits
    ''' through a round trip.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CardValue As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ReceiptTransactionReference As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property IsoPaymentCurrency As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CreatedContact As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SessionId As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DomainCode As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property WebsiteDomain As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property IpAddress As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DocumentReference As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AlternateReference As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ResellerOrderReference As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SearchTerms As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property OnHold As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property PlugInOnHold As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property TargetSalesLedger As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property VatRegistrationCode As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property StatusFlag As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Created As Date?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CreatedByUserId As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property LastUpdated As Date?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property LastUpdatedByUserId As String

    ''' <summary>
    ''' LastUpdatedTimestamp is Date? like LastUpdated. The class does not set either one; both
    ''' carry whatever the JSON supplied.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property LastUpdatedTimestamp As Date?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SystemObjectsKey As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Outcode As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Region As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SearchCached As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DivisionId As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property BatchReference As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property OrderStatus As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Urgent As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property NoPartDelivery As Integer?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryAddressId As Integer?

    ''' <summary>
    ''' The home and foreign net, gross and tax amounts are independent stored values. For example,
    ''' assigning DecimalHomeNetValue = 100 and DecimalHomeTaxValue = 20 leaves
    ''' DecimalHomeGrossValue at Nothing until it is set separately.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalHomeNetValue As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalForeignNetValue As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalHomeGrossValue As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalForeignGrossValue As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalHomeTaxValue As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalForeignTaxValue As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AmendedDate As Date?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property OrderDate As Date?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property EndDate As Date?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property OrderDueDate As Date?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property QuoteDate As Date?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AddressBlock As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalHomeCostValue As Decimal?

    ''' <summary>
    ''' DecimalMargin, MarginPercentage, DecimalMarkup and MarkupPercentage are not derived from
    ''' DecimalHomeCostValue or the net value here. They round-trip as given.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalMargin As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property MarginPercentage As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DecimalMarkup As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property MarkupPercentage As Decimal?

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CombinedEntity As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SubEntity As String

    ''' <summary>
    ''' The DeliveryCharge properties have no JsonProperty attribute, so they map by property name
    ''' and their null handling falls to the JsonSerializerSettings in use. Under the library
    ''' default of Include, an unset DeliveryChargeValue is written as "DeliveryChargeValue": null
    ''' rather than being left out.
    ''' </summary>
    Public Property DeliveryChargeBaseValue As Decimal?
    Public Property DeliveryChargeDescription As String
    Public Property DeliveryChargeId As String
    Public Property DeliveryChargeProductItemId As String
    Public Property DeliveryChargeTaxCode As String
    Public Property DeliveryChargeTaxRate As Decimal?
    Public Property DeliveryChargeTaxValue As Decimal?
    ''' <summary>
    ''' DeliveryChargeValid is Boolean?, so it has three states: True, False and Nothing. Under
    ''' default settings, Nothing is sent as a JSON null and not as false.
    ''' </summary>
    Public Property DeliveryChargeValid As Boolean?
    Public Property DeliveryChargeValue As Decimal?

    ''' <summary>
    ''' Contact is filled only when the JSON carries an object under that key. When the key is
    ''' absent or null, the property stays Nothing and is omitted on output.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Contact As Contact

    ''' <summary>
    ''' ForeignCurrency and Division follow the same rule as Contact: each is present only if the
    ''' JSON supplies it, with no fallback built from CurrencyCode or DivisionId.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignCurrency As ForeignCurrency

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Division As Division

    <JsonProperty(PropertyName:="QuoteLines@odata.count", NullValueHandling:=NullValueHandling.Ignore)>
    Public Property LineCount As Integer?

    ''' <summary>
    ''' Newtonsoft.Json fills an IEnumerable(Of QuoteLine) by creating a List(Of QuoteLine).
    ''' LineCount is not computed from this collection, so the two agree only if the incoming JSON
    ''' makes them agree.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property QuoteLines As IEnumerable(Of QuoteLine)
End Class
End Namespace
