Imports WeldaVan
Imports WeldaVan.Database
Imports WeldaVan.Import
Imports WeldaVan.Integration

''' <summary>
''' Builds the batch items for each import section. Every Get method checks the customer's
''' licence first and returns an empty list, never Nothing, when the module is not licensed.
''' </summary>
Public Class OperaBatchItems
	Inherits BaseObject

	''' <summary>
	''' Passed on to the product item and sales ledger items, which take the owning extension.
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

		' Product categories are gated by the ProductItems licence; there is no separate
		' category licence check.
		If AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.ProductItems) Then
			Dim kio_il As OperaImportItem

			'product categories
               kio_il = New OperaProductCategories(AppObject)
               kio_il.ConnectionModule = ConnectionModules.Products
			list.Add(kio_il)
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

           ' Warehouses are offered when either ProductItems or StockManagement is licensed, so a
           ' stock-only licence still gets them.
           If AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.ProductItems) _
               OrElse AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.StockManagement) Then
               Dim kio_il As OperaImportItem

               kio_il = New OperaWarehouse(AppObject)
               kio_il.ConnectionModule = ConnectionModules.Products
               list.Add(kio_il)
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
			Dim kio_il As OperaImportItem

			'product catalogue
			kio_il = New OperaProductItems(AppObject, _integrationExtension)
               ' An item's ConnectionModule selects which accounts connection it reads; every
               ' product item here uses the Products connection.
               kio_il.ConnectionModule = ConnectionModules.Products
			list.Add(kio_il)

			' product item udf
			Using table As New Database.SqlAnywhere.Table(AppObject)
				If table.DoesTableExist("int_udfmapping") = True Then
					list.Add(New ProductItemUDFImportItem(AppObject))
				End If
			End Using

			'supplier / product
			kio_il = New OperaProductSupplier(AppObject)
               kio_il.ConnectionModule = ConnectionModules.Products
			list.Add(kio_il)

			'stocks by warehouse
			kio_il = New OperaStockByWarehouse(AppObject)
               kio_il.ConnectionModule = ConnectionModules.Products
			list.Add(kio_il)

			'discount matrix
			kio_il = New OperaDiscountMatrix(AppObject)
               kio_il.ConnectionModule = ConnectionModules.Products
			list.Add(kio_il)

			' pricelisting
			kio_il = New OperaPriceList(AppObject)
               kio_il.ConnectionModule = ConnectionModules.Products
			list.Add(kio_il)
		End If

		Return list
	End Function

       Public Function GetSalesLedgerImportItems() As List(Of BatchIntegrationItem)
           Dim list As New List(Of BatchIntegrationItem)
           If AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.SalesLedgerManagement) Then
               Dim kio_il As OperaImportItem
               kio_il = New OperaSalesLedger(AppObject, _integrationExtension)
               kio_il.ConnectionModule = ConnectionModules.SalesLedger
               list.Add(kio_il)
               ' sales ledger udf
               Dim s As String
               Using table As New Database.SqlAnywhere.Table(AppObject)
                   If table.DoesTableExist("int_udfmapping") = True Then
                       list.Add(New SalesLedgerUDFImportItem(AppObject))
                   End If
               End Using
               ' The division import is added only when this option is numeric and greater than
               ' zero after CInt. "1" adds it, while "0", "", "abc" and "-1" do not, and "0.4"
               ' rounds to 0 and is skipped. A number outside Integer range passes IsNumeric but
               ' makes CInt throw OverflowException.
               s = AppObject.GetPsSystem().GetSystemOption("enable missing divisions import")
               If IsNumeric(s) = True Then
                   If CInt(s) > 0 Then
                       list.Add(New OperaDivisionCustomerImport(AppObject))
                   End If
               End If

               'Sales vat rate
               kio_il = New OperaVATRate(AppObject)
               kio_il.ConnectionModule = ConnectionModules.SalesLedger
               list.Add(kio_il)

               'vat country
               kio_il = New OperaVATCountry(AppObject)
               kio_il.ConnectionModule = ConnectionModules.SalesLedger
               list.Add(kio_il)
           End If
           Return list
       End Function

       Public Function GetPurchaseLedgerImportItems() As List(Of BatchIntegrationItem)
           Dim list As New List(Of BatchIntegrationItem)

           If AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.PurchaseLedgerManagement) Then
               Dim kio_il As OperaImportItem

               kio_il = New OperaPurchaseLedgers(AppObject)
               kio_il.ConnectionModule = ConnectionModules.PurchaseLedger
               list.Add(kio_il)

               ' purchase ledger is using original api for udf, because item key is accno
               Dim s As String
               Using table As New Database.SqlAnywhere.Table(AppObject)
                   If table.DoesTableExist("int_udfmapping") = True Then
                       list.Add(New PurchaseLedgerUDFImportItem(AppObject))
                   End If
               End Using

               ' Same option and rule as the sales ledger division import.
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
			Dim kio_il As OperaImportItem

			kio_il = New OperaFCurrency(AppObject)
               ' Currencies are read through the History connection, not a products or ledger
               ' connection.
               kio_il.ConnectionModule = ConnectionModules.History
			list.Add(kio_il)

		End If

		Return list
	End Function

       Public Function GetSalesHistoryImportItems() As List(Of BatchIntegrationItem)
           Dim list As New List(Of BatchIntegrationItem)

           If AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.SalesHistory) Then
               Dim kio_il As OperaImportItem

               'sales order
               kio_il = New OperaOrders(AppObject)
               kio_il.ConnectionModule = ConnectionModules.History
               list.Add(kio_il)

               kio_il = New OperaSalesOrderHeaders(AppObject)
               kio_il.ConnectionModule = ConnectionModules.History
               list.Add(kio_il)

               kio_il = New OperaInvoices(AppObject)
               kio_il.ConnectionModule = ConnectionModules.History
               list.Add(kio_il)

               kio_il = New OperaCredit(AppObject)
               kio_il.ConnectionModule = ConnectionModules.History
               list.Add(kio_il)
           End If

           Return list
       End Function

	Public Function GetSalesPaymentsImportItems() As List(Of BatchIntegrationItem)
		Dim list As New List(Of BatchIntegrationItem)
		If AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.SalesPayments) Then
               Dim kio_il As OperaImportItem
               kio_il = New OperaPayments(AppObject)
               kio_il.ConnectionModule = ConnectionModules.History
               list.Add(kio_il)
           End If

           Return list
       End Function

       Public Function GetPurchaseHistoryImportItems() As List(Of BatchIntegrationItem)
           Dim list As New List(Of BatchIntegrationItem)
           If AppObject.GetPsSystem().IsModuleLicensed(Integration.ImportModules.PurchaseHistory) Then
               Dim kio_il As OperaImportItem
               ' Both purchase history items use the Purchases connection.
               kio_il = New OperaPurchaseOrder(AppObject)
               kio_il.ConnectionModule = ConnectionModules.Purchases
               list.Add(kio_il)

               kio_il = New OperaPurchaseOrderCompleted(AppObject)
               kio_il.ConnectionModule = ConnectionModules.Purchases
               list.Add(kio_il)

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
