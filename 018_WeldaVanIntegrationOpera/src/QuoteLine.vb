''' <summary>
''' Holds one quote line as plain settable properties with no logic, validation or derived values,
''' so any rule about what the fields mean lives in the code that fills or reads them.
''' </summary>
Public Class QuoteLine

    ''' <summary>
    ''' This is nullable, unlike LineId, so a line can exist with no quote assigned; non-nullable
    ''' Integer properties such as LineId read 0 until set.
    ''' </summary>
    Public Property QuoteId As Integer?

    Public Property LineId As Integer

    Public Property OperatingCompanyCode As String

    Public Property ProductItemId As String

    Public Property Description As String

    Public Property Quantity As Integer

    ''' <summary>
    ''' Price is an Integer, while DecimalPrice below is a separate Decimal?; nothing here keeps the
    ''' two in step, so setting one leaves the other unchanged.
    ''' </summary>
    Public Property Price As Integer

    Public Property Discount As Integer?

    Public Property ExtendedDescription As String

    Public Property ForeignCurrencyPrice As Integer?

    Public Property CostPrice As Integer?

    ''' <summary>
    ''' IsGroup and the group options after it are Integer rather than Boolean, so any integer value
    ''' is accepted and no range is enforced.
    ''' </summary>
    Public Property IsGroup As Integer

    Public Property SubTotalGroup As Integer

    Public Property NewTableForGroup As Integer

    Public Property NewPageForGroup As Integer

    Public Property PriceWithGroup As Integer

    Public Property AlternateLineReference As String

    Public Property Sequence As Decimal?

    Public Property QuantityType As String

    Public Property QuantityDecimals As Integer?

    Public Property QuantityFactor As Integer?

    Public Property AllowSplit As Integer

    Public Property Stocked As Integer

    Public Property SellDecimals As Integer?

    Public Property CostDecimals As Integer?

    Public Property Pack As String

    Public Property LastUpdatedTimestamp As Date?

    Public Property LastUpdated As Date?

    Public Property LastUpdatedByUserId As String

    Public Property Created As Date?

    Public Property CreatedByUserId As String

    Public Property StatusFlag As String

    Public Property VatPercentage As Decimal?

    Public Property TaxValue As Integer?

    Public Property GroupTitle As String

    Public Property UnitDescription As String

    Public Property UseOverallDiscount As Integer?

    Public Property UseSettlementDiscount As Integer?

    Public Property DeliveryDue As Date?

    Public Property WarehouseCode As String

    Public Property TaxCode As String

    Public Property SellPriceType As String

    Public Property JobCode As String

    Public Property JobAnalysisCode As String

    Public Property LastEditContactId As Integer?

    Public Property PpeName As String

    Public Property PpeDepartment As String

    Public Property PurchaseCurrency As String

    Public Property PurchaseCost As Integer?

    Public Property PurchaseCostDecimals As Integer?

    Public Property PromotionId As Integer?

    Public Property SupersededProductItemId As String

    Public Property Department As String

    Public Property ForeignSellDecimals As Integer

    Public Property BackToBack As Byte?

    ''' <summary>
    ''' Each Decimal-prefixed property is its own storage beside its Integer counterpart and is not
    ''' computed from it.
    ''' </summary>
    Public Property DecimalQuantity As Decimal?

    Public Property DecimalPrice As Decimal?

    Public Property DecimalForeignPrice As Decimal?

    Public Property DecimalDiscountPercentage As Decimal?

    Public Property DecimalNetValue As Decimal?

    Public Property DecimalForeignNetValue As Decimal?

    Public Property DecimalCostPrice As Decimal?

    Public Property DecimalTaxValue As Decimal?

    Public Property DecimalGrossValue As Decimal?

    ''' <summary>
    ''' This starts as Nothing and is not created here, so callers must check it before reading
    ''' ProductItem.Description, which is separate from the line's own Description.
    ''' </summary>
    Public Property ProductItem As ProductDescription

    ''' <summary>
    ''' The nested type has only a Description, giving ProductItem a single text field.
    ''' </summary>
    Public Class ProductDescription

        Public Property Description As String

    End Class
End Class
