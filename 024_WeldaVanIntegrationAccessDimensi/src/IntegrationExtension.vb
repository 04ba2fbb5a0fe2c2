' Plugs an integration into the host application. It reports its identity and version, declares
' batch integration as its only supported feature, and builds the lists of batch import items the
' host may run. Each section builder reads module licences from the system object it gets through
' AppObject. Some builders also probe the database for optional tables or read a system option, so
' the items offered depend on the licences and schema at the moment of the call. The full list
' joins every section and then adds three stock and offline-order items that no section returns.
' Connection managers, validation items and factories are created fresh on each call.
Imports WeldaVan.Database
Imports WeldaVan.Import.Common
Imports WeldaVan.Import.Dimensions.Settings
Imports WeldaVan.Integration
Imports WeldaVan.Integration.Validation

Public Class IntegrationExtension
    Inherits WeldaVan.Integration.IntegrationExtension
    Public Sub New(appObject As App)
        ' Passes the application object to the base class; every method below reaches it through
        ' the inherited AppObject.
        MyBase.New(appObject)
    End Sub

    Public Overrides ReadOnly Property ExtensionName As String
        Get
            ' Fixed identifier string returned as-is rather than derived from the type, so
            ' renaming or moving the class does not change it.
            Return "WeldaVan.Integration.AccessDimensions.IntegrationExtension"
        End Get
    End Property

    Public Overrides Function GetPluginVersion() As String
        Return My.Application.Info.Version.ToString()
    End Function

    Public Overrides Function IsFeatureSupported(ao_feature As IntegrationFeature) As Boolean
        ' Any feature other than batch integration falls through the Select and yields False.
        Select Case ao_feature
            Case IntegrationFeature.BatchIntegration
                Return True
        End Select
        Return False
    End Function

    Public Overrides Function GetAvailableBatchItems() As List(Of BatchIntegrationItem)
        Dim items As New List(Of BatchIntegrationItem)

        items.AddRange(GetCurrenciesBatchItems())
        items.AddRange(GetProductCategoryBatchItems())
        items.AddRange(GetProductItemsBatchItems())
        items.AddRange(GetSalesLedgerBatchItems())
        items.AddRange(GetPurchaseLedgerBatchItems())
        items.AddRange(GetSalesHistoryLedgerBatchItems())
        items.AddRange(GetPurchaseHistoryLedgerBatchItems())

        ' These three items are appended after all section items regardless of licences, and
        ' GetBatchItemsBySection never returns them.
        items.Add(New AvailableStockProcessListItem(AppObject))
        items.Add(New AvailableStockWarehouseProcessListItem(AppObject))
        ' Unlike the two stock items, the offline-order item also receives this extension
        ' instance, not just the application object.
        items.Add(New ConfirmOfflineOrdersItem(AppObject, Me))

        Return items
    End Function

    Public Overrides Function GetBatchItemsBySection(ao_importSection As BatchSection) As List(Of BatchIntegrationItem)
        ' Each section maps to the same private builder the full list uses, so a section query
        ' yields the same items the full list holds for that section.
        Select Case ao_importSection
            Case BatchSection.Currency
                Return GetCurrenciesBatchItems()
            Case BatchSection.ProductCategory

                Return GetProductCategoryBatchItems()
            Case BatchSection.ProductItems

                Return GetProductItemsBatchItems()
            Case BatchSection.SalesLedger

                Return GetSalesLedgerBatchItems()
            Case BatchSection.PurchaseLedger

                Return GetPurchaseLedgerBatchItems()
            Case BatchSection.SalesLedgerHistory
                Return GetSalesHistoryLedgerBatchItems()
            Case BatchSection.PurchaseLedgerHistory
                Return GetPurchaseHistoryLedgerBatchItems()
        End Select

        ' Unmatched sections return Nothing rather than an empty list, whereas a matched section
        ' whose licence is absent returns an empty list.
        Return Nothing
    End Function

    Private Function GetCurrenciesBatchItems() As List(Of BatchIntegrationItem)
        Dim items As New List(Of BatchIntegrationItem)

        Dim ethosSystem As PsSystem = AppObject.GetPsSystem()
        ' Currencies and warehouses are offered when any one of these three modules is licensed;
        ' OrElse stops testing at the first licensed one.
        If ethosSystem.IsModuleLicensed(PscrmModules.ElyzeEthosLegacyCrm) OrElse ethosSystem.IsModuleLicensed(PscrmModules.ElyzeEthosCrmFinance) OrElse ethosSystem.IsModuleLicensed(PscrmModules.ElyzeEthosCrmPurchase) Then
            items.Add(New CurrenciesImportItem(AppObject, ConnectionModule.CRM))
            items.Add(New WarehousesImportItem(AppObject, ConnectionModule.CRM))
        End If

        Return items
    End Function

    Private Function GetProductCategoryBatchItems() As List(Of BatchIntegrationItem)
        Dim items As New List(Of BatchIntegrationItem)

        Dim ethosSystem As PsSystem = AppObject.GetPsSystem()
        ' Product categories depend on this single licence; without it the section is an empty
        ' list.
        If ethosSystem.IsModuleLicensed(PscrmModules.ElyzeEthosLegacyCrm) Then
            items.Add(New ProductCategoriesImportItem(AppObject, ConnectionModule.CRM))
        End If

        Return items
    End Function

    Private Function GetProductItemsBatchItems() As List(Of BatchIntegrationItem)
        Dim items As New List(Of BatchIntegrationItem)

        Dim ethosSystem As PsSystem = AppObject.GetPsSystem()
        If ethosSystem.IsModuleLicensed(PscrmModules.ElyzeEthosLegacyCrm) Then
            items.Add(New StockItemsImportItem(AppObject, ConnectionModule.CRM))
            items.Add(New PriceItemsImportItem(AppObject, ConnectionModule.CRM))
            items.Add(New StockAssembliesImportItem(AppObject, ConnectionModule.CRM))

            'Check if int_udfmapping table is created
            Using table As New Database.SqlAnywhere.Table(AppObject)
                ' The UDF items are added only when the int_udfmapping table already exists; the
                ' Using block disposes the table helper as soon as the check is done.
                If (table.DoesTableExist("int_udfmapping")) Then
                    items.Add(New StockItemsUDFImportItem(AppObject))
                    items.Add(New PriceItemsUDFImportItem(AppObject))
                End If
            End Using

            ' Stock levels and special pricing follow the optional UDF items in list order. The
            ' special pricing builder checks the same licence again and adds its own table checks.
            items.Add(New StockLevelsImportItem(AppObject, ConnectionModule.CRM))
            items.AddRange(GetSpecialPricingBatchItems())
        End If

        Return items
    End Function

    Private Function GetSalesLedgerBatchItems() As List(Of BatchIntegrationItem)
        Dim items As New List(Of BatchIntegrationItem)
        Dim ethosSystem As PsSystem = AppObject.GetPsSystem()

        ' Every sales ledger item, including the conditional UDF and missing customer ones, sits
        ' behind this single licence; without it the section is empty.
        If ethosSystem.IsModuleLicensed(PscrmModules.ElyzeEthosCrmFinance) Then
            items.Add(New SalesLedgerImportItem(AppObject, ConnectionModule.Invoicing, Me))
            items.Add(New SalesLedgerSpecificImportItem(AppObject, ConnectionModule.Invoicing))

            'Check if int_udfmapping table is created
            Using table As New Database.SqlAnywhere.Table(AppObject)
                If (table.DoesTableExist("int_udfmapping")) Then
                    items.Add(New SalesLedgerUDFImportItem(AppObject))
                End If
            End Using

            ' The option arrives as text. For example, "1" or "3" adds the missing customer item,
            ' while "0" or a non-numeric value does not. "0.4" passes IsNumeric, but CInt rounds
            ' it to 0, so it is skipped too.
            Dim importEnabledDivisions As String = AppObject.GetPsSystem.GetSystemOption("enable missing divisions import")
            If IsNumeric(importEnabledDivisions) AndAlso CInt(importEnabledDivisions) > 0 Then
                items.Add(New MissingCustomerImportItem(AppObject))
            End If

            ' The VAT, address, analysis, terms and lookup items are added whenever the licence is
            ' present, independent of the UDF table and the divisions option.
            items.Add(New VatRatesImportItem(AppObject, ConnectionModule.Invoicing))
            items.Add(New VatCountryImportItem(AppObject, ConnectionModule.Invoicing))
            items.Add(New VatStatusImportItem(AppObject, ConnectionModule.Invoicing))
            items.Add(New DeliveryAddressUpdateImportItem(AppObject, ConnectionModule.Invoicing))
            items.Add(New SLAnalysisImportItem(AppObject, ConnectionModule.Invoicing))
            items.Add(New SLTermsImportItem(AppObject, ConnectionModule.Invoicing))
            items.Add(New SysLookupTextImportItem(AppObject, ConnectionModule.Invoicing))
        End If

        Return items
    End Function

    Private Function GetPurchaseLedgerBatchItems() As List(Of BatchIntegrationItem)
        Dim items As New List(Of BatchIntegrationItem)

        Dim ethosSystem As PsSystem = AppObject.GetPsSystem()
        ' Once this licence is present, all three purchase ledger items are added, including the
        ' missing supplier one. The sales ledger's missing customer item, by contrast, also needs
        ' a system option.
        If ethosSystem.IsModuleLicensed(PscrmModules.ElyzeEthosCrmPurchase) Then
            items.Add(New PurchaseLedgerImportItem(AppObject, ConnectionModule.Purchase))
            items.Add(New MissingSupplierImportItem(AppObject))
            items.Add(New PLAnalysisImportItem(AppObject, ConnectionModule.Purchase))
        End If

        Return items
    End Function

    Private Function GetSalesHistoryLedgerBatchItems() As List(Of BatchIntegrationItem)
        Dim items As New List(Of BatchIntegrationItem)

        Dim ethosSystem As PsSystem = AppObject.GetPsSystem()
        ' Sales history uses its own licence and connection module, separate from those of the
        ' sales ledger, so either section can be offered without the other.
        If ethosSystem.IsModuleLicensed(PscrmModules.ElyzeEthosCrmSales) Then
            items.Add(New SalesOrdersImportItem(AppObject, ConnectionModule.SalesHistory))
            items.Add(New OrderStatusImportItem(AppObject, ConnectionModule.SalesHistory))
            items.Add(New SalesOrderHeadersImportItem(AppObject, ConnectionModule.SalesHistory))
            items.Add(New SalesInvoicesAlphanumericImportItem(AppObject, ConnectionModule.SalesHistory))
            items.Add(New SalesInvoicesImportItem(AppObject, ConnectionModule.SalesHistory))
            items.Add(New SalesCreditsImportItem(AppObject, ConnectionModule.SalesHistory))
            items.Add(New SalesPaymentsImportItem(AppObject, ConnectionModule.SalesHistory))

        End If

        Return items
    End Function

    Private Function GetPurchaseHistoryLedgerBatchItems() As List(Of BatchIntegrationItem)
        Dim items As New List(Of BatchIntegrationItem)

        Dim ethosSystem As PsSystem = AppObject.GetPsSystem()
        ' Purchase history checks a different licence from the purchase ledger section, so the two
        ' sections are enabled independently.
        If ethosSystem.IsModuleLicensed(PscrmModules.ElyzeEthosCrmPurchase2) Then
            items.Add(New PurchaseOrdersImportItem(AppObject, ConnectionModule.PurchaseHistory))
            items.Add(New PurchaseOrdersCompletedImportItem(AppObject, ConnectionModule.PurchaseHistory))
            items.Add(New PurchasePaymentsImportItem(AppObject, ConnectionModule.PurchaseHistory))
        End If

        Return items
    End Function
    Private Function GetSpecialPricingBatchItems() As List(Of BatchIntegrationItem)
        Dim items As New List(Of BatchIntegrationItem)

        Using table As New Database.SqlAnywhere.Table(AppObject)
            ' The pricing items need the licence and both matrix tables. If either table is
            ' missing, none of the ten items is offered, so this list is all or nothing.
            If (AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.ElyzeEthosLegacyCrm) AndAlso table.DoesTableExist("dimensions_stk_price_matrix_adv") _
                    AndAlso table.DoesTableExist("dimensions_stk_matrix")) Then

                items.Add(New PriceListCustImportItem(AppObject, ConnectionModule.CRM))
                items.Add(New PriceListSettingsImportItem(AppObject, ConnectionModule.CRM))
                items.Add(New PriceListsImportItem(AppObject, ConnectionModule.CRM))
                items.Add(New PriceMatrixAdvImportItem(AppObject, ConnectionModule.CRM))
                items.Add(New PriceMatrixDetImportItem(AppObject, ConnectionModule.CRM))
                items.Add(New PriceMatrixSubAnaImportItem(AppObject, ConnectionModule.CRM))
                items.Add(New PriceMatrixWodImportItem(AppObject, ConnectionModule.CRM))
                items.Add(New PriceMatrixWodDetImportItem(AppObject, ConnectionModule.CRM))
                items.Add(New MatrixImportItem(AppObject, ConnectionModule.CRM))
                items.Add(New StkStock2ImportItem(AppObject, ConnectionModule.CRM))

            End If
        End Using

        Return items
    End Function

    Public Overrides Function GetValidationItems() As IEnumerable(Of ValidationItem)
        Dim items As New List(Of ValidationItem)

        ' Only a single connection validation item is returned, built from AppObject.
        items.Add(New ConnectionValidationItem(AppObject))

        Return items
    End Function

    Public Overrides Function GetDeveloperName() As String
        Return "WeldaVan"
    End Function

    Public Overrides Function GetFriendlyName() As String
        Return "Access Integration"
    End Function

    Public Overrides Function GetNewConnectionManager(connectionName As String, connectionFactory As ConnectionFactory) As ConnectionManager
        ' A new connection object is built on each call from the requested name, AppObject and the
        ' factory the caller supplies; nothing is cached here.
        Return New AccessConnection(connectionName, AppObject, connectionFactory)
    End Function

    ' The factories the CRM asks an extension for (007's product push, 028's credit check) are this plug-in's own.
    Public Overrides Function GetProductFactory() As WeldaVan.Integration.ProductFactory
        ' Each call returns a new factory bound to this extension instance rather than a shared
        ' one.
        Return New Factory.ProductFactory(Me)
    End Function

    Public Overrides Function GetSalesLedgerFactory() As WeldaVan.Integration.SalesLedgerFactory
        ' As with the product factory, a new sales ledger factory bound to this extension is
        ' created on every call.
        Return New Factory.SalesLedgerFactory(Me)
    End Function
End Class
