' Holds one quote record as it travels to and from JSON through Json.NET. It has a flat set of
' header fields, three optional nested records and an optional sequence of quote lines. Reading
' and writing are driven only by the attribute on each property, and the class has no methods or
' checks, so values are written exactly as assigned and nothing is computed between fields.
' StatusId and Repeat are the only properties that cannot be Nothing, so a newly constructed Quote
' serializes to {"StatusId":0,"Repeat":0}. Each JSON key is the property name unless the
' serializer's contract resolver renames it, apart from LineCount, which sets its own key.
Imports Newtonsoft.Json

Namespace Models
''' <summary>
''' Every property carries its own NullValueHandling.Ignore, and this overrides the serializer's
''' settings. A property left as Nothing is therefore left out of the JSON whatever settings the
''' caller uses. Only Nothing is dropped: empty strings are still written as "" and zeros as 0. A
''' property added without the attribute falls back to the serializer's null setting.
''' </summary>
Public Class Quote
    ''' <summary>
    ''' QuoteId is nullable, so a quote that has not been given an id is sent with no QuoteId key at
    ''' all instead of "QuoteId":0, which a plain Integer would produce. The attribute overrides the
    ''' serializer settings, so this class has no way to send an explicit "QuoteId": null.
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
    ''' StatusId is a plain Integer, which can never be Nothing, so the Ignore setting never
    ''' applies. It is always written, as 0 if nothing was assigned. On read it stays 0 when the
    ''' field is missing.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property StatusId As Integer
    ''' <summary>
    ''' Repeat is a plain Integer, so the same applies as for StatusId. It is always written, with 0
    ''' sent when unset.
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
    ''' Value, GrossValue, CostValue and Tax are Long? and hold whole numbers only. The fractional
    ''' figures are carried by the separate Decimal? properties further down, and nothing in the
    ''' class derives one set from the other.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Value As Long?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property GrossValue As Long?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CostValue As Long?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Tax As Long?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CurrencyCode As String
    ''' <summary>
    ''' ForeignMultiplyFlag, ForeignExchangeRate and ForeignCurrencyDecimals are only stored. The
    ''' class never applies the rate or the decimals to the Foreign value properties, which are
    ''' written exactly as given.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignMultiplyFlag As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignExchangeRate As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignCurrencyDecimals As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignValue As Long?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignGrossValue As Long?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignTaxValue As Long?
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
    ''' Unlike the settlement percentages below, OverallDiscountPercentage is an Integer?, so it can
    ''' hold whole percentages such as 10 but not 12.5.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property OverallDiscountPercentage As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property OverallDiscountValue As Long?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignOverallDiscountValue As Long?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SettlementDiscountPercentage1 As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SettlementDiscountPercentage2 As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SettlementDays1 As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SettlementDays2 As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SettlementValue1 As Long?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SettlementValue2 As Long?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignSettlementValue1 As Long?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignSettlementValue2 As Long?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CompoundOverallDiscount As Long?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DefaultJobCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DefaultJobAnalysisCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AuthorisedBy As String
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
    ''' CardValue is Decimal?, while the main Value fields are Long?, so a card amount keeps its
    ''' fractional part exactly.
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
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryChargeId As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryChargeDescription As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryChargeValue As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryChargeTaxCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryChargeTaxRate As Decimal?
    ''' <summary>
    ''' DeliveryChargeTaxValue is not derived from DeliveryChargeValue and DeliveryChargeTaxRate. A
    ''' rate of 20 on a value of 50 does not fill in 10; the tax value has to be assigned on its
    ''' own.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryChargeTaxValue As Decimal?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DeliveryChargeProductItemId As String
    <JsonProperty(PropertyName:="QuoteLines@odata.count", NullValueHandling:=NullValueHandling.Ignore)>
    Public Property LineCount As Integer?
    ''' <summary>
    ''' Nested records are written using their own property attributes. If the reference is Nothing,
    ''' the whole object is left out.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Contact As Contact
    ''' <summary>
    ''' Like Contact, ForeignCurrency and Division stay Nothing after a read when the response has
    ''' no such object, so code that reads them must check for Nothing first. They are also separate
    ''' from the flat ContactId, CurrencyCode and DivisionId fields, and are not kept in step with
    ''' them.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ForeignCurrency As ForeignCurrency
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Division As Division

    ''' <summary>
    ''' On read, Json.NET fills an IEnumerable(Of T) with a List(Of T), and the property stays
    ''' Nothing when the field is absent. On write, only Nothing is omitted, so an empty sequence is
    ''' sent as []. Writing enumerates the sequence, so a deferred query assigned here runs at
    ''' serialization time.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property QuoteLines As IEnumerable(Of QuoteLine)
End Class
End Namespace
