' Connects the Opera integration to the host framework. It supplies the Opera database connection
' manager, the product factory, validation items, log sections, error solution lookup and the
' detail types for ledgers. Batch import items come from one OperaBatchItems instance, which is
' created on first use of BatchItems and then reused. Both the full item list and the per-section
' lists are therefore built by the same licence-gated methods.
Imports WeldaVan.Database
Imports WeldaVan.Import
Imports WeldaVan.Integration
Imports WeldaVan.Integration.Opera.Models

Public Class OperaIntegrationExtension
	Inherits IntegrationExtension

	''' <summary>
	''' Filled lazily by the BatchItems property, and stays Nothing until that property is first
	''' read.
	''' </summary>
	Dim io_batchItems As OperaBatchItems
	Friend Const LOG_SECTION As String = "operaintegrationextension"
	''' <summary>
	''' Created on the first GetErrorSolutionDetails call and reused afterwards.
	''' </summary>
	Private _errorSolutionManager As ErrorSolutionManager

	Public Sub New(ByVal appObject As App)
		MyBase.New(appObject)
	End Sub

	Public Overloads Overrides Function GetNewConnectionManager(ByVal connectionName As String, ByVal connectionFactory As Database.ConnectionFactory) As Database.ConnectionManager
		Return New OperaDBConnection(connectionName, AppObject, connectionFactory)
	End Function

	Public Overrides Function GetPluginVersion() As String
		Return My.Application.Info.Version.ToString(4)
	End Function

	Public Overrides Function GetAvailableBatchItems() As System.Collections.Generic.List(Of BatchIntegrationItem)
		Dim items As New List(Of BatchIntegrationItem)

		' Groups are appended in a fixed order: currency and warehouses, then products, then
		' ledgers, then history and payments. A group whose module is unlicensed adds nothing.
		items.AddRange(BatchItems.GetCurrencyImportItems())
		items.AddRange(BatchItems.GetWarehouseImportItems())
           items.AddRange(BatchItems.GetProductCategoryImportItems())
           items.AddRange(BatchItems.GetProductItemsImportItems())
		items.AddRange(BatchItems.GetSalesLedgerImportItems())
		items.AddRange(BatchItems.GetPurchaseLedgerImportItems())
		items.AddRange(BatchItems.GetSalesHistoryImportItems())
		items.AddRange(BatchItems.GetSalesPaymentsImportItems())
		items.AddRange(BatchItems.GetPurchaseHistoryImportItems())
		items.AddRange(BatchItems.GetPurchasePaymentsImportItems())

           ' The two stock processing items, the nominal item and the order confirmation item are
           ' added whatever the licences are.
           items.Add(New Import.Common.AvailableStockProcessListItem(AppObject))
           items.Add(New Import.Common.AvailableStockWarehouseProcessListItem(AppObject))

           Using table As New Database.SqlAnywhere.Table(AppObject)
               If table.DoesTableExist("int_sopudfmapping") = True Then
               End If
           End Using
           items.Add(New Opera.OperaNominal(Me.AppObject))
           ' The order confirmation item takes this extension as well as the app object.
           items.Add(New OperaOrderConfirmationItem(AppObject, Me))

           Return items
	End Function

	Public Overrides Function GetBatchItemsBySection(ao_importSection As Integration.BatchSection) As System.Collections.Generic.List(Of Integration.BatchIntegrationItem)
		' Warehouse has no case here. Any unlisted section returns Nothing rather than an empty
		' list, so callers must check for Nothing.
		Select Case ao_importSection
               Case BatchSection.ProductCategories
                   Return BatchItems.GetProductCategoryImportItems
               Case BatchSection.ProductItems
                   Return BatchItems.GetProductItemsImportItems
               Case BatchSection.SalesLedgers
                   Return BatchItems.GetSalesLedgerImportItems
               Case BatchSection.PurchaseLedgers
                   Return BatchItems.GetPurchaseLedgerImportItems
               Case BatchSection.Currency
                   Return BatchItems.GetCurrencyImportItems
               Case BatchSection.SalesHistory
                   Return BatchItems.GetSalesHistoryImportItems
               Case BatchSection.SalesPayments
                   Return BatchItems.GetSalesPaymentsImportItems
               Case BatchSection.PurchaseHistory
                   Return BatchItems.GetPurchaseHistoryImportItems
               Case BatchSection.PurchasePayments
                   Return BatchItems.GetPurchasePaymentsImportItems
               Case Else
                   Return Nothing
           End Select
	End Function

	Public Overrides ReadOnly Property ExtensionName() As String
		Get
			Return "WeldaVan.Integration.Opera.OperaIntegrationExtension"
		End Get
	End Property

	Public Overrides Function IsFeatureSupported(ao_feature As Integration.IntegrationFeature) As Boolean
		' OrderDelivery is the only feature reported as supported. SplitSalesOrder and every other
		' feature return False.
		Select Case ao_feature
			Case IntegrationFeature.SplitSalesOrder
				Return False

			Case IntegrationFeature.OrderDelivery
				Return True

		End Select

		Return False
	End Function

	Public Overrides Function GetProductFactory() As Integration.ProductFactory
		Return New Integration.Opera.ProductFactory(Me)
	End Function

	Public ReadOnly Property BatchItems() As OperaBatchItems
		Get
			' Passes Me so the batch items can hand this extension on to the import items that
			' take it.
			If io_batchItems Is Nothing Then
				io_batchItems = New OperaBatchItems(AppObject, Me)
			End If
			Return io_batchItems
		End Get
	End Property

	Public Overrides Function GetValidationItems() As System.Collections.Generic.IEnumerable(Of Integration.Validation.ValidationItem)
           Dim items As New List(Of Integration.Validation.ValidationItem)
           items.Add(New DataPathValidationItem(AppObject))
           items.Add(New ConnectionValidationItem(AppObject))

           Return items
	End Function

	Public Overrides Function GetErrorSolutionDetails(as_solutionId As String) As System.Collections.Generic.Dictionary(Of String, String)
		If _errorSolutionManager Is Nothing Then
			_errorSolutionManager = New ErrorSolutionManager
		End If
		Return _errorSolutionManager.GetErrorSolutionDetails(as_solutionId)
	End Function

	Public Overrides Function GetLogSections() As System.Collections.Generic.IEnumerable(Of LogSection)
		Dim logSections As New List(Of LogSection)
           ' The database connection section uses a literal name, while this class's own section
           ' reuses LOG_SECTION.
           logSections.Add(New LogSection("operadbconnection", "Opera Database Connection"))
		logSections.Add(New LogSection(OperaIntegrationExtension.LOG_SECTION, "Opera Integration Extension"))
		Return logSections
	End Function

       Public Shared Function GetLibraryLocation() As String
           ' The path starts from the machine's common program files folder.
           ' ProductFactory.GetLibraryLocation builds the same path.
           Return Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles) + "\WeldaVan Shared\Automation\Accounts Import\opera.pbd"
       End Function

       Public Overrides Function GetDeveloperName() As String
           Return "WeldaVan"
       End Function

       Public Overrides Function GetFriendlyName() As String
           Return "WeldaVan Opera Integration"
       End Function

       Public Overrides Function GetAssemblyName() As String
           Return "WeldaVan.Integration.Opera.OperaIntegrationExtension"
       End Function

       Public Overrides Function GetDetailObject(moduleName As String, ByVal opco As String, ByVal connected As Boolean) As Type
           ' Module names are compared case-insensitively, so "SLedger" matches "sledger". A sales
           ' or purchase ledger gets its Opera detail type only when connected. Otherwise, and for
           ' any other module, the base class decides.
           Select Case LCase(moduleName)
               Case "sledger"
                   If connected Then
                       Return GetType(SalesLedgerDetail)
                   End If

               Case "pledger"
                   If connected Then
                       Return GetType(PurchaseLedgerDetail)
                   End If

           End Select

           Return MyBase.GetDetailObject(moduleName, opco, connected)
       End Function
   End Class
