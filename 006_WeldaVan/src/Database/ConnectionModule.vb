Namespace Database
<Flags()>
Public Enum ConnectionModule As Short
	WeldaVanCrm = &H0
	CRM = WeldaVanCrm
	' 015's name: the CRM's own connection, named SYSTEM.
	[System] = WeldaVanCrm
	ProductsAndPricing = &H1
	PurchaseLedger = &H2
	PurchaseHistory = &H4
	SalesLedger = &H8
	SalesHistory = &H10
	SalesOrderProcessing = &H20
	' The old framework's names.
	MainAccountsAbra = ProductsAndPricing
	SalesAccountsAbra = SalesLedger
	PurchaseAccountsAbra = PurchaseLedger
	' The accounting plug-ins' names (024 Access Dimensions, 018 Opera, 002 Sage 50).
	Invoicing = SalesLedger
	Payments = SalesLedger
	Access = SalesLedger
	Customers = SalesLedger
	Nominal = SalesLedger
	Purchase = PurchaseLedger
	Stock = ProductsAndPricing
	Muncher = ProductsAndPricing
	Products = ProductsAndPricing
	Prodical = ProductsAndPricing
	Access3 = SalesOrderProcessing
	Opera = SalesOrderProcessing
	SalesOrders = SalesOrderProcessing
	Sales = SalesOrderProcessing
	SageSalesInvoicesFromTo = SalesHistory
	VisualCRMERP = WeldaVanCrm
	History = SalesHistory
	Purchases = PurchaseHistory
	' 011 Exchequer's names: all of an Exchequer company's modules point at its one data directory.
	Exchequer = ProductsAndPricing
	ExchequerEnterprise = ProductsAndPricing
	MERLIN = ProductsAndPricing
	Basedata = ProductsAndPricing
	MAIN = ProductsAndPricing
	FIRST = ProductsAndPricing
	ProspectNETModule = ProductsAndPricing
	FirebirdADO = ProductsAndPricing
	WeldaVan = ProductsAndPricing
	Inventory = ProductsAndPricing
	ExchequerSalesOrders = ProductsAndPricing
	[Default] = ProductsAndPricing
	Job = ProductsAndPricing
	CUSTOMER = SalesLedger
	Accounts = SalesLedger
	Financials = SalesLedger
	Transaction = SalesLedger
	CUSTOMER_SEARCH = SalesLedger
	CommonData = PurchaseLedger
	SybaseADO = PurchaseLedger
	Finance = SalesHistory
	ImportSalesInvoices = SalesHistory
	SDataConnect = SalesHistory
	Departments = SalesHistory
	Target = SalesHistory
	Transactions = PurchaseHistory
	SybaseCTree = PurchaseHistory
	''' <summary>
	''' WeldaVanCrm is 0 and adds nothing, so All is 1+2+4+8+16+32 = 63 (&amp;H3F).
	''' </summary>
	All = WeldaVanCrm Or ProductsAndPricing Or PurchaseLedger Or PurchaseHistory Or SalesLedger Or SalesHistory Or SalesOrderProcessing
End Enum
End Namespace
