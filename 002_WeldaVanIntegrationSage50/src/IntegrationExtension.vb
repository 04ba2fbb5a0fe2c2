' Registers the Sage 50 plug-in with the CRM integration framework. It names the extension,
' reports its supported features, supplies connection managers and factories, and decides which
' import items make up a batch run. GetAvailableBatchItems assembles the full run from the
' licensed modules, while GetBatchItemsBySection returns one section's items on demand. Both draw
' on the same private builder functions, so a change to a builder affects both paths. The builders
' consult system options and database tables at call time, so the lists can differ between runs.
Imports WeldaVan.Database

Public Class IntegrationExtension
    Inherits WeldaVan.Integration.IntegrationExtension
    Public Sub New(app As WeldaVan.App)
        MyBase.New(app)
    End Sub

    ''' <summary>
    ''' The parameterless form binds to the shared App instance; ScheduleItem creates the extension
    ''' this way.
    ''' </summary>
    Public Sub New()
        MyBase.New(WeldaVan.App.SharedInstance())
    End Sub

    Public Overrides ReadOnly Property ExtensionName() As String
        Get
            Return "WeldaVan.Integration.Sage50.IntegrationExtension"
        End Get
    End Property


    Public Overrides Function GetNewConnectionManager(connectionName As String, connectionFactory As Database.ConnectionFactory) As Database.ConnectionManager
        ' Every call builds a fresh ConnectionManager for the named connection with the given
        ' factory; nothing is cached here.
        Return New Database.ConnectionManager(connectionName, Me.AppObject, connectionFactory)
    End Function

    Public Overrides Function GetDeveloperName() As String
        Return "WeldaVan"
    End Function

    Public Overrides Function GetFriendlyName() As String
        Return "WeldaVan Integration to Sage 50"
    End Function
    Public Overrides Function FriendlyName() As String
        ' Delegates to GetFriendlyName, so both name members return the same text.
        Return GetFriendlyName()
    End Function

    Public Overrides Function GetPluginVersion() As String
        ' Reports the version of the assembly this code is compiled into.
        Return My.Application.Info.Version.ToString()
    End Function

    Public Overrides Function IsFeatureSupported(ao_feature As IntegrationFeature) As Boolean
        ' Only offline order import and importing any new records are claimed; every other feature
        ' reports False.
        Select Case ao_feature
            Case IntegrationFeature.OfflineOrdersImporter, IntegrationFeature.ImportAnyNewRecords
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Overrides Function GetAvailableBatchItems() As System.Collections.Generic.List(Of BatchIntegrationItem)
        Dim lo_list As New List(Of BatchIntegrationItem)
        ' Currencies and warehouses come in when either PSOL or MLFC is licensed, and they are
        ' added only once even when both are.
        If MyBase.AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.PSOL) Or MyBase.AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.MLFC) Then
            lo_list.AddRange(GetCurrenciesBatchItems())
        End If
        ' The blocks run in a fixed order (currencies, products, ledgers, history, stock, offline
        ' orders), and that is the order the items appear in the returned list.
        If MyBase.AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.PSOL) Then
            lo_list.AddRange(GetProductCategoryBatchItems())
            lo_list.AddRange(GetProductItemsBatchItems())
        End If
        If MyBase.AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.MLFC) Then
            ' Sales ledger items need MLFC, while purchase and history items each need their own
            ' module, so PSOL alone brings no ledger imports.
            lo_list.AddRange(GetSalesLedgerBatchItems())
        End If
        If MyBase.AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.PurchaseLedger) Then
            lo_list.AddRange(GetPurchaseLedgerBatchItems())
        End If
        If MyBase.AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.SalesHistory) Then
            lo_list.AddRange(GetSalesHistoryLedgerBatchItems())
        End If
        If MyBase.AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.PurchaseHistory) Then
            lo_list.AddRange(GetPurchaseHistoryLedgerBatchItems())
        End If

        ' The available-stock items come from the shared import library rather than this plug-in,
        ' and they take only the App object.
        If MyBase.AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.PSOL) Then
            lo_list.Add(New WeldaVan.Import.Common.AvailableStockProcessListItem(Me.AppObject))
            lo_list.Add(New WeldaVan.Import.Common.AvailableStockWarehouseProcessListItem(Me.AppObject))
        End If

        If MyBase.AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.OfflineOrders) Then
            lo_list.AddRange(GetOfflineOrdersBatchItems())
        End If

        Return lo_list
    End Function

    Public Overrides Function GetBatchItemsBySection(ao_importSection As BatchSection) As System.Collections.Generic.List(Of BatchIntegrationItem)
        ' Sections are returned regardless of licensing, unlike GetAvailableBatchItems. Any
        ' section not listed here yields Nothing, so callers must handle a null list.
        Select Case ao_importSection
            Case BatchSection.Currencies
                Return Me.GetCurrenciesBatchItems()
            Case BatchSection.ProductCategory
                Return Me.GetProductCategoryBatchItems()
            Case BatchSection.ProductItems
                Return Me.GetProductItemsBatchItems()
            Case BatchSection.SalesLedger
                Return Me.GetSalesLedgerBatchItems()
            Case BatchSection.PurchaseLedger
                Return Me.GetPurchaseLedgerBatchItems()
            Case BatchSection.SalesHistoryLedger
                Return Me.GetSalesHistoryLedgerBatchItems()
            Case BatchSection.PurchaseHistoryLedger
                Return Me.GetPurchaseHistoryLedgerBatchItems()
            Case BatchSection.OfflineOrderFeedback
                Return Me.GetOfflineOrdersBatchItems()
            Case Else
                Return Nothing
        End Select
    End Function


    Private Function GetOfflineOrdersBatchItems()
        Dim ll_list As New List(Of BatchIntegrationItem)
        ' The confirmation item receives this extension as well as the App object.
        ll_list.Add(New ConfirmOfflineOrdersItem(MyBase.AppObject, Me))
        Return ll_list
    End Function

    Private Function GetCurrenciesBatchItems() As List(Of BatchIntegrationItem)
        Dim ll_list As New List(Of BatchIntegrationItem)

        ' Currencies and warehouses both run on the Products connection module.
        ll_list.Add(New CurrenciesImportItem(ConnectionModule.Products, MyBase.AppObject))

        'Catelogue between SAGE and PSOL
        ll_list.Add(New WarehousesImportItem(ConnectionModule.Products, MyBase.AppObject))
        Return ll_list

    End Function

    Private Function GetProductCategoryBatchItems() As List(Of BatchIntegrationItem)
        Dim ll_list As New List(Of BatchIntegrationItem)

        'From PCM Main Catelogue SAGE to PSOL
        ll_list.Add(New ProductCategoriesImportItem(ConnectionModule.Products, MyBase.AppObject))
        Return ll_list

    End Function

    Private Function GetProductItemsBatchItems() As List(Of BatchIntegrationItem)
        Dim ll_list As New List(Of BatchIntegrationItem)

        ' Used only to check for the optional Sage 50 price tables before the price items are
        ' added.
        Dim lo_table As New Database.SqlAnywhere.Table(Me.AppObject)

        'From PCM Main Catelogue SAGE to PSOL
        ll_list.Add(New DepartmentImportItem(ConnectionModule.Products, MyBase.AppObject))
        ll_list.Add(New ProductItemsImportItem(ConnectionModule.Products, MyBase.AppObject, Me))

        'PricelistItem in SAGE sage50_price and read into PSOL
        If lo_table.DoesTableExist("sage50_price") AndAlso lo_table.DoesTableExist("sage50_price_list") Then
            ll_list.Add(New SagePriceListImportItem(ConnectionModule.Products, MyBase.AppObject))
            'Imports pricing into PSOL
            ll_list.Add(New SagePriceImportItem(ConnectionModule.Products, MyBase.AppObject))
        End If

        'From PCM Main Catelogue SAGE to PSOL
        ll_list.Add(New PricelistProductImportItem(ConnectionModule.Products, MyBase.AppObject))

        'From PCM Main Catelogue SAGE to PSOL
        ll_list.Add(New PricelistCustomerImportItem(ConnectionModule.Products, MyBase.AppObject))

        'From SAGE
        ll_list.Add(New DiscountMatrixImportItem(ConnectionModule.Products, MyBase.AppObject))

        'Set stock levels (the SOH field) IF Primary warehouse is selected.
        'From SAGE
        ll_list.Add(New StockLevelsImportItem(ConnectionModule.Products, MyBase.AppObject))

        Return ll_list
    End Function

    Private Function GetSalesLedgerBatchItems() As List(Of BatchIntegrationItem)
        Dim ll_list As New List(Of BatchIntegrationItem)

        'From PCM Main Catelogue PSOL to SAGE
        ll_list.Add(New VatRatesImportItem(ConnectionModule.SalesLedger, MyBase.AppObject))

        'From VatCountryImportItem  >> PCM Main Catelogue 
        ll_list.Add(New VatCountryImportItem(ConnectionModule.SalesLedger, MyBase.AppObject))

        'DEBTORS AND TRANSACTIONS READ INTO CRM
        ll_list.Add(New SalesLedgerImportItem(ConnectionModule.SalesLedger, MyBase.AppObject, Me))
        Dim ls_reply As String
        ' The option is looked up without an operating company. Any numeric value above zero, e.g.
        ' "1", enables the item, while blank, "0" or non-numeric text leaves it off.
        ls_reply = MyBase.AppObject.GetPsSystem.GetSystemOption("enable missing divisions import")
        If IsNumeric(ls_reply) AndAlso CInt(ls_reply) > 0 Then
            'DEBTORS AND TRANSACTIONS READ INTO CRM
            ll_list.Add(New MissingCustomerImportItem(MyBase.AppObject))
        End If

        ' Added only when the aged debtors DataWindow object can be created.
        If IncludeAgedDebtorsImportItem() Then ll_list.Add(New AgedDebtorsImportItem(ConnectionModule.SalesLedger, MyBase.AppObject))

        Return ll_list

    End Function

    Private Function IncludeAgedDebtorsImportItem() As Boolean
        Try
            ' Creating the datastore is a probe: success means the object is present, and any
            ' exception means it is not. The instance itself is discarded.
            Dim ds As New WeldaVan.DataWindow.DataStore("br_rber_accimp_ageddebtors_prospect", MyBase.AppObject)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function GetPurchaseLedgerBatchItems() As List(Of BatchIntegrationItem)
        Dim ll_list As New List(Of BatchIntegrationItem)

        'SUPPLIERS READ INTO CRM
        ll_list.Add(New PurchaseLedgerImportItem(ConnectionModule.PurchaseLedger, MyBase.AppObject))

        Dim ls_reply As String
        ' This is the same option the sales ledger reads, so one setting turns on both the missing
        ' customer and the missing supplier imports.
        ls_reply = MyBase.AppObject.GetPsSystem.GetSystemOption("enable missing divisions import")
        If IsNumeric(ls_reply) AndAlso CInt(ls_reply) > 0 Then
            ll_list.Add(New MissingSupplierImportItem(MyBase.AppObject))
        End If

        Return ll_list

    End Function

    Private Function GetSalesHistoryLedgerBatchItems() As List(Of BatchIntegrationItem)
        Dim ll_list As New List(Of BatchIntegrationItem)
        'From SAGE to PSOL a Customer Sales Orders (sorder)
        ll_list.Add(New SalesOrdersImportItem(ConnectionModule.SalesOrders, MyBase.AppObject))
        'From SAGE to PSOL lines (sorderd)
        ll_list.Add(New SalesOrderHeadersImportItem(ConnectionModule.SalesOrders, MyBase.AppObject))

        'INVOICES AND SALES TRANSACTIONS READ INTO CRM
        ll_list.Add(New SalesUnpostedInvoicesImportItem(ConnectionModule.SalesOrders, MyBase.AppObject))

        'INVOICES AND SALES TRANSACTIONS READ INTO CRM
        ll_list.Add(New OldSalesInvoicesImportItem(ConnectionModule.SalesOrders, MyBase.AppObject))
        'CREDITS AND CUSTOMER PURCHASE HISTORY READ INTO CRM
        ll_list.Add(New OldSalesCreditsImportItem(ConnectionModule.SalesOrders, MyBase.AppObject))

        'Sales audit trail 
        ll_list.Add(New AuditHeaderImportItem(ConnectionModule.SalesOrders, MyBase.AppObject))
        ll_list.Add(New AuditSplitImportItem(ConnectionModule.SalesOrders, MyBase.AppObject))

        'Sales audit trail 
        ll_list.Add(New AuditUsageImportItem(ConnectionModule.SalesOrders, MyBase.AppObject))

        ll_list.Add(New OldSalesPaymentsImportItem(ConnectionModule.SalesOrders, MyBase.AppObject))
        ll_list.Add(New SalesPaymentsHistoryImportItem(ConnectionModule.SalesOrders, MyBase.AppObject))

        Return ll_list

    End Function

    Private Function GetPurchaseHistoryLedgerBatchItems() As List(Of BatchIntegrationItem)
        Dim ll_list As New List(Of BatchIntegrationItem)
        ' Purchase history items run on the VisualCRMERP connection module rather than
        ' PurchaseLedger.
        ll_list.Add(New PurchaseOrdersImportItem(ConnectionModule.VisualCRMERP, MyBase.AppObject))
        ll_list.Add(New PurchaseOrdersUnpostedImportItem(ConnectionModule.VisualCRMERP, MyBase.AppObject))
        ll_list.Add(New PurchaseOrdersPostedImportItem(ConnectionModule.VisualCRMERP, MyBase.AppObject))


        Return ll_list

    End Function

    Public Overrides Function GetLogSections() As System.Collections.Generic.IEnumerable(Of LogSection)
        Dim ll_list As New List(Of LogSection)
        ll_list.Add(New LogSection("sageintegration.sdohelper", "Sage Data Objects Helper"))
        ll_list.Add(New LogSection("sageintegration.sdohelper", "Sage Aged Debtors"))
        Return ll_list
    End Function

    ' The factories the CRM asks an extension for (007's product push, 028's credit check) are this plug-in's own.
    Public Overrides Function GetProductFactory() As WeldaVan.Integration.ProductFactory
        ' Each call returns a new factory that holds this extension.
        Return New Factory.ProductFactory(Me)
    End Function

    Public Overrides Function GetSalesLedgerFactory() As WeldaVan.Integration.SalesLedgerFactory
        Return New Factory.SalesLedgerFactory(Me)
    End Function
End Class
