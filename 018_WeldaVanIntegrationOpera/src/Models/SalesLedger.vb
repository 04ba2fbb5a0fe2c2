' Holds one sales ledger account record as plain auto-properties for Json.NET to serialize and
' deserialize, with no logic or validation of its own. Text fields are strings, numeric fields are
' nullable integers and date fields are nullable dates, so any field can stay unset and be left
' out of the JSON.
Imports Newtonsoft.Json

Namespace Models
''' <summary>
''' Every property carries NullValueHandling.Ignore, so a property left as Nothing is dropped from
''' the JSON instead of being written as null. An empty string is not Nothing and is still written.
''' </summary>
Public Class SalesLedger
    ''' <summary>
    ''' No property gives an explicit JSON name, so each key is the property name as written, for
    ''' example "OperatingCompanyCode", unless the serializer's contract resolver changes it.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property OperatingCompanyCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property SalesLedgerId As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Name As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AddressLine1 As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AddressLine2 As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AddressLine3 As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AddressLine4 As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AddressLine5 As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Country As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Postcode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Telephone As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Fax As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Email As String
    ''' <summary>
    ''' Integer? lets 0 be written as 0 while only Nothing is dropped, so a caller that wants this
    ''' field left out must leave it as Nothing rather than setting it to zero.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property OnStop As Integer?
    ''' <summary>
    ''' Balance and CreditLimit are whole integers, so a fractional amount such as 12.5 cannot be
    ''' held in them.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Balance As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CreditLimit As Integer?
    ''' <summary>
    ''' Json.NET writes Date? values in its default ISO 8601 form unless the serializer settings
    ''' choose another date format.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property LastInvoice As Date?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property LastReceipt As Date?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CurrencyCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property PriceList As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DiscountGroup As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property IsModelAccount As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property TaxCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property CountryCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ModelAccountUsed As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property TempAccount As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ModifiedOffline As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property VatRegistrationCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Website As String
    ''' <summary>
    ''' When the key is absent from incoming JSON, Closed stays Nothing after deserialization, so a
    ''' reader can tell a missing value from an explicit 0.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Closed As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DefaultWarehouseId As String
End Class
End Namespace
