''' <summary>
''' Holds the fields of one quote as auto-implemented properties with no logic of their own, so any
''' derivation or consistency between related fields comes from the code that fills and reads an
''' instance. Nullable properties start as Nothing, while the non-nullable Integer ones start at
''' zero. This lets a reader tell an unset nullable field from a real zero, but not an unset flag
''' from a zero one. The child lines and the division and currency objects are plain references that
''' also start as Nothing.
''' </summary>
Public Class Quote
    ''' <summary>
    ''' Nothing until assigned; this class never assigns an identifier, so a freshly built quote
    ''' carries none.
    ''' </summary>
    Public Property QuoteId As Integer?
    Public Property OperatingCompanyCode As String
    Public Property ContactId As Integer?
    Public Property LeadId As Integer?
    Public Property ProblemId As Integer?
    ''' <summary>
    ''' Non-nullable, so a quote built without a status reads as zero rather than Nothing.
    ''' </summary>
    Public Property StatusId As Integer
    Public Property Repeat As Integer
    Public Property VersionNumber As String
    Public Property QuoteType As String
    Public Property SalesPersonId As String
    Public Property OrderNumber As String
    Public Property OrderedBy As String
    ''' <summary>
    ''' These totals are whole numbers, so a fractional amount converted into them loses its
    ''' fraction under Visual Basic's rounding. The Double? Decimal* properties below hold separate
    ''' figures with no link to these.
    ''' </summary>
    Public Property Value As Integer?
    Public Property GrossValue As Integer?
    Public Property CostValue As Integer?
    Public Property Tax As Integer?
    Public Property CurrencyCode As String
    Public Property ForeignMultifyFlag As Integer?
    Public Property ForeignExchangeRate As Integer?
    Public Property ForeignCurrencyDecimals As Integer?
    Public Property ForeignValue As Integer?
    Public Property ForeignGrossValue As Integer?
    Public Property ForeignTaxValue As Integer?
    Public Property SalesLedgerOrderPlacedOnId As String
    Public Property Description As String
    Public Property DeliveryName As String
    Public Property DeliveryAddressLine1 As String
    Public Property DeliveryAddressLine2 As String
    Public Property DeliveryAddressLine3 As String
    Public Property DeliveryAddressLine4 As String
    Public Property DeliveryAddressLine5 As String
    Public Property DeliveryCountry As String
    Public Property DeliveryPostcode As String
    Public Property DeliveryNotes1 As String
    Public Property DeliveryNotes2 As String
    Public Property DeliveryChargeProductItemId As String
    ''' <summary>
    ''' Unlike the Integer? totals above, the delivery charge amounts keep fractions as Double
    ''' values.
    ''' </summary>
    Public Property DeliveryChargeBaseValue As Double?
    Public Property DeliveryChargeValue As Double?
    Public Property DeliveryChargeTaxCode As String
    Public Property DeliveryChargeDescription As String
    Public Property DeliveryEstimatedDate As Date?
    Public Property CustomerOrderReference As String
    Public Property CustomerCostCentre As String
    Public Property SourceId As String
    Public Property SourceActivity As Integer?
    Public Property SourceOther As String
    Public Property WarehouseCode As String
    Public Property OverallDiscountPercentage As Double?
    Public Property OverallDiscountValue As Integer?
    Public Property ForeignOverallDiscountValue As Integer?
    Public Property SettlementDiscountPercentage1 As Double?
    Public Property SettlementDiscountPercentage2 As Double?
    Public Property SettlementDays1 As Integer?
    Public Property SettlementDays2 As Integer?
    Public Property SettlementValue1 As Integer?
    Public Property SettlementValue2 As Integer?
    Public Property ForeignSettlementValue1 As Integer?
    Public Property ForeignSettlementValue2 As Integer?
    ''' <summary>
    ''' Non-nullable like StatusId, so an unset value reads as zero.
    ''' </summary>
    Public Property CompoundOverallDiscount As Integer
    Public Property DefaultJobCode As String
    Public Property DefaultJobAnalysisCode As String
    Public Property AuthorisedBy As String
    Public Property AuthorisedOn As Date?
    Public Property CardAuthorisationCode As String
    Public Property CardTransactionReference As String
    Public Property CardTransactionDate As Date?
    Public Property CardTransactionInfo As String
    Public Property PaymentType As String
    Public Property CorrelationId As String
    Public Property PayerId As String
    Public Property TemporaryToken As String
    Public Property ReserveStock As Integer
    Public Property CardValue As Double?
    Public Property ReceiptTransactionReference As String
    Public Property IsoPaymentCurrency As String
    Public Property CreatedContact As Integer?
    Public Property SessionId As String
    Public Property DomainCode As String
    Public Property WebsiteDomain As String
    Public Property IpAddress As String
    Public Property DocumentReference As String
    Public Property AlternateReference As String
    Public Property ResellerOrderReference As String
    Public Property SearchTerms As String
    Public Property OnHold As Integer
    Public Property PlugInOnHold As String
    Public Property TargetSalesLedger As String
    Public Property VatRegistrationCode As String
    Public Property StatusFlag As String
    Public Property Created As Date?
    Public Property CreatedByUserId As String
    Public Property LastUpdated As Date?
    Public Property LastUpdatedByUserId As String
    Public Property LastUpdatedTimestamp As Date?
    Public Property SystemObjectsKey As String
    Public Property Outcode As String
    Public Property Region As String
    Public Property SearchCached As Integer
    ''' <summary>
    ''' Set independently of the Division property below; nothing here keeps the identifier and the
    ''' object in step.
    ''' </summary>
    Public Property DivisionId As Integer?
    Public Property BatchReference As String
    Public Property OrderStatus As String
    Public Property Urgent As Integer?
    Public Property NoPartDelivery As Integer?
    ''' <summary>
    ''' Stands apart from the individual delivery name, address and postcode properties and from
    ''' AddressBlock; none is derived from another in this class.
    ''' </summary>
    Public Property DeliveryAddressId As Integer?
    ''' <summary>
    ''' These six Double? values are independent of the Integer? Value, GrossValue and Tax figures
    ''' and of the Foreign* integers; assigning one set leaves the other unchanged.
    ''' </summary>
    Public Property DecimalHomeNetValue As Double?
    Public Property DecimalForeignNetValue As Double?
    Public Property DecimalHomeGrossValue As Double?
    Public Property DecimalForeignGrossValue As Double?
    Public Property DecimalHomeTaxValue As Double?
    Public Property DecimalForeignTaxValue As Double?
    Public Property AmendedDate As Date?
    Public Property OrderDate As Date?
    Public Property EndDate As Date?
    Public Property OrderDueDate As Date?
    Public Property QuoteDate As Date?
    Public Property AddressBlock As String
    ''' <summary>
    ''' Has no initializer, so it is Nothing on a new instance, and a list must be assigned before
    ''' any lines can be added.
    ''' </summary>
    Public Property QuoteLines As List(Of QuoteLine)
    Public Property Division As Division
    ''' <summary>
    ''' Separate from CurrencyCode and the Foreign* amounts; this class does not fill it from them
    ''' or check that they agree.
    ''' </summary>
    Public Property ForeignCurrency As ForeignCurrency
End Class
