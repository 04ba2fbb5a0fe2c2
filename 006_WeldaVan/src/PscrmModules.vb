' Enumerates product modules by fixed integer number and adds alias names that reuse those
' numbers. Because several names share one value, converting a value back to text with ToString
' returns one of its names, and which one is not specified, so code should compare values rather
' than names.
Imports System.Runtime.InteropServices

''' <summary>
''' Module numbers are fixed and not contiguous. They are exposed to COM, so renumbering changes the
''' values COM callers pass.
''' </summary>
<ComVisible(True)> _
Public Enum PscrmModules
	ContactManagerB2B = 1
	ContactManagerB2C = 2
	RealTimeDataTunnel = 3
	DocumentManager = 4
	''' <summary>
	''' Numbers jump from 4 to 12 and from 38 to 42, so loops over the modules should use
	''' Enum.GetValues rather than a numeric range.
	''' </summary>
	E_CRM = 12
	PurchaseLedger = 23
	ProblemAnalysisMatrix = 24
	ServiceContracts = 25
	InfobaseSearching = 26
	ProblemTracker = 27
	ProductsAndPricing = 28
	PurchaseHistory = 29
	QuotationEngine = 30
	SalesOrderProcessing = 31
	AdvancedRelationships = 32
	ReportWriterAndToolkit = 33
	SalesLeadTracker = 34
	SalesHistory = 35
	ScreenCustomiser = 36
	SalesLedgerIntegration = 37
	XMLAPI = 38
	CampaignManager = 42
	InventoryRegister = 43
	Job = 44
	' Names the callers also use.
	CRM_Account = ContactManagerB2B
	CRM_Contact = ContactManagerB2C
	CRM_Lead = SalesLeadTracker
	CRM_Problem = ProblemTracker
	Quotes = QuotationEngine
	Problem = ProblemTracker
	Lead = SalesLeadTracker
	Quote = QuotationEngine
	ElyzeEthosLegacyCrm = ProductsAndPricing
	ElyzeEthosCrmFinance = SalesLedgerIntegration
	ElyzeEthosCrmPurchase = PurchaseLedger
	ElyzeEthosCrmSales = SalesHistory
	ElyzeEthosCrmPurchase2 = PurchaseHistory
	''' <summary>
	''' ProductsAndPricing, 28, is shared by four aliases: ElyzeEthosLegacyCrm, PSOL,
	''' InventoryControl and ProductConverter.
	''' </summary>
	PSOL = ProductsAndPricing
	MLFC = SalesLedgerIntegration
	OfflineOrders = SalesOrderProcessing
	InventoryControl = ProductsAndPricing
	ProductConverter = ProductsAndPricing
	SalesLedger = SalesLedgerIntegration
	Contracts = ServiceContracts
	SalesOrders = SalesOrderProcessing
	PRO_INVOICINGMODULE = SalesOrderProcessing
	Expiry = InventoryRegister
End Enum
