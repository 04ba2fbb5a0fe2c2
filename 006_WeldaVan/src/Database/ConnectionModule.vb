Namespace Database
<Flags()>
Public Enum ConnectionModule As Short
	WeldaVanCrm = &H0
	CRM = WeldaVanCrm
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
	''' <summary>
	''' WeldaVanCrm is 0 and adds nothing, so All is 1+2+4+8+16+32 = 63 (&amp;H3F).
	''' </summary>
	All = WeldaVanCrm Or ProductsAndPricing Or PurchaseLedger Or PurchaseHistory Or SalesLedger Or SalesHistory Or SalesOrderProcessing
End Enum
End Namespace
