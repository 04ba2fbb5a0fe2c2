''' <summary>
''' Values are distinct powers of two so features combine with Or; a new feature needs the next
''' free power, 64.
''' </summary>
<Flags>
Public Enum IntegrationFeature As Long
    ImportItems = 1
    CreateProduct = 2
    CreateOrder = 4
    CreateSalesLedger = 8
    CreatePurchaseLedger = 16
    OpenDocument = 32
    ' Features the integrations answer for (002, 011, 018, 024).
    BatchIntegration = 64
    ImportAnyNewRecords = 128
    InteractionImport = 256
    JobImport = 512
    OfflineOrdersImporter = 1024
    OrderDelivery = 2048
    SplitSalesOrder = 4096
End Enum

Public Enum ScheduleType
    Unknown = 0
    Disabled = 1
    Daily = 2
    Recurring = 3
    ''' <summary>
    ''' Once shares the value 1 with Disabled, so a stored 1 always reads back as Disabled.
    ''' </summary>
    <Obsolete("Once is no longer used, it should be 'Disabled' instead")>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Once = 1 'Disabled is a better name
End Enum

''' <summary>
''' Sets the level of output verbosity for the console windows and logfiles
''' </summary>
''' <remarks></remarks>
Public Enum OutputVerbosity
    None = 0
    Full = 1
    Simple = 2
    ' 015's names for the full output, where the viewers show the rows.
    Verbose = Full
    MaximumOutput = Full
End Enum

''' <summary>
''' Values are fixed explicitly; renumbering changes any stored or compared section number.
''' </summary>
Public Enum BatchSection
    ProductCategory = 100
    ProductItem = 200
    SalesLedger = 300
    CustomerRecords = 310
    PurchaseLedger = 400
    SupplierRecords = 410
    Currencies = 500
    SalesHistory = 600
    SalesPayments = 700
    PurchaseHistory = 800
    PurchasePayments = 900
    BespokeImports = 2000
    ConfirmOfflineOrder = 3000
    CreateProducts = 3100
    CreateSalesLedgers = 3200
    CreatePurchaseLedgers = 3300
    ' The names the integrations (002, 011, 018, 024) use for these sections.
    ProductCategories = ProductCategory
    ProductItems = ProductItem
    SalesLedgers = SalesLedger
    Customer = CustomerRecords
    PurchaseLedgers = PurchaseLedger
    Supplier = SupplierRecords
    Currency = Currencies
    FCurrency = Currencies
    SalesHistoryLedger = SalesHistory
    SalesLedgerHistory = SalesHistory
    PurchaseHistoryLedger = PurchaseHistory
    PurchaseLedgerHistory = PurchaseHistory
    OfflineOrderFeedback = ConfirmOfflineOrder
End Enum
