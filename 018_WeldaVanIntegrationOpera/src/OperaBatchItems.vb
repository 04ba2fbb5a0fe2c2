' Builds the lists of Opera batch import items that OperaIntegrationExtension hands to the host,
' one list per import area, each gated on the licence for its import module. Every Get method
' returns a new list, which is empty when its licence check fails. Each OperaImportItem gets a
' ConnectionModule, so the item reads through the matching connection: Products, SalesLedger,
' PurchaseLedger, History or Purchases. Some items depend on the database at call time: UDF
' importers are added only when the int_udfmapping table exists, and division importers only when
' the "enable missing divisions import" system option is a positive number. The extension given to
' the constructor is passed on to the product catalogue and sales ledger items.
Imports WeldaVan
Imports WeldaVan.Database
Imports WeldaVan.Import
Imports WeldaVan.Integration

Public Class OperaBatchItems
	Inherits BaseObject

	''' <summary>
	''' Kept only to be handed to OperaProductItems and OperaSalesLedger, which take the extension
	''' as a constructor argument.
	''' </summary>
	Private _integrationExtension As IntegrationExtension

	Public Sub New(appObject As App, integrationExtension As IntegrationExtension)
		MyBase.New(appObject)
		_integrationExtension = integrationExtension
	End Sub

	''' <summary>
	''' Import Product Categories
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetProductCategoryImportItems() As List(Of BatchIntegrationItem)
		Dim list As New List(Of BatchIntegrationItem)

		' The licence is checked on every call, so the list is rebuilt from the current licence
		' state each time. When the module is unlicensed the caller gets an empty list, not
		' Nothing.
		If AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.ProductItems) Then
			Dim lo_importItem As OperaImportItem

			'product categories
               lo_importItem = New OperaProductCategories(AppObject)
               lo_importItem.ConnectionModule = ConnectionModules.Products
			list.Add(lo_importItem)
		End If

		Return list
	End Function

       ''' <summary>
       ''' Import Warehouse
       ''' </summary>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Public Function GetWarehouseImportItems() As List(Of BatchIntegrationItem)
           Dim list As New List(Of BatchIntegrationItem)

           ' Warehouses serve both product and stock management, so either licence is enough. With
           ' neither licence the list is empty.
           If AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.ProductItems) _
               OrElse AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.StockManagement) Then
               Dim lo_importItem As OperaImportItem

               lo_importItem = New OperaWarehouse(AppObject)
               lo_importItem.ConnectionModule = ConnectionModules.Products
               list.Add(lo_importItem)
           End If

           Return list
       End Function

	''' <summary>
	''' Import Product Items
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetProductItemsImportItems() As List(Of BatchIntegrationItem)
		Dim list As New List(Of BatchIntegrationItem)

		If AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.ProductItems) Then
			Dim lo_importItem As OperaImportItem

			'product catalogue
			lo_importItem = New OperaProductItems(AppObject, _integrationExtension)
               lo_importItem.ConnectionModule = ConnectionModules.Products
			list.Add(lo_importItem)

			' product item udf
			Using table As New Database.SqlAnywhere.Table(AppObject)
				If table.DoesTableExist("int_udfmapping") = True Then
					list.Add(New ProductItemUDFImportItem(AppObject))
				End If
			End Using

			'supplier / product
			lo_importItem = New OperaProductSupplier(AppObject)
               lo_importItem.ConnectionModule = ConnectionModules.Products
			list.Add(lo_importItem)

			'stocks by warehouse
			lo_importItem = New OperaStockByWarehouse(AppObject)
               lo_importItem.ConnectionModule = ConnectionModules.Products
			list.Add(lo_importItem)

			'discount matrix
			lo_importItem = New OperaDiscountMatrix(AppObject)
               lo_importItem.ConnectionModule = ConnectionModules.Products
			list.Add(lo_importItem)

			' pricelisting
			lo_importItem = New OperaPriceList(AppObject)
               lo_importItem.ConnectionModule = ConnectionModules.Products
			list.Add(lo_importItem)
		End If

		Return list
	End Function

       Public Function GetSalesLedgerImportItems() As List(Of BatchIntegrationItem)
           Dim list As New List(Of BatchIntegrationItem)
           If AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.SalesLedgerManagement) Then
               Dim lo_importItem As OperaImportItem
               ' The sales ledger list runs in this order: the ledger, optional UDFs, the optional
               ' division customer import, then VAT rates and VAT countries.
               lo_importItem = New OperaSalesLedger(AppObject, _integrationExtension)
               lo_importItem.ConnectionModule = ConnectionModules.SalesLedger
               list.Add(lo_importItem)
               ' sales ledger udf
               Dim s As String
               Using table As New Database.SqlAnywhere.Table(AppObject)
                   If table.DoesTableExist("int_udfmapping") = True Then
                       list.Add(New SalesLedgerUDFImportItem(AppObject))
                   End If
               End Using
               ' The option text must pass IsNumeric and convert to a value above zero. For
               ' example "1" or "3" adds the division importer, while "0" or non-numeric text
               ' leaves it out. CInt rounds, so "0.4" becomes 0 and is skipped.
               s = AppObject.GetPsSystem().GetSystemOption("enable missing divisions import")
               If IsNumeric(s) = True Then
                   If CInt(s) > 0 Then
                       list.Add(New OperaDivisionCustomerImport(AppObject))
                   End If
               End If

               'Sales vat rate
               lo_importItem = New OperaVATRate(AppObject)
               ' The VAT items share the SalesLedger connection module with the ledger item
               ' itself.
               lo_importItem.ConnectionModule = ConnectionModules.SalesLedger
               list.Add(lo_importItem)

               'vat country
               lo_importItem = New OperaVATCountry(AppObject)
               lo_importItem.ConnectionModule = ConnectionModules.SalesLedger
               list.Add(lo_importItem)
           End If
           Return list
       End Function

       Public Function GetPurchaseLedgerImportItems() As List(Of BatchIntegrationItem)
           Dim list As New List(Of BatchIntegrationItem)

           If AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.PurchaseLedgerManagement) Then
               Dim lo_importItem As OperaImportItem

               ' This mirrors the sales ledger list but has no VAT items, and its division
               ' importer is the supplier variant.
               lo_importItem = New OperaPurchaseLedgers(AppObject)
               lo_importItem.ConnectionModule = ConnectionModules.PurchaseLedger
               list.Add(lo_importItem)

               ' purchase ledger is using original api for udf, because item key is accno
               Dim s As String
               ' This is the same int_udfmapping probe as the sales ledger uses, and
               ' PurchaseLedgerUDFImportItem is added without a ConnectionModule.
               Using table As New Database.SqlAnywhere.Table(AppObject)
                   If table.DoesTableExist("int_udfmapping") = True Then
                       list.Add(New PurchaseLedgerUDFImportItem(AppObject))
                   End If
               End Using

               ' This reads the same option as the sales ledger, so one setting turns on both the
               ' customer and the supplier division imports.
               s = AppObject.GetPsSystem().GetSystemOption("enable missing divisions import")
               If IsNumeric(s) = True Then
                   If CInt(s) > 0 Then
                       list.Add(New OperaDivisionSupplierImport(AppObject))
                   End If
               End If
           End If
           Return list
       End Function

	''' <summary>
	''' Obtain Currency Import Items
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetCurrencyImportItems() As List(Of BatchIntegrationItem)
		Dim list As New List(Of BatchIntegrationItem)

		If AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.MultipleCurrencies) Then
			Dim lo_importItem As OperaImportItem

			' Currencies are read through the History connection module rather than a ledger
			' module.
			lo_importItem = New OperaFCurrency(AppObject)
               lo_importItem.ConnectionModule = ConnectionModules.History
			list.Add(lo_importItem)

		End If

		Return list
	End Function

       Public Function GetSalesHistoryImportItems() As List(Of BatchIntegrationItem)
           Dim list As New List(Of BatchIntegrationItem)

           If AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.SalesHistory) Then
               Dim lo_importItem As OperaImportItem

               'sales order
               lo_importItem = New OperaOrders(AppObject)
               ' The four history items all use the History module and are added in this order:
               ' orders, sales order headers, invoices, then credits.
               lo_importItem.ConnectionModule = ConnectionModules.History
               list.Add(lo_importItem)

               lo_importItem = New OperaSalesOrderHeaders(AppObject)
               lo_importItem.ConnectionModule = ConnectionModules.History
               list.Add(lo_importItem)

               lo_importItem = New OperaInvoices(AppObject)
               lo_importItem.ConnectionModule = ConnectionModules.History
               list.Add(lo_importItem)

               lo_importItem = New OperaCredit(AppObject)
               lo_importItem.ConnectionModule = ConnectionModules.History
               list.Add(lo_importItem)
           End If

           Return list
       End Function

	Public Function GetSalesPaymentsImportItems() As List(Of BatchIntegrationItem)
		Dim list As New List(Of BatchIntegrationItem)
		If AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.SalesPayments) Then
               Dim lo_importItem As OperaImportItem
               ' Sales payments also use the History connection module.
               lo_importItem = New OperaPayments(AppObject)
               lo_importItem.ConnectionModule = ConnectionModules.History
               list.Add(lo_importItem)
           End If

           Return list
       End Function

       Public Function GetPurchaseHistoryImportItems() As List(Of BatchIntegrationItem)
           Dim list As New List(Of BatchIntegrationItem)
           If AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.PurchaseHistory) Then
               Dim lo_importItem As OperaImportItem
               ' Purchase history uses the Purchases connection module for both the open and the
               ' completed purchase order items.
               lo_importItem = New OperaPurchaseOrder(AppObject)
               lo_importItem.ConnectionModule = ConnectionModules.Purchases
               list.Add(lo_importItem)

               lo_importItem = New OperaPurchaseOrderCompleted(AppObject)
               lo_importItem.ConnectionModule = ConnectionModules.Purchases
               list.Add(lo_importItem)

           End If
           Return list
       End Function

       Public Function GetPurchasePaymentsImportItems() As List(Of BatchIntegrationItem)
           Dim list As New List(Of BatchIntegrationItem)
           If AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.PurchasePayments) Then
               ' Do Nothing
           End If

           Return list
       End Function

       Protected Overrides Function GetNewInternalObject() As Object
           Return Nothing
       End Function

   End Class
