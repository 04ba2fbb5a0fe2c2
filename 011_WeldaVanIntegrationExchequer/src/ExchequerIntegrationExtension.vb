' Plugs Exchequer accounting into the host application by overriding the integration extension's
' hooks for identity, connection managers, feature flags, log sections, validation items and
' detail types. Batch import items are built per section by private builders, each gated on module
' licences or system options, and GetAvailableBatchItems combines them into one list. Ledger
' lookups and creation each open and close a toolkit through an ExchequerConnectionManager for the
' operating company's sales ledger connection. New sales ledgers start from a replaceable
' division-to-Ledger generator that the constructor sets. The job methods delegate to a new
' JobFactory on every call.
Imports System.IO
Imports System.Collections.Generic

Imports WeldaVan.VbLib.Utility
Imports System.ComponentModel

''' <summary>Provides Exchequer Integration Functionality into Prospect</summary>
Public Class ExchequerIntegrationExtension
    Inherits WeldaVan.Integration.IntegrationExtension

    ''' <summary>
    ''' Caches only a True result of UseJobReports; while it stays False, every read queries the
    ''' database again.
    ''' </summary>
    Private _useJobReports As Boolean = False

    Public Sub New(ByVal appObject As Global.WeldaVan.App)
        MyBase.New(appObject)

        ' Sets the default generator that CreateSalesLedger uses to turn a division number into a
        ' Ledger; LedgerGenerator can replace it after construction.
        mo_ledgerGenerator = AddressOf CreateLedgerFromDivno
    End Sub

    ''' <summary>Provides the current version of the plug-in </summary>
    ''' <returns>Plug-in Version</returns>
    Public Overrides Function GetPluginVersion() As String
        Return My.Application.Info.Version.ToString(4)
    End Function

    Public Overrides ReadOnly Property ExtensionName() As String
        Get
            Return "WeldaVan.Integration.Exchequer"
        End Get
    End Property

    Public Overrides Function GetDeveloperName() As String
        Return "WeldaVan"
    End Function

    Public Overrides Function GetFriendlyName() As String
        Return "Prospect Exchequer Integration"
    End Function

    Public Overrides Function GetNewConnectionManager(ByVal connectionName As String, connectionFactory As Database.ConnectionFactory) As Database.ConnectionManager
        Return New ExchequerConnectionManager(connectionName, AppObject, connectionFactory)
    End Function

    Public ReadOnly Property UseJobReports() As Boolean
        Get
            ' Only a False value is re-evaluated, so once job costing is detected, later changes
            ' to the table or the option are not seen by this instance.
            If Not _useJobReports Then
                Using table As New Database.SqlAnywhere.Table(AppObject)
                    ' Both conditions must hold: the exch_jc_job table must exist and the "enable
                    ' exch job costing" option must be exactly "1". AndAlso skips the option
                    ' lookup when the table is missing.
                    _useJobReports = _
                        table.DoesTableExist("exch_jc_job") AndAlso _
                        AppObject.GetPsSystem.GetSystemOption("enable exch job costing") = "1"
                End Using
            End If

            Return _useJobReports
        End Get
    End Property

    ''' <summary>
    ''' Turns a toolkit open return code into readable text; 0 also maps to a message, so callers
    ''' must check for success before showing this as an error.
    ''' </summary>
    Public Shared Function GetToolkitOpenErrorText(ByVal ai_toolkitReturnCode As Integer) As String
        Select Case ai_toolkitReturnCode
            Case -4 : Return "Invalid Data Directory"
            Case -3 : Return "Btrieve not available"
            Case -2 : Return "Toolkit already open"
            Case 0 : Return "All files opened successfully"
            Case 12 : Return "Unable to locate data file"
            Case 14 : Return "Damaged Pre-Image file; repair data"
            Case 15 : Return "Attempted to import multi currency data into single currency system"
            Case 16 : Return "Attempted to import single-currency data into multi currency system"
            Case 18 : Return "Unable to open / find ExchDLL.INI"
            Case 20 : Return "Unable to locate Btrieve Library / Invalid Exchequer Path"
            ' Any code from 30001 to 30999 maps to the same Btrieve file message, so the failing
            ' file has to be read from the toolkit's last error string.
            Case 30001 To 30999
                Return "Error opening Btrieve files. Check LastErrorString property for details of the file"
            Case 32759 : Return "Timeout in User Security Sub-System"
            Case 32760 : Return "Unable to load the Security Sub-System"
            Case 32761 : Return "This Company Data Set is not part of the active Exchequer Installation"
            Case 32762 : Return "The COM Toolkit is already being used in another instance, see Instancing for details"
            Case 32767 : Return "Invalid DLL Release Code"
            Case 32762 : Return "This instance of the Toolkit is already in use "
            Case 32763 : Return "Unknown error checking User Count Security - Check Last Error String"
            Case 32764 : Return "User Count Exceeded"
            Case 32765 : Return "Logged in User Counts corrupted (run Logged In users Report to fix)"
            Case 32766 : Return "Failed to load User Count Security Functions"
            ' Codes not listed, such as 1 or -1, fall back to a generic message and raise no
            ' exception.
            Case Else : Return "Unknown Error."
        End Select
    End Function

    ''' <summary>
    ''' Exposes the function that CreateSalesLedger calls with a division number to get a pre-filled
    ''' Ledger; setting it replaces CreateLedgerFromDivno for this instance.
    ''' </summary>
    Public Property LedgerGenerator() As Func(Of Integer, Ledger)
        Get
            Return mo_ledgerGenerator
        End Get
        Set(ByVal value As Func(Of Integer, Ledger))
            mo_ledgerGenerator = value
        End Set
    End Property

    ''' <summary>
    ''' Job import is the only feature this extension reports as supported; interaction import and
    ''' every other feature return False.
    ''' </summary>
    Public Overrides Function IsFeatureSupported(ByVal ao_feature As IntegrationFeature) As Boolean
        Select Case ao_feature
            Case IntegrationFeature.InteractionImport : Return False
            Case IntegrationFeature.JobImport : Return True
            Case Else : Return False
        End Select
    End Function

    ''' <summary>Provides a list of all items that can be imported on a batch basis</summary>
    ''' <returns>List of batch items</returns>
    ''' <remarks>Each batch item will be an instance of the BatchItemInstance</remarks>
    Public Overrides Function GetAvailableBatchItems() As List(Of BatchIntegrationItem)
        ' Items are appended in a fixed order: currency and warehouse, then product, sales ledger,
        ' customer, purchase ledger, supplier, history and payment items, then three stock and
        ' offline-order items that are always added.
        Dim list As New List(Of BatchIntegrationItem)()

        ' Or evaluates both licence checks. Currency items still appear only if SalesHistory is
        ' licensed, because GetCurrencyImportItems checks that licence itself.
        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.InventoryControl) Or _
            AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.SalesLedger) Then
            list.AddRange(GetCurrencyImportItems())
            list.AddRange(GetWarehouseImportItems())
        End If

        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.InventoryControl) Then
            list.AddRange(GetProductCategoryImportItems())
            list.AddRange(GetProductItemsImportItems())
        End If

        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.SalesLedger) Then
            list.AddRange(GetSalesLedgerImportItems())
            list.AddRange(GetCustomerImportItems())
        End If

        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.PurchaseLedger) Then
            list.AddRange(GetPurchaseLedgerImportItems())
            list.AddRange(GetSupplierImportItems())
        End If

        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.SalesHistory) Then
            list.AddRange(GetSalesHistoryImportItems())
            list.AddRange(GetSalesPaymentsImportItems())
        End If

        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.PurchaseHistory) Then
            list.AddRange(GetPurchaseHistoryImportItems())
            list.AddRange(GetPurchasePaymentsImportItems())
        End If

        ' These three items are added whatever modules are licensed, so the list is never empty.
        list.Add(New Import.Common.AvailableStockProcessListItem(AppObject))
        list.Add(New Import.Common.AvailableStockWarehouseProcessListItem(AppObject))
        list.Add(New ConfirmOfflineOrdersItem(AppObject, Me))

        Return list
    End Function

    ''' <summary>
    ''' Returns the builder's list for one section. Sections without a case here yield Nothing
    ''' rather than an empty list, so callers must handle Nothing.
    ''' </summary>
    Public Overrides Function GetBatchItemsBySection(ByVal ao_importSection As BatchSection) As System.Collections.Generic.List(Of BatchIntegrationItem)
        Select Case ao_importSection
            Case BatchSection.ProductCategories : Return GetProductCategoryImportItems()
            Case BatchSection.ProductItems : Return GetProductItemsImportItems()
            Case BatchSection.SalesLedger : Return GetSalesLedgerImportItems()
            Case BatchSection.Customer : Return GetCustomerImportItems()
            Case BatchSection.PurchaseLedger : Return GetPurchaseLedgerImportItems()
            Case BatchSection.Supplier : Return GetSupplierImportItems()
            Case BatchSection.FCurrency : Return GetCurrencyImportItems()
            Case BatchSection.SalesHistory : Return GetSalesHistoryImportItems()
            Case BatchSection.SalesPayments : Return GetSalesPaymentsImportItems()
            Case BatchSection.PurchaseHistory : Return GetPurchaseHistoryImportItems()
            Case BatchSection.PurchasePayments : Return GetPurchasePaymentsImportItems()
            Case Else : Return Nothing
        End Select
    End Function

    Private Function GetWarehouseImportItems() As List(Of BatchIntegrationItem)
        Dim reval As New List(Of BatchIntegrationItem) From {
          {New WarehouseImportItem(AppObject)}
        }
        Return reval
    End Function

    ''' <summary>
    ''' Returns an empty list unless "enable missing divisions import" is numeric and greater than
    ''' zero. For example, "0", "" or "yes" give no customer items, while "1" gives the division
    ''' import and the delivery address update.
    ''' </summary>
    Private Function GetCustomerImportItems() As List(Of BatchIntegrationItem)
        Dim reval As New List(Of BatchIntegrationItem)

        Dim ls_divisionsImport As String = AppObject.GetPsSystem.GetSystemOption("enable missing divisions import")
        If IsNumeric(ls_divisionsImport) AndAlso CInt(ls_divisionsImport) > 0 Then
            reval.Add(New ExchequerDivisionCustomerImport(AppObject))
            reval.Add(New DeliveryAddressUpdateImportItem(AppObject))

            ' The division and contact update items need the divisions import option and also
            ' "enable accounts to crm sync" set to exactly "1".
            If AppObject.GetPsSystem.GetSystemOption("enable accounts to crm sync") = "1" Then
                reval.Add(New WeldaVan.Import.Common.DivisionUpdateImportItem(AppObject))
                reval.Add(New ContactUpdateImportItem())
            End If
        End If

        Return reval
    End Function

    Private Function GetSupplierImportItems() As List(Of BatchIntegrationItem)
        Dim reval As New List(Of BatchIntegrationItem)

        ' Repeats the PurchaseLedger licence check so that a direct call from
        ' GetBatchItemsBySection is gated the same way as GetAvailableBatchItems.
        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.PurchaseLedger) Then
            Dim ls_divisionsImport As String = AppObject.GetPsSystem.GetSystemOption("enable missing divisions import")
            If IsNumeric(ls_divisionsImport) AndAlso CInt(ls_divisionsImport) > 0 Then
                ' Replaces the empty list with a one-item list holding the supplier division
                ' import.
                reval = (New BatchIntegrationItem() {New ExchequerDivisionSupplierImport(AppObject)}).ToList()
            End If
        End If

        Return reval
    End Function

    Private Function GetProductCategoryImportItems() As List(Of BatchIntegrationItem)
        Dim reval As New List(Of BatchIntegrationItem)
        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.InventoryControl) Then
            reval.Add(New ProductCategoriesImportItem(AppObject))
        End If

        Return reval
    End Function

    ''' <summary>
    ''' With InventoryControl licensed, returns the full set of product items. With only SalesLedger
    ''' licensed, returns just the warehouse item. With neither, returns an empty list.
    ''' </summary>
    Private Function GetProductItemsImportItems() As List(Of BatchIntegrationItem)
        Dim reval As New List(Of BatchIntegrationItem)
        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.InventoryControl) Then
            reval.Add(New ProductItemsImportItem(AppObject))
            reval.Add(New ProductItemsXtraUdfImportItem(AppObject))
            reval.Add(New ProductBOMImportItem(AppObject))
            reval.Add(New ProductSuppliersImportItem(AppObject))
            reval.Add(New StockByWarehouseImportItem(AppObject))
            reval.Add(New AccountDiscountImportItem(AppObject))
            reval.Add(New StockPriceBandsImportItem(AppObject))
            reval.Add(New StockQuantityBreakImportItem(AppObject))
        ElseIf AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.SalesLedger) Then
            reval.Add(New WarehouseImportItem(AppObject))
        End If

        Return reval
    End Function

    Private Function GetSalesLedgerImportItems() As List(Of BatchIntegrationItem)
        Dim reval As New List(Of BatchIntegrationItem)
        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.SalesLedger) Then
            reval.Add(New SalesLedgerImportItem(AppObject, Me))
            reval.Add(New SalesLedgerXtraUDFImportItem(AppObject))
            reval.Add(New VATRateImportItem(AppObject))
            reval.Add(New VATCountryImportItem(AppObject))
            reval.Add(New GeneralLedgerImportItem(AppObject))
        End If

        Return reval
    End Function

    Private Function GetPurchaseLedgerImportItems() As List(Of BatchIntegrationItem)
        Dim reval As New List(Of BatchIntegrationItem)
        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.PurchaseLedger) Then
            reval.Add(New PurchaseLedgerImportItem(AppObject))
            reval.Add(New PurchaseLedgerXtraUDFImportItem(AppObject))
        End If

        Return reval
    End Function

    ''' <summary>
    ''' Gated on SalesHistory rather than a ledger licence, so currencies are imported only when
    ''' sales history is licensed.
    ''' </summary>
    Private Function GetCurrencyImportItems() As List(Of BatchIntegrationItem)
        Dim reval As New List(Of BatchIntegrationItem)
        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.SalesHistory) Then
            reval.Add(New FCurrencyImportItem(AppObject))
        End If

        Return reval
    End Function

    Private Function GetSalesHistoryImportItems() As List(Of BatchIntegrationItem)
        Dim reval As New List(Of BatchIntegrationItem)
        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.SalesHistory) Then
            reval.Add(New SalesOrdersImportItem(AppObject))
            reval.Add(New SalesOrderHeadersImportItem(AppObject))

            reval.Add(New InvoicesImportItem(AppObject))
            reval.Add(New JournalInvoicesImportItem(AppObject))
            reval.Add(New SalesReceiptWithInvoiceImportItem(AppObject))
            reval.Add(New SalesCreditImportItem(AppObject))
            reval.Add(New JournalCreditImportItem(AppObject))
            reval.Add(New SalesRefundImportItem(AppObject))

            reval.Add(New DepartmentImportItem(AppObject))

            ' The cost centre, job type, job analysis and job items depend on UseJobReports, which
            ' queries the database the first time and again after each False result.
            If UseJobReports Then
                reval.Add(New CostCentreImportItem(AppObject))
                reval.Add(New JobTypesImportItem(AppObject))
                reval.Add(New JobAnalysesImportItem(AppObject))
                reval.Add(New JobImportItem(AppObject))
            End If

            reval.Add(New OrdersSerialBatchImportItem(AppObject))
            reval.Add(New TransactionSerialBatchImportItem(AppObject))
        End If

        Return reval
    End Function

    Private Function GetSalesPaymentsImportItems() As List(Of BatchIntegrationItem)
        Dim reval As New List(Of BatchIntegrationItem)
        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.SalesHistory) Then
            reval.Add(New PaymentsImportItem(AppObject))
        End If

        Return reval
    End Function

    Private Function GetPurchaseHistoryImportItems() As List(Of BatchIntegrationItem)
        Dim reval As New List(Of BatchIntegrationItem)
        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.PurchaseHistory) Then
            reval.Add(New PurchaseOrdersImportItem(AppObject))
            reval.Add(New PurchaseInvoiceImportItem(AppObject))
            reval.Add(New PurchaseJournalInvoicesImportItem(AppObject))
            reval.Add(New PurchaseCreditImportItem(AppObject))
        End If

        Return reval
    End Function

    Private Function GetPurchasePaymentsImportItems() As List(Of BatchIntegrationItem)
        Dim reval As New List(Of BatchIntegrationItem)
        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.PurchaseHistory) Then
            reval.Add(New PurchasePaymentsImportItem(AppObject))
        End If

        Return reval
    End Function

    ''' <summary>Provides a product factory</summary>
    ''' <returns>The product factory</returns>
    Public Overrides Function GetProductFactory() As Integration.ProductFactory
        Return New ProductFactory(Me)
    End Function

    ''' <summary>Determines if there is an existing Purchase Ledger for a given code</summary>
    ''' <param name="as_opco">Operating Company</param>
    ''' <param name="as_code">Ledger Code</param>
    ''' <returns>True if ledger exists</returns>
    Public Function HasPurchaseLedger(ByVal as_opco As String, ByVal as_code As String) As Boolean
        ' Purchase and sales checks share HasLedger, so this returns True if the code exists as
        ' either a supplier or a customer.
        Return HasLedger(as_opco, as_code)
    End Function

    ''' <summary>Determines if there is an existing Sales Ledger for a given code</summary>
    ''' <param name="as_opco">Operating Company</param>
    ''' <param name="as_code">Ledger Code</param>
    ''' <returns>True if ledger exists</returns>
    Public Function HasSalesLedger(ByVal as_opco As String, ByVal as_code As String) As Boolean
        ' Same check as HasPurchaseLedger: a customer or supplier with this code in the operating
        ' company makes it True.
        Return HasLedger(as_opco, as_code)
    End Function

    ''' <summary>
    ''' Returns -1 if the division cannot be loaded. Otherwise it builds a Ledger with the
    ''' generator, sets its code to as_pk, shows the edit dialog unless ab_silent is set, and saves
    ''' it in the division's operating company.
    ''' </summary>
    Private Function CreateSalesLedger(ByVal ai_divno As Integer, ByVal ab_silent As Boolean, ByVal as_pk As String, ByVal ao_parent As System.Windows.Forms.IWin32Window) As Long
        Dim lo_ledger As New Ledger()
        Using lo_division As New WeldaVan.XmlApi.Division(AppObject)
        If lo_division.Load(ai_divno) < 0 Then Return -1

        ' Replaces the Ledger created above with the generator's result, so a custom generator's
        ' values are what get edited and saved.
        lo_ledger = mo_ledgerGenerator(ai_divno)
        lo_ledger.Code = as_pk

        If Not ab_silent Then
            ShowLedgerEdit(lo_ledger, ao_parent)
        End If

        ' Passes the division's operating company to the overload, which opens the toolkit for
        ' that company's sales ledger connection.
        Return CreateSalesLedger(lo_division.GetItem(1, "division_opcompany"), lo_ledger)
        End Using
    End Function

    ''' <summary>
    ''' Opens the toolkit, adds a customer account, copies the ledger fields onto it, saves it and
    ''' closes the toolkit. It returns 1 once these calls finish without an exception, and the
    ''' result of Save is not examined.
    ''' </summary>
    Private Function CreateSalesLedger(ByVal as_opco As String, ByVal ao_ledger As Ledger) As Long
        ' A Nothing connection factory is passed, so the manager is built only from the connection
        ' name and the application object.
        Using toolkit As New ExchequerConnectionManager(AppObject.GetPsSystem.GetConnectionName(as_opco, Database.ConnectionModule.SalesLedger), AppObject, Nothing)
            With toolkit.Toolkit
                .OpenToolkit()

                Dim lo_customer As Enterprise04.IAccount = .Customer.Add()

                AssignLedger(lo_customer, ao_ledger)

                lo_customer.Save()

                .CloseToolkit()
            End With
        End Using

        Return 1
    End Function

    ''' <summary>Determines if a job already exists</summary>
    ''' <param name="as_opco">Operating Company</param>
    ''' <param name="as_jobCode">Code of Job</param>
    ''' <returns>True if job exists</returns>
    <Obsolete("Use a Job Factory instead")>
    Public Function JobExists(ByVal as_opco As String, ByVal as_jobCode As String) As Boolean
        ' Each call creates a new JobFactory; callers needing several job operations can keep one
        ' factory instead.
        Return New JobFactory(AppObject).JobExists(as_opco, as_jobCode)
    End Function

    ''' <summary>Provides the next job code in a given operating company</summary>
    ''' <param name="as_opco">Operating Company</param>
    ''' <param name="as_codePrefix">Prefix of desired code, e.g. AXIS</param>
    ''' <returns>Prefix amended with next available nnn numerical part of the job code, e.g. AXIS000</returns>
    <Obsolete("Use a Job Factory instead")>
    Public Function GetNextJobCode(ByVal as_opco As String, ByVal as_codePrefix As String) As String
        ' For example, prefix "AXIS" gives a code such as "AXIS000", as worked out by the
        ' JobFactory.
        Return New JobFactory(AppObject).GetNextJobCode(as_opco, as_codePrefix)
    End Function

    ''' <summary>Creates a job</summary>
    ''' <param name="ao_report">Report from which job is to be created</param>
    ''' <param name="ai_row">Row of report to create job from</param>
    <Obsolete("Use a Job Factory instead")>
    Public Sub CreateJob(ByVal ao_report As DataWindow.DataStore, ByVal ai_row As Integer)
        Dim jobFactory As New JobFactory(AppObject)
        jobFactory.CreateJob(ao_report, ai_row)
    End Sub

    ''' <summary>Creates Or updates a job</summary>
    ''' <param name="ao_report">Report from which job is To be created Or updated</param>
    ''' <param name="ai_row">Row of report to create Or update job from</param>
    ''' <remarks>Used over CreateJob when the import option to update jobs instead of create them is set</remarks>
    <Obsolete("Use a Job Factory instead")>
    Public Sub CreateOrUpdateJob(ByVal ao_report As DataWindow.DataStore, ByVal ai_row As Integer)
        Dim jobFactory As New JobFactory(AppObject)
        ' Delegates to the factory's create-or-update path instead of the create-only path used by
        ' CreateJob.
        jobFactory.CreateOrUpdateJob(ao_report, ai_row)
    End Sub

    ''' <summary>
    ''' Shows the dialog modally, owned by ao_parent when one is given. The dialog result is not
    ''' examined, so the caller goes on to save the ledger even if the dialog was cancelled.
    ''' </summary>
    Private Sub ShowLedgerEdit(ByVal ao_ledger As Ledger, ao_parent As System.Windows.Forms.IWin32Window)
        Dim lo_editDialog As New EditAccountDialog(ao_ledger)
        If Not ao_parent Is Nothing Then
            lo_editDialog.ShowDialog(ao_parent)
        Else
            lo_editDialog.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Returns "" when the division cannot be loaded. Otherwise it looks up the division's
    ''' operating company and resolves the name through the string overload.
    ''' </summary>
    Private Function GetToolkitConnectionName(ByVal ai_divno As Integer) As String
        Dim ls_opco As String

        Using lo_div As New WeldaVan.XmlApi.Division(AppObject)
            If lo_div.Load(ai_divno) < 0 Then Return ""

            ls_opco = lo_div.GetItem(1, "division_opcompany")
        End Using

        Return GetToolkitConnectionName(ls_opco)
    End Function

    ''' <summary>
    ''' A GetEqual result of 0 means a match on the code index. OrElse skips the customer lookup
    ''' once a supplier with that code is found.
    ''' </summary>
    Private Function HasLedger(ByVal as_opco As String, ByVal as_code As String) As Boolean
        ' Both the purchase and the sales checks use the SalesLedger connection of the operating
        ' company.
        Using toolkit As New ExchequerConnectionManager(AppObject.GetPsSystem.GetConnectionName(as_opco, Database.ConnectionModule.SalesLedger), AppObject, Nothing)
            With toolkit.Toolkit
                .OpenToolkit()

                Dim lb_result As Boolean = .Supplier.GetEqual(.Supplier.BuildCodeIndex(as_code)) = 0 OrElse _
                                           .Customer.GetEqual(.Customer.BuildCodeIndex(as_code)) = 0

                ' Closes the toolkit before returning so that each HasLedger call leaves no open
                ' toolkit behind. GenerateCodeFromDivno depends on this because it may call
                ' HasLedger up to 100 times.
                .CloseToolkit()

                Return lb_result
            End With
        End Using
    End Function

    ''' <summary>
    ''' Copies ledger fields onto an Exchequer account. Address1 to Address4 go to street, town and
    ''' county, Address5 goes to the address postcode, and the separate Postcode goes to the
    ''' account-level acPostCode.
    ''' </summary>
    Private Sub AssignLedger(ByVal ao_account As Enterprise04.IAccount, ByVal ao_ledger As Ledger)
        With ao_account
            .acCode = ao_ledger.Code
            .acCompany = ao_ledger.Name
            .acPhone = ao_ledger.Phone
            .acFax = ao_ledger.Fax

            .acAddress.Street1 = ao_ledger.Address1
            .acAddress.Street2 = ao_ledger.Address2
            .acAddress.Town = ao_ledger.Address3
            .acAddress.County = ao_ledger.Address4
            .acAddress.PostCode = ao_ledger.Address5

            .acPostCode = ao_ledger.Postcode
            .acContact = ao_ledger.ContactName
        End With
    End Sub

    ''' <summary>
    ''' Builds a Ledger from a division's name, phone and fax and from its linked address record.
    ''' Returns Nothing if the division cannot be loaded, and leaves Code unset for the caller to
    ''' fill in.
    ''' </summary>
    Private Function CreateLedgerFromDivno(ByVal ai_divno As Integer) As Ledger
        Dim lo_ledger As New Ledger

        Using lo_addr As New WeldaVan.XmlApi.Address(AppObject), _
         lo_div As New WeldaVan.XmlApi.Division()
            If lo_div.Load(ai_divno) < 0 Then Return Nothing
            ' The address is loaded from the division's division_addrno, so the Ledger's address
            ' comes from that linked record rather than from division fields.
            lo_addr.Load(lo_div.GetItem(1, "division_addrno"))

            lo_ledger.Name = lo_div.GetItem(1, "division_divname")
            lo_ledger.Phone = lo_div.GetItem(1, "division_phone")
            lo_ledger.Fax = lo_div.GetItem(1, "division_fax")

            lo_ledger.Address1 = lo_addr.GetItem(1, "address_address1")
            lo_ledger.Address2 = lo_addr.GetItem(1, "address_address2")
            lo_ledger.Address3 = lo_addr.GetItem(1, "address_address3")
            lo_ledger.Address4 = lo_addr.GetItem(1, "address_address4")
            ' Address5 is left blank, so AssignLedger writes an empty acAddress.PostCode while the
            ' postcode reaches acPostCode through the Postcode property.
            lo_ledger.Address5 = ""

            lo_ledger.Postcode = lo_addr.GetItem(1, "address_postcode")
        End Using

        Return lo_ledger
    End Function

    ''' <summary>
    ''' Builds a code from the first four letters of the division name, upper-cased, plus a
    ''' two-digit suffix from 01 to 99. It returns the first code HasLedger reports as free, and
    ''' returns "" if all 99 are taken or the division cannot be loaded.
    ''' </summary>
    Private Function GenerateCodeFromDivno(ByVal ai_divno As Integer) As String
        Dim li_i As Integer = 1
        Using lo_div As New WeldaVan.XmlApi.Division()
            If lo_div.Load(ai_divno) < 0 Then Return ""

            Dim ls_opco As String = lo_div.GetItem(1, "division_opcompany")
            ' Names shorter than four characters give a shorter prefix. For example, "Abc" gives
            ' "ABC", so the first candidate is "ABC01".
            Dim ls_pk As String = Strings.Left(lo_div.GetItem(1, "division_divname"), 4).ToUpper()

            ' And evaluates both sides. For example, if "ACME01" and "ACME02" exist and "ACME03"
            ' does not, the loop stops with li_i at 3 and the result is "ACME03".
            While HasLedger(ls_opco, ls_pk & li_i.ToString("00")) And li_i < 100
                li_i += 1
            End While

            ' IIf evaluates both branches before choosing, so the concatenated code is built even
            ' when "" is returned.
            Return IIf(li_i >= 100, "", ls_pk & li_i.ToString("00"))
        End Using
    End Function

    ''' <summary>
    ''' Cuts a string into pieces of as_length characters. The number of slots comes from converting
    ''' the Double quotient to Integer, plus one.
    ''' </summary>
    Private Function SplitString(ByVal as_str As String, ByVal as_length As Integer) As String()

        ' For example, a length of 9 with as_length 4 gives 2.25, converted to 2, so the array has
        ' three slots: characters 1-4, 5-8 and 9. A length of 8 with as_length 4 also gives three
        ' slots, and the last one is "".
        Dim li_splitCount As Integer = Len(as_str) / as_length
        Dim ls_return(li_splitCount) As String
        For li_i As Integer = 0 To li_splitCount
            ' Skips slots whose start would lie past the end of the string; those entries stay
            ' Nothing.
            If Len(as_str) >= li_i * as_length Then
                ls_return(li_i) = Mid(as_str, (li_i * as_length) + 1, as_length)
            End If
        Next
        Return ls_return
    End Function

    ''' <summary>
    ''' The only validation offered is the mapped drives check.
    ''' </summary>
    Public Overrides Function GetValidationItems() As System.Collections.Generic.IEnumerable(Of Integration.Validation.ValidationItem)
        Return New List(Of WeldaVan.Integration.Validation.ValidationItem) From _
               {New MappedDrivesValidationItem(AppObject)}
    End Function

    ''' <summary>Defines custom log sections</summary>
    ''' <returns>List of log sections</returns>
    Public Overrides Function GetLogSections() As System.Collections.Generic.IEnumerable(Of Integration.LogSection)
        ' The first argument of each section is the key used to identify it, such as
        ' "jobimportitem", and the second is the display text.
        Return New List(Of LogSection) From _
           {
             New LogSection("exchequerimportitem", "Base Exchequer Import Item"),
             New LogSection("contactupdate", "Exchequer Customer/Supplier Contact Import"),
             New LogSection("exchequerscheduleitem", "Exchequer Schedule Item"),
             New LogSection("pricelistcustomer", "Exchequer Price List Customer Import"),
             New LogSection("salescreditimportitem", "Exchequer Sales Credits Import"),
             New LogSection("exchuserdefinedfields", "Exchequer User Defined Fields"),
             New LogSection("exchproductimport", "Exchequer Product Items Import"),
             New LogSection("invoicesimportitem", "Exchequer Invoices Import Item"),
             New LogSection("customerdiscountsimportitem", "Exchequer Customer Discounts Import Item"),
             New LogSection("discountmatriximportitem", "Exchequer Standard Discounts Import Item"),
             New LogSection("jobimportitem", "Exchequer Job Import Item")
            }
    End Function

    Public Overrides Function GetDetailObject(moduleName As String, opco As String, connected As Boolean) As Type
        ' Matching is case-insensitive through LCase. Exchequer detail types are returned only for
        ' a connected sales or purchase ledger; every other case, including a disconnected ledger,
        ' falls through to the base class.
        Select Case LCase(moduleName)
            Case "sledger"
                If connected Then Return GetType(SalesLedgerDetail)
            Case "pledger"
                If connected Then Return GetType(PurchaseLedgerDetail)
        End Select

        Return MyBase.GetDetailObject(moduleName, opco, connected)
    End Function

    ''' <summary>
    ''' Holds the generator that the constructor sets and LedgerGenerator exposes; CreateSalesLedger
    ''' calls it with the division number.
    ''' </summary>
    Private mo_ledgerGenerator As Func(Of Integer, Ledger)

End Class
