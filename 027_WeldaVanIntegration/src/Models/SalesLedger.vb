Imports System
Imports System.Collections.Generic
Namespace Models
    Public Class SalesLedger

        ''' <summary>
        ''' Operating Company Code
        ''' </summary>
        Public Property OperatingCompanyCode As String
        ''' <summary>
        ''' Sales Ledger Id
        ''' </summary>
        Public Property SalesLedgerId As String
        ''' <summary>
        ''' Name
        ''' </summary>
        Public Property Name As String
        ''' <summary>
        ''' Address Line 1
        ''' </summary>
        Public Property AddressLine1 As String
        ''' <summary>
        ''' Address Line 2
        ''' </summary>
        Public Property AddressLine2 As String
        ''' <summary>
        ''' Address Line 3
        ''' </summary>
        Public Property AddressLine3 As String
        ''' <summary>
        ''' Address Line 4
        ''' </summary>
        Public Property AddressLine4 As String
        ''' <summary>
        ''' Country
        ''' </summary>
        Public Property Country As String
        ''' <summary>
        ''' Postcode
        ''' </summary>
        Public Property Postcode As String
        ''' <summary>
        ''' Telephone
        ''' </summary>
        Public Property Telephone As String
        ''' <summary>
        ''' Fax
        ''' </summary>
        Public Property Fax As String
        ''' <summary>
        ''' Email
        ''' </summary>
        Public Property Email As String
        ''' <summary>
        ''' Balance
        ''' </summary>
        Public Property Balance As Integer
        ''' <summary>
        ''' Credit Limit
        ''' </summary>
        Public Property CreditLimit As Integer
        ''' <summary>
        ''' Last Invoice
        ''' </summary>
        Public Property LastInvoice As Date?
        ''' <summary>
        ''' Last Receipt
        ''' </summary>
        Public Property LastReceipt As Date?
        ''' <summary>
        ''' Currency Code
        ''' </summary>
        Public Property CurrencyCode As String
        ''' <summary>
        ''' Last Updated Timestamp
        ''' </summary>
        Public Property LastUpdatedTimestamp As Date?
        ''' <summary>
        ''' Last Updated
        ''' </summary>
        Public Property LastUpdated As Date?
        ''' <summary>
        ''' Last Updated By User Id
        ''' </summary>
        Public Property LastUpdatedByUserId As String
        ''' <summary>
        ''' Created
        ''' </summary>
        Public Property Created As Date?
        ''' <summary>
        ''' Created By User Id
        ''' </summary>
        Public Property CreatedByUserId As String
        ''' <summary>
        ''' Price List
        ''' </summary>
        Public Property PriceList As String
        ''' <summary>
        ''' Discount Group
        ''' </summary>
        Public Property DiscountGroup As String
        ''' <summary>
        ''' Is Model Account
        ''' </summary>
        Public Property IsModelAccount As Integer
        ''' <summary>
        ''' Tax Code
        ''' </summary>
        Public Property TaxCode As String
        ''' <summary>
        ''' Country Code
        ''' </summary>
        Public Property CountryCode As String
        ''' <summary>
        ''' Vat Registration Code
        ''' </summary>
        Public Property VatRegistrationCode As String
        ''' <summary>
        ''' Model Account Used
        ''' </summary>
        Public Property ModelAccountUsed As String
        ''' <summary>
        ''' Temp Account
        ''' </summary>
        Public Property TempAccount As Integer?
        ''' <summary>
        ''' Default Warehouse Id
        ''' </summary>
        Public Property DefaultWarehouseId As String
        ''' <summary>
        ''' Modified Offline
        ''' </summary>
        Public Property ModifiedOffline As Integer?
        ''' <summary>
        ''' Overall Discount
        ''' </summary>
        Public Property OverallDiscount As Decimal?
        ''' <summary>
        ''' Settlement Discount 1
        ''' </summary>
        Public Property SettlementDiscount1 As Decimal?
        ''' <summary>
        ''' Settlement Discount 2
        ''' </summary>
        Public Property SettlementDiscount2 As Decimal?
        ''' <summary>
        ''' Settlement Days 1
        ''' </summary>
        Public Property SettlementDays1 As Integer
        ''' <summary>
        ''' Settlement Days 2
        ''' </summary>
        Public Property SettlementDays2 As Integer
        ''' <summary>
        ''' Compound Overall Discount
        ''' </summary>
        Public Property CompoundOverallDiscount As Integer
        ''' <summary>
        ''' Website
        ''' </summary>
        Public Property Website As String
        ''' <summary>
        ''' Closed
        ''' </summary>
        Public Property Closed As Integer
        ''' <summary>
        ''' Invoice To
        ''' </summary>
        Public Property InvoiceTo As String
        ''' <summary>
        ''' System Objects Key
        ''' </summary>
        Public Property SystemObjectsKey As String
        ''' <summary>
        ''' Address Line 5
        ''' </summary>
        Public Property AddressLine5 As String
        ''' <summary>
        ''' Is Cash Account
        ''' </summary>
        Public Property IsCashAccount As Integer?
        ''' <summary>
        ''' Search Terms
        ''' </summary>
        Public Property SearchTerms As String
        ''' <summary>
        ''' Delivery Address Id
        ''' </summary>
        Public Property DeliveryAddressId As Integer?
        ''' <summary>
        ''' Outcode
        ''' </summary>
        Public Property Outcode As String
        ''' <summary>
        ''' Display Description
        ''' </summary>
        Public Property DisplayDescription As String
        ''' <summary>
        ''' Default Division Id
        ''' </summary>
        Public Property DefaultDivisionId As Integer?
        ''' <summary>
        ''' Address Block
        ''' </summary>
        Public Property AddressBlock As String
        ''' <summary>
        ''' Price Band Id
        ''' </summary>
        Public Property PriceBandId As Integer?
        ''' <summary>
        ''' Currency
        ''' </summary>
        Public Property Currency As ForeignCurrency
        ''' <summary>
        ''' On Stop
        ''' </summary>
        Public Property OnStop As Integer?
        ''' <summary>
        ''' Exchequer Cost Center Code
        ''' </summary>
        Public Property ExchequerCostCenterCode As String
        ''' <summary>
        ''' Exchequer Department Code
        ''' </summary>
        Public Property ExchequerDepartmentCode As String
        ''' <summary>
        ''' Exchequer General Ledger Code
        ''' </summary>
        Public Property ExchequerGeneralLedgerCode As Integer?
    End Class
End Namespace
