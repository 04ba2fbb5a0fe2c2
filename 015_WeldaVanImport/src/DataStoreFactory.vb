' Extends the base DataStore factory to build updateable DataStores for import source and target
' tables. Source reports by table name pass an explicit column list taken from the base
' GetUpdateableColumns, while target reports by name leave column choice to the base. The
' enum-based GetTargetReport maps each StandardSourceReport value to a table, an optional where
' clause and, for product items and product suppliers, named retrieval arguments built by the
' private helpers. Enum values with no mapping yield Nothing.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow

Public Class DataStoreFactory : Inherits WeldaVan.DataWindow.DataStoreFactory

#Region "CONSTRUCTORS"
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Sub New(ByVal appObject As App, ByVal connectionFactory As Database.ConnectionFactory)
        MyBase.New(appObject, connectionFactory)
    End Sub
#End Region

#Region "ENUMS"
    ''' <summary>
    ''' Values are grouped by module: product and sales reports run from 10 to 260 and purchase
    ''' reports start at 300, with PriceList_Group and PriceList_SalesLedger numbered just after
    ''' PriceLists.
    ''' </summary>
    Public Enum StandardSourceReport
        'Product Module
        ProductCategories = 10
        ProductItem = 20
        ProductSupplier = 30
        Warehouses = 40
        StockLevels = 50
        PriceLists = 60
        PriceList_Group = 61
        PriceList_SalesLedger = 62
        CategoryPriceLists = 70
        DiscountMatrix = 80
        SalesLedgers = 90
        VatRates = 100
        VatCountries = 110
        Currencies = 120
        SalesTrans = 199
        SalesOrders = 200
        SalesInvoices = 210
        SalesJournalInvoices = 220
        SalesCredits = 230
        SalesJournalCredits = 240
        SerialBatches = 250
        SalesPayments = 260

        'Purchase Module
        PurchaseLedgers = 300
        PurchaseOrders = 310
        PurchaseInvoices = 320
        PurchaseJournalInvoices = 330
        PurchaseCredits = 340
        PurchasePayments = 350
    End Enum
#End Region

#Region "METHODS"
    Public Function GetSourceReport(ByVal as_tableName As String) As DataStore
        ' Delegates to the two-argument overload, supplying the column list the base class returns
        ' for the same table with False as its second argument.
        Return GetSourceReport(as_tableName, MyBase.GetUpdateableColumns(as_tableName, False))
    End Function

    Public Function GetSourceReport(ByVal as_tableName As String, ByVal as_fields As List(Of String)) As DataStore
        Return MyBase.GetUpdateableReport(as_tableName, as_fields)
    End Function

    ''' <summary>
    ''' Only the cases listed here produce a report; SalesTrans, SalesInvoices, SalesCredits,
    ''' SerialBatches, SalesPayments, the journal values and every purchase value fall to Case Else,
    ''' so callers must handle Nothing.
    ''' </summary>
    Public Function GetTargetReport(ByVal ao_report As StandardSourceReport) As DataStore
        Select Case ao_report
            Case StandardSourceReport.ProductCategories : Return MyBase.GetUpdateableReport("prodcatg")
            Case StandardSourceReport.ProductItem : Return GetSourceReport_ProductItem()
            Case StandardSourceReport.ProductSupplier : Return GetSourceReport_ProductItemSupplier()
            Case StandardSourceReport.Warehouses : Return MyBase.GetUpdateableReport("warehouse")
            Case StandardSourceReport.StockLevels : Return MyBase.GetUpdateableReport("stockbywarehouse")
            Case StandardSourceReport.PriceLists : Return MyBase.GetUpdateableReport("pricelist")
            ' Both price list variants read the same table and differ only in the pricelisttype
            ' code in the where clause, 'G' here and 'S' for sales ledger lists.
            Case StandardSourceReport.PriceList_Group : Return MyBase.GetUpdateableReport("pricelist", New WhereClause("pricelisttype = 'G'"))
            Case StandardSourceReport.PriceList_SalesLedger : Return MyBase.GetUpdateableReport("pricelist", New WhereClause("pricelisttype = 'S'"))
            Case StandardSourceReport.CategoryPriceLists : Return MyBase.GetUpdateableReport("prodcatgpricelist")
            Case StandardSourceReport.DiscountMatrix : Return MyBase.GetUpdateableReport("discmatrix")
            Case StandardSourceReport.SalesLedgers : Return MyBase.GetUpdateableReport("sledger")
            Case StandardSourceReport.VatRates : Return MyBase.GetUpdateableReport("vatrate")
            Case StandardSourceReport.VatCountries : Return MyBase.GetUpdateableReport("vatcountry")
            Case StandardSourceReport.Currencies : Return MyBase.GetUpdateableReport("fcurrency")

            Case StandardSourceReport.SalesOrders
                ' Sales orders are the salestrans rows without an invoice number, so the filter
                ' accepts both a null and an empty invoiceno.
                Return MyBase.GetUpdateableReport("salestrans", New WhereClause("invoiceno is null or invoiceno = ''"))

            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Unlike GetSourceReport(name), no column list is passed, so the base call decides which
    ''' columns the report holds.
    ''' </summary>
    Public Function GetTargetReport(ByVal as_tableName As String) As DataStore
        Return MyBase.GetUpdateableReport(as_tableName)
    End Function

    Public Function GetTargetReport(ByVal as_tableName As String, ByVal ao_columnList As List(Of String)) As DataStore
        Return MyBase.GetUpdateableReport(as_tableName, ao_columnList)
    End Function
#End Region

#Region "PRIVATE METHODS"
    Private Function GetSourceReport_ProductCategories() As DataStore
        'Get report
        Return MyBase.GetUpdateableReport("prodcatg")
    End Function

    ''' <summary>
    ''' Builds a proditem report limited to one product: the where clause uses the :prodref
    ''' placeholder and the argument list declares prodref as a string, so retrieval needs one
    ''' prodref value.
    ''' </summary>
    Private Function GetSourceReport_ProductItem() As DataStore
        'Get parameters
        Dim ao_arguments As New List(Of KeyValuePair(Of String, String))
        ao_arguments.Add(New KeyValuePair(Of String, String)("prodref", "string"))

        'Get where clause
        Dim ao_whereClause As New WhereClause("prodref = :prodref")

        'Get Report
        Return MyBase.GetUpdateableReport("proditem", ao_whereClause, ao_arguments)
    End Function

    ''' <summary>
    ''' Same pattern with a two-part key: two string arguments, prodref then supaccount, each
    ''' matching a placeholder in the where clause, so one row per product and supplier account is
    ''' targeted.
    ''' </summary>
    Private Function GetSourceReport_ProductItemSupplier() As DataStore
        'Get parameters
        Dim ao_arguments As New List(Of KeyValuePair(Of String, String))
        ao_arguments.Add(New KeyValuePair(Of String, String)("prodref", "string"))
        ao_arguments.Add(New KeyValuePair(Of String, String)("supaccount", "string"))

        'Get where clause
        Dim ao_whereClause As New WhereClause("prodref = :prodref and supaccount = :supaccount")

        'Get Report
        Return MyBase.GetUpdateableReport("proditemsupplier", ao_whereClause, ao_arguments)
    End Function
#End Region

End Class
