' Confirms CRM quotes as sales orders in the accounts database, one source-report row at a time.
' ProcessRow loads the quote over OData, patches its status to 10 and passes it to CreateOrder.
' CreateOrder checks the ledger and stages one sop_trn_temp row per active line, plus an optional
' delivery-charge line. It then runs the stored procedure in a retried transaction, finds the new
' order header by its description and writes the order number back to the quote. Two per-company
' options guard the run: the last confirmed order number, and a flag that stops every later
' ProcessRow once an order number arrives out of sequence.
Imports WeldaVan.Configuration
Imports WeldaVan.Database
Imports WeldaVan.Integration.AccessDimensions.Factory
Imports WeldaVan.Integration.AccessDimensions.Models
Imports WeldaVan.Models

<LogSection>
Public Class ConfirmOfflineOrdersItem
    Inherits WeldaVan.Import.ProcessListItem

    ''' <summary>
    ''' Compared with the cached 'sopfactory temp customer name' option for each staged line; a
    ''' match switches on the extra header and line user-field block in CreateOrder.
    ''' </summary>
    Private Const COMPANY_NAME_PELNEMEX As String = "Pelnemex Audio"

    ''' <summary>
    ''' Shared section name passed with every logger WriteLine in this class, computed once for the
    ''' type.
    ''' </summary>
    Private Shared ReadOnly LOG_SECTION As String = FileLogger.GetLogSectionClass
    ''' <summary>
    ''' Connection to the operating company's accounts database, reassigned at the start of each
    ''' CreateOrder. ProcessUdfsPostConfirmation and GetOrderDetailToQuoteLineIdMapping reuse it, so
    ''' they must only run after CreateOrder has set it.
    ''' </summary>
    Private _accessConnMgr As ConnectionManager
    ''' <summary>
    ''' USER_KEY number read per order in CreateOrder. "1", "2" or "3" chooses the sop_trn_user_key
    ''' column that carries each quote line id, and the OD_DIMENSION column it is read back from
    ''' after confirmation. Any other value skips both and blocks detail mappings.
    ''' </summary>
    Private _accessUserFieldForLineId As String
    ''' <summary>
    ''' Created afresh for each order in CreateOrder. Its Quote and QuoteLine properties are set
    ''' before mappings run, and ProcessUdfsPostConfirmation clears QuoteLine before the order-table
    ''' mappings.
    ''' </summary>
    Private _udfExporter As AccessSopUdfExport
    Private _integrationExtension As IntegrationExtension
    ''' <summary>
    ''' Value of 'allow orders confirmation to on-stop accounts', loaded in Start. "1" lets on-stop
    ''' accounts through both the source-report filter and CreateOrder. "2" fails the quote with a
    ''' request to process it individually. Anything else, including empty, filters on-stop ledgers
    ''' out of the report and cancels confirmation in CreateOrder.
    ''' </summary>
    Private _allowOnStopOrders As String

    ''' <summary>
    ''' Body posted to SystemOptionByOperatingCompanies to store one option value for one operating
    ''' company; used for the out-of-sync flag and the last confirmed order number.
    ''' </summary>
    Private Class SystemOptionByOperatingCompany
        Public OptionId As String
        Public Value As String
        Public OperatingCompanyCode As String
    End Class

    ''' <summary>
    ''' Shape of a global system option as read and posted by CreateSystemOptions; the bracketed
    ''' names let keyword-like words serve as field names.
    ''' </summary>
    Private Class SystemOption
        Public [Option] As String
        Public Value As String
        Public [Group] As String
        Public Description As String
        Public ExtendedDescription As String
        Public [Overridable] As Integer
    End Class

    ''' <summary>
    ''' The integration extension is kept for the SalesLedgerFactory and ProductFactory instances
    ''' that CreateOrder and CreateOrUpdateLedgerIfRequired create.
    ''' </summary>
    Public Sub New(app As weldavan.app, ByVal integrationExtension As weldavan.integration.accessdimensions.integrationextension)
        MyBase.New(app)
        _integrationExtension = integrationExtension
    End Sub

    ''' <summary>
    ''' Ensures the two global options that guard order-number sequencing exist. Each is queried by
    ''' its exact name and posted with value "0" only when the query returns nothing, so repeated
    ''' runs do not add it twice. Any OData failure is rethrown with the profile name attached.
    ''' </summary>
    Private Sub CreateSystemOptions()
        Try
            Dim iResponse As ODataResponse(Of SystemOption) = MyBase.AppObject.ODataHelper.GetRequest(Of SystemOption)("SystemOptions?$filter=Option eq 'access order numbers out of sync disabled order confirmation'")
            Dim bAccCheckExists As Boolean = iResponse.Value.Any()
            If Not bAccCheckExists Then
                MyBase.AppObject.ODataHelper.PostRequest(Of SystemOption)("SystemOptions", New SystemOption With {
                    .Option = "access order numbers out of sync disabled order confirmation",
                    .Value = "0",
                    .Group = "IMPORT",
                    .Description = "Access order confirmation disabled due to out of sync order numbers",
                    .ExtendedDescription = "If this option is set to 1 order confirmation will be disabled due to out of sync order numbers",
                    .Overridable = 1}
                )
            End If

            Dim pResponse As ODataResponse(Of SystemOption) = MyBase.AppObject.ODataHelper.GetRequest(Of SystemOption)("SystemOptions?$filter=Option eq 'last confirmed access order number'")
            Dim bLastOrderConfirmedCheckExists As Boolean = pResponse.Value.Any()
            If Not bLastOrderConfirmedCheckExists Then
                MyBase.AppObject.ODataHelper.PostRequest(Of SystemOption)("SystemOptions", New SystemOption With {
                    .Option = "last confirmed access order number",
                    .Value = "0",
                    .Group = "IMPORT",
                    .Description = "Last confirmed access order number",
                    .ExtendedDescription = "This option is set to the last confirmed access order number and is check each time an order is confirmed. If these numbers are out of sync order confirmation will be disabled for access",
                    .Overridable = 1}
                )
            End If
        Catch ex As Exception
            Throw New Exception($"Failed to query or create access system options for profile {MyBase.AppObject.ODataHelper.AppObject.GetProfile}.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the on-stop option and ensures the guard options exist before the base schedule
    ''' procedure runs. CreateSystemOptions throws on failure, so MyBase.Start is not reached when
    ''' the options cannot be queried or created.
    ''' </summary>
    Public Overrides Sub Start()
        _allowOnStopOrders = MyBase.AppObject.GetPsSystem.GetSystemOption("allow orders confirmation to on-stop accounts", MyBase.OperatingCompany)
        CreateSystemOptions()

        'Default procedure for schedule left intact.
        MyBase.Start()
    End Sub

    ''' <summary>
    ''' Builds the offline-orders source report for the operating company given by GetSourceArgs.
    ''' Unless on-stop confirmation is allowed ("1"), rows whose ledger has onstop set are filtered
    ''' out here, and CreateOrder checks the account's on-stop flag again.
    ''' </summary>
    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        Dim ds As WeldaVan.DataWindow.DataStore = New WeldaVan.DataWindow.DataStore("d_accimp_dimensions_offlineorders", AccessImportItem.GetLibraryLocation, MyBase.AppObject)
        If _allowOnStopOrders <> "1" Then ds.AddSelectCriteria("sledger.onstop = 0")
        Return ds
    End Function

    Public Overrides Function GetSourceArgs() As Object()
        Return New String() {MyBase.OperatingCompany}
    End Function

    Public Overrides Function GetTitle() As String
        Return "Confirm Offline Orders"
    End Function

    ''' <summary>
    ''' Confirms the quote named in one source-report row. The out-of-sync flag is checked first on
    ''' every row, so once CreateOrder sets it, each remaining row returns -1 without touching its
    ''' quote. The quote is loaded before its status is patched to 10, so the object passed to
    ''' CreateOrder still carries the earlier status that drives the 'convert to order' choice.
    ''' Return Nothing gives 0 for a Long.
    ''' </summary>
    Public Overrides Function ProcessRow(ai_row As Integer) As Long
        Dim ls_quoteno As String = MyBase.SourceReport.GetItem(ai_row, "quotehdr_quoteno")

        If GetAccessOrderNumberOutOfSyncDisabledConfirmationOption(MyBase.OperatingCompany) = "1" Then
            OnError(New Exception("Order Confirmation has been disabled as order numbers within Access are out of sync and will be reused if order confirmation continues."))
            Return -1
        End If

        Try
            ' GetQuote throws when the quote cannot be loaded, sending the row into the failure
            ' handling below before any status change.
            Dim quote = GetQuote(CInt(ls_quoteno))
            MyBase.ScheduleItem.SetEntity("Quote", ls_quoteno)
            ' The status is patched before the order is built. CreateOrder's final status check
            ' accepts 10 when the quote was reloaded, so changing this value needs the matching
            ' change there.
            MyBase.AppObject.ODataHelper.PatchRequest(Of Quote)("Quotes", Integer.Parse(ls_quoteno), New With {.StatusId = 10})
            Dim newOrderNumber = CreateOrder(quote)
            ' CreateOrder returns the integer -1 on several paths; as a String result it becomes
            ' "-1", which is what this compares against.
            If newOrderNumber = "-1" Then
                OnMessage(String.Format("Quote {0} was not confirmed", ls_quoteno))
                MyBase.ScheduleItem.HandleOrderConfirmationFailure(CInt(ls_quoteno), New Exception(String.Format("Quote {0} was not confirmed", ls_quoteno)))
            Else
                OnMessage("Confirmed quote " & ls_quoteno & " to order " & newOrderNumber)
            End If
        Catch ex As Exception
            'Added the following code to request for item failure procedure
            MyBase.ScheduleItem.HandleOrderConfirmationFailure(CInt(ls_quoteno), ex)

            OnError(ex)
            MyBase.ScheduleItem.ClearEntity()
        End Try
        Return Nothing
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New ConfirmOfflineOrdersProcessListItemSettings(MyBase.AppObject)
    End Function

    ''' <summary>
    ''' Typed access to the settings object created by GetNewIntegrationItemSettings; CreateOrder
    ''' reads DefaultWarehouse from it. The CType fails if the base class returns settings of
    ''' another type.
    ''' </summary>
    Public Function GetProcessListItemSettings() As ConfirmOfflineOrdersProcessListItemSettings
        Return CType(MyBase.GetProcessListItemSettings(), ConfirmOfflineOrdersProcessListItemSettings)
    End Function

    ''' <summary>
    ''' Loads a quote with its active lines (StatusFlag 'A') and their product items, plus contact,
    ''' division and foreign currency. A quote that cannot be found raises ArgumentException.
    ''' </summary>
    Private Function GetQuote(quoteId As Integer) As Quote
        Dim quoteExpand As String = "?$Expand=Quotelines($filter=StatusFlag eq 'A';$expand=ProductItem;$count=true),Contact($expand=Address),Division($expand=Address),ForeignCurrency"

        Dim iResponse As Quote = MyBase.AppObject.ODataHelper.GetRequest(Of Quote)("Quotes", quoteId, quoteExpand).Value.FirstOrDefault()
        If iResponse Is Nothing Then
            Throw New ArgumentException($"The quote number {quoteId} could not be loaded.")
        End If
        ' The expanded line collection can be cut short by server paging. When LineCount is at
        ' least the number of embedded lines, the lines are fetched again from the QuoteLines set,
        ' following every NextLink until none is returned. Example: LineCount 120 with 100
        ' embedded lines triggers the paged reload, and all 120 lines replace the embedded ones.
        If iResponse.LineCount >= iResponse.QuoteLines.Count Then
            Dim lineList As List(Of QuoteLine) = New List(Of QuoteLine)

            'Standard quote lineExpand pattern parameters
            Dim qlExpand As String = $"QuoteLines()?$filter=StatusFlag eq 'A' AND QuoteId eq {iResponse.QuoteId}&$expand=ProductItem&count=true"
            Dim qlResponse As ODataResponse(Of QuoteLine) = MyBase.AppObject.ODataHelper.GetRequest(Of QuoteLine)(qlExpand)

            'This can potentially take a greater load of time depending on the length of the quote.
            lineList.AddRange(qlResponse.Value)
            Dim nextPageLink As String = qlResponse.NextLink
            While Not nextPageLink Is Nothing
                ' NextLink is an absolute URL; only its path and query are passed on, like the
                ' relative paths used in the other requests.
                qlResponse = MyBase.AppObject.ODataHelper.GetRequest(Of QuoteLine)(New Uri(nextPageLink).PathAndQuery)
                lineList.AddRange(qlResponse.Value)
                nextPageLink = qlResponse.NextLink
            End While
            iResponse.QuoteLines = lineList
        End If
        Return iResponse
    End Function

    ''' <summary>
    ''' Loads only the payment-related quote fields through $select; CreateOrder copies them onto
    ''' the PaymentReceipt. Like GetQuote, it throws ArgumentException when no quote comes back.
    ''' </summary>
    Private Function GetQuoteReceiptInfo(quoteId As Integer) As Quote
        'Retrieve receipt transaction reference from quote.
        Dim q1ParametersExpanded As String = "?$select=QuoteId, ReceiptTransactionReference, SalesLedgerOrderPlacedOnId, CardAuthorisationCode, CardTransactionReference, CardTransactionDate, CardTransactionInfo, IsoPaymentCurrency, CardValue, OperatingCompanyCode, DefaultJobCode, DefaultJobAnalysisCode, CustomerOrderReference, PaymentType"
        Dim iResponse As Quote = MyBase.AppObject.ODataHelper.GetRequest(Of Quote)("Quotes", quoteId, q1ParametersExpanded).Value.FirstOrDefault()

        If iResponse Is Nothing Then
            Throw New ArgumentException($"The quote number {quoteId} could not be loaded.")
        End If

        Return iResponse
    End Function

    ''' <summary>
    ''' Method responsible for upserting the summarized ledger data retrieved in the OData call correctly. If the ledger already exists in PowerBuilder it will be updated, otherwise it will be inserted.
    ''' </summary>
    ''' <param name="sledgerId">
    ''' The SalesLedger that is to be upserted.
    ''' </param>
    ''' <remarks></remarks>
    Private Sub CreateOrUpdateLedgerIfRequired(ByVal sledgerId As String)

        ' Factory events are forwarded to this item's OnMessage and OnError, so the factory's
        ' progress and errors appear with this item's own.
        Using factory As Factory.SalesLedgerFactory = New Factory.SalesLedgerFactory(_integrationExtension)

            AddHandler factory.Message, Sub(sender As Object, e As MessageEventArgs)
                                            MyBase.OnMessage(e.Message)
                                        End Sub
            AddHandler factory.IntegrationError, Sub(sender As Object, e As ErrorEventArgs)
                                                     OnError(e.ErrorObject)
                                                 End Sub


            Try
                ' The ledger is upserted only when it appears in the company's new-or-modified
                ' list, matched case-insensitively; an unchanged ledger returns without a write.
                ' Any failure in listing or upserting is rethrown wrapped, which aborts
                ' CreateOrder before anything is staged.
                Dim modifiedSledger As SalesLedgerFactory.ModifiedSalesLedger = factory.GetListOfNewOrModifiedLedgers(MyBase.OperatingCompany).Where(Function(x) LCase(x.SalesLedgerId) = LCase(sledgerId)).FirstOrDefault
                If modifiedSledger Is Nothing Then Return
                factory.UpsertSalesLedger(MyBase.OperatingCompany, sledgerId)
            Catch ex As Exception
                Throw New Exception("Failed to Get List of New Or Modified Ledgers", ex)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Calls the GetExpectedLedger function bound to the quote and returns its string value.
    ''' CreateOrder treats an empty result as 'no sales ledger' and stops.
    ''' </summary>
    Private Function GetExpectedLedger(quoteId As Integer) As String
        Dim q1ParametersExpanded As String = "/GetExpectedLedger()"
        Return MyBase.AppObject.ODataHelper.GetRequestValue(Of String)("Quotes", quoteId, q1ParametersExpanded).Value
    End Function

    ''' <summary>
    ''' Builds and posts the order for one quote, returning the new order number as text. It returns
    ''' "-1" when the ledger is inactive, a rollback fails or no order header is found afterwards.
    ''' The steps run in a fixed order: ledger checks, staging rows in sop_trn_temp, saving, a
    ''' status re-check, the stored procedure, then write-backs. A throw after the stored procedure
    ''' commits leaves the order in the accounts database while ProcessRow reports the quote as
    ''' failed.
    ''' </summary>
    Public Function CreateOrder(quote As Quote) As String

        ' dt_due_date is shared by all lines and the delivery line; the value it holds at the end
        ' is the one patched back as the quote's OrderDueDate.
        Dim dt_due_date As DateTime
        Dim ll_cu_primary As Long?
        Dim li_on_stop, li_do_not_use As Integer?
        Dim ld_credit_limit, ld_balance As Decimal?
        Dim li_status_id_org As Integer

        Dim ls_new_order_no As String
        Dim ls_customer_ref As String = ""
        MyBase.AppObject.GetLogger.WriteLine("opco: " & quote.OperatingCompanyCode, LOG_SECTION)
        ' The connection manager is per operating company and is kept in the field because the
        ' post-confirmation helpers reuse it.
        _accessConnMgr = MyBase.AppObject.GetConnectionFactory.GetConnectionManager(quote.OperatingCompanyCode, WeldaVan.Database.ConnectionModule.Access3)
        ' The user id is the UID= entry of the connection string, matched case-insensitively. It
        ' is stamped on row 1 and passed to the stored procedure. First throws when the string has
        ' no UID entry, and the value taken is the text between the first and second '='.
        Dim lsa_connstr = _accessConnMgr.GetConnectionString.Split(";"c)
        Dim ls_uid = lsa_connstr.Where(Function(x) x.StartsWith("UID=", StringComparison.OrdinalIgnoreCase)).First.Split("="c)(1)

        Using productFactory As Factory.ProductFactory = New Factory.ProductFactory(_integrationExtension)

            AddHandler productFactory.Message, Sub(sender As Object, e As MessageEventArgs)
                                                   MyBase.OnMessage(e.Message)
                                               End Sub
            AddHandler productFactory.IntegrationError, Sub(sender As Object, e As ErrorEventArgs)
                                                            OnError(e.ErrorObject)
                                                        End Sub

            Dim defaultWarehouse As String = GetProcessListItemSettings.DefaultWarehouse
            MyBase.AppObject.GetLogger.WriteLine("default warehouse: " & defaultWarehouse, LOG_SECTION)

            Dim li_status_id As Integer
            Dim ls_quoteno As Long = Long.Parse(CStr(quote.QuoteId))

            MyBase.AppObject.GetLogger.WriteLine("quoteno: " & ls_quoteno, LOG_SECTION)
            ' Built from the quote number. The ord_header lookup after the stored procedure
            ' searches for this text to find the created order.
            Dim ls_order_description = "PSCRM Order ID#" & ls_quoteno
            ' Read per order and kept in the field so that ProcessUdfsPostConfirmation uses the
            ' same USER_KEY choice that was used while staging.
            _accessUserFieldForLineId = MyBase.AppObject.GetPsSystem.GetSystemOption("Push quote lineid into access field", quote.OperatingCompanyCode)
            MyBase.AppObject.GetLogger.WriteLine("User Field: " & _accessUserFieldForLineId, LOG_SECTION)

            Dim ls_account = GetExpectedLedger(quote.QuoteId.Value)
            MyBase.AppObject.GetLogger.WriteLine("Default Ledger: " & ls_account, LOG_SECTION)

            ' An empty ledger stops confirmation before the ledger upsert or any account query.
            If String.IsNullOrEmpty(ls_account) Then
                Throw New Exception($"Unable to confirm quote {ls_quoteno} as it has no sales ledger.")
            End If

            'We go through the process of upserting the ledger in the DB to power builder if it has been modified in the datasets.
            CreateOrUpdateLedgerIfRequired(ls_account)

            If quote.DeliveryAddressId.HasValue Then
                Using dl As WeldaVan.XmlApi.DeliveryLocation = New WeldaVan.XmlApi.DeliveryLocation(MyBase.AppObject)
                    If dl.Load(quote.DeliveryAddressId.Value) > 0 Then
                        dl.GetItem(1, "deliverylocations_accountsid")
                    End If
                End Using
            End If
            ' Looks up a head-office code for the ledger among sl_accounts2 rows flagged as the
            ' default invoice address. An empty result or "0" means no head office, so the ledger
            ' itself is used. Otherwise the head office becomes CurrentAccount: it is the account
            ' checked below and staged as sop_account, while the ledger stays the order and
            ' delivery account.
            Dim CurrentAccount As String = _accessConnMgr.ExecuteScalarOrDefault(Of String)("Select CU_HEAD_OFFICE_CODE From sl_accounts2 Where cucode2 = ? and CU_HEAD_OFFICE_DEFINVADDR = 1", New Object() {ls_account})

            MyBase.AppObject.GetLogger.WriteLine("head office: " & CurrentAccount, LOG_SECTION)
            If String.IsNullOrEmpty(CurrentAccount) Or CurrentAccount = "0" Then CurrentAccount = ls_account
            MyBase.AppObject.GetLogger.WriteLine("account after: " & CurrentAccount, LOG_SECTION)
            ' Reads on-stop, credit limit, balance, primary key and inactive flag for
            ' CurrentAccount. Each stays Nothing when its column is NULL or when no row matches;
            ' credit limit and balance are only logged.
            Using rdrSLCheck As IDataReader = _accessConnMgr.ExecuteReader("Select SL_ACCOUNTS.CU_ON_STOP,
                                                        SL_ACCOUNTS.CU_CREDIT_LIMIT,
                                                        SL_ACCOUNTS.CUBALANCE,
                                                        SL_ACCOUNTS.CU_PRIMARY,
                                                        SL_ACCOUNTS.CU_DO_NOT_USE
                                                            From SL_ACCOUNTS
                                                            Where SL_ACCOUNTS.CUCODE = ?", New Object() {CurrentAccount})
                If rdrSLCheck.Read Then
                    If Not TypeOf rdrSLCheck.Item("CU_ON_STOP") Is DBNull Then li_on_stop = CInt(rdrSLCheck.Item("CU_ON_STOP"))
                    If Not TypeOf rdrSLCheck.Item("CU_CREDIT_LIMIT") Is DBNull Then ld_credit_limit = CDec(rdrSLCheck.Item("CU_CREDIT_LIMIT"))
                    If Not TypeOf rdrSLCheck.Item("CUBALANCE") Is DBNull Then ld_balance = CDec(rdrSLCheck.Item("CUBALANCE"))
                    If Not TypeOf rdrSLCheck.Item("CU_PRIMARY") Is DBNull Then ll_cu_primary = CLng(rdrSLCheck.Item("CU_PRIMARY"))
                    If Not TypeOf rdrSLCheck.Item("CU_DO_NOT_USE") Is DBNull Then li_do_not_use = CInt(rdrSLCheck.Item("CU_DO_NOT_USE"))

                    MyBase.AppObject.GetLogger.WriteLine("li_on_stop: " & li_on_stop, LOG_SECTION)
                    MyBase.AppObject.GetLogger.WriteLine("li_do_not_use: " & li_do_not_use, LOG_SECTION)
                    MyBase.AppObject.GetLogger.WriteLine("ld_credit_limit: " & ld_credit_limit, LOG_SECTION)
                    MyBase.AppObject.GetLogger.WriteLine("ld_balance: " & ld_balance, LOG_SECTION)
                    MyBase.AppObject.GetLogger.WriteLine("ll_returned_cu_primary: " & ll_cu_primary, LOG_SECTION)
                End If
            End Using
            MyBase.AppObject.GetLogger.WriteLine("account: " & CurrentAccount, LOG_SECTION)
            MyBase.AppObject.GetLogger.WriteLine("sledger: " & ls_account, LOG_SECTION)
            'If Account was updated, check the state of the head office account
            If Not CurrentAccount = ls_account Then
                If li_on_stop Is Nothing OrElse Not li_on_stop = 1 Then
                    li_on_stop = _accessConnMgr.ExecuteScalarOrDefault(Of Integer?)("Select SL_ACCOUNTS.CU_ON_STOP From SL_ACCOUNTS Where SL_ACCOUNTS.CUCODE = ?", New Object() {ls_account})
                    MyBase.AppObject.GetLogger.WriteLine("Head Office On Stop: " & li_on_stop, LOG_SECTION)
                End If
                If li_do_not_use Is Nothing OrElse Not li_do_not_use = 1 Then
                    li_do_not_use = _accessConnMgr.ExecuteScalarOrDefault(Of Integer?)("Select SL_ACCOUNTS.CU_DO_NOT_USE From SL_ACCOUNTS Where SL_ACCOUNTS.CUCODE = ?", New Object() {ls_account})
                    MyBase.AppObject.GetLogger.WriteLine("Head Office Inactive (CU_DO_NOT_USE): " & li_do_not_use, LOG_SECTION)
                End If
            End If
            ' CU_PRIMARY comes only from the CurrentAccount row, so a missing account row or a
            ' non-positive primary key is reported as the ledger not existing.
            If ll_cu_primary Is Nothing OrElse ll_cu_primary <= 0 Then
                Throw New Exception(String.Format("The sales ledger account set for this division ({0}) does not exist in Access Dimensions. Order for quote {1} cannot be confirmed.", ls_account, ls_quoteno))
            End If
            ' A comparison with a Nothing nullable yields Nothing, which If treats as false, so an
            ' unknown flag does not block confirmation.
            If li_on_stop.HasValue OrElse li_do_not_use.HasValue Then
                If li_on_stop = 1 Then
                    MyBase.AppObject.GetLogger.WriteLine("_allowOnStopOrders: " & _allowOnStopOrders, LOG_SECTION)
                    Select Case _allowOnStopOrders
                        Case "1"
                            'Continue processing normally
                        Case "2"
                            Throw New Exception($"The account {ls_account} is currently on stop. You will need to process quote {ls_quoteno} individually.")
                        Case Else
                            Throw New Exception($"The account {ls_account} is currently on stop. Order confirmation cancelled.")
                    End Select
                End If
                ' An inactive ledger returns "-1" instead of throwing. ProcessRow logs it as a
                ' message and puts the quote on hold, and nothing has been staged yet.
                If li_do_not_use = 1 Then
                    OnMessage($"Ledger {ls_account} is inactive (CU_DO_NOT_USE). Order confirmation cancelled.")
                    Return -1
                End If
            End If

            'Set the data retrieval.
            li_status_id = quote.StatusId

            ' At least one active line is required; a quote with none throws here rather than
            ' staging an empty order.
            If quote.QuoteLines.Count <= 0 Then
                Throw New Exception($"The quotation {ls_quoteno} does not contain any lines, or there was an error loading the quotation.")
            End If

            ''Set the order type to the appropriate value (0: Estimate 1: Order).
            Dim doc_type As String = MyBase.AppObject.GetPsSystem.GetSystemOption("convert to order", quote.OperatingCompanyCode)
            ' 'convert to order' picks the document type. A non-numeric value falls back to "1".
            ' With "2", status 1 gives "1", status 4 gives "0", and any other status keeps "2".
            ' Only "0" is staged as EST; "1" and a remaining "2" both become orders of the
            ' header's order type.
            If Not IsNumeric(doc_type) Then
                OnMessage("Unable to read the system option for 'convert to order'.")
                doc_type = "1"
            Else
                If doc_type = "2" Then 'If the convert quote to order option is set to choice
                    If li_status_id = 1 Then 'If quote is a Confirmed Quote set to Order
                        doc_type = "1"
                    ElseIf li_status_id = 4 Then 'If Quote is an estimate set to Estimate
                        doc_type = "0"
                    End If
                End If
            End If
            MyBase.AppObject.GetLogger.WriteLine("Doc Type: " & doc_type, LOG_SECTION)

            ' Company-wide copy-description setting from SYS_DATAINFO2. When it is 0, stock lines
            ' take only the extended description. A missing value (Nothing) makes that comparison
            ' false, so the combined description is kept.
            Dim stk_sop_copy_desc As Byte? = _accessConnMgr.ExecuteScalarOrDefault(Of Byte?)("Select STK_SOP_COPY_DESC From SYS_DATAINFO2")
            MyBase.AppObject.GetLogger.WriteLine(String.Format("STK_SOP_COPY_DESC is: {0}", If(stk_sop_copy_desc.HasValue, CObj(stk_sop_copy_desc.Value), "Nothing")), LOG_SECTION)

            ' Removes any rows already staged under this quote's order id, so the stored procedure
            ' processes only the rows saved in this run.
            _accessConnMgr.ExecuteNonQuery("delete from sop_trn_temp where sop_order_id = ?", ls_quoteno)

            ' Set AAD sop order temp data
            Dim ds As WeldaVan.DataWindow.DataStore = New WeldaVan.DataWindow.DataStore("d_detail_orderlinetemp_access", AccessImportItem.GetLibraryLocation, MyBase.AppObject, _accessConnMgr.ConnectionName)
            _udfExporter = New AccessSopUdfExport(MyBase.AppObject)
            ' Old-style exporter configuration is reported through OnError but does not stop the
            ' order.
            Dim oldExportersError As Exception = _udfExporter.CheckForOldUdfExporters(MyBase.ScheduleItem.OperatingCompany)
            If oldExportersError IsNot Nothing Then OnError(oldExportersError)

            ' Staging-table mappings are fetched with a LIKE-style pattern in which [_] stands for
            ' a literal underscore. They are split into header-user columns (applied once, on row
            ' 1), detail-user columns (applied per line with the line id as key) and every other
            ' staging column. With no mappings all three lists stay Nothing, which the later IsNot
            ' Nothing checks allow for.
            Dim lc_sop_fields As List(Of FieldMappingSop) = _udfExporter.GetUdfMappings(MyBase.ScheduleItem.OperatingCompany, "SOP[_]TRN[_]TEMP%")
            Dim lc_header_fields As List(Of FieldMappingSop) = Nothing
            Dim lc_qline_fields As List(Of FieldMappingSop) = Nothing
            Dim lc_detail_fields As List(Of FieldMappingSop) = Nothing
            If lc_sop_fields.Count > 0 Then
                lc_header_fields = lc_sop_fields.Where(Function(m) m.TargetColumn.StartsWith("SOP_HEADER_USER"))?.ToList
                lc_qline_fields = lc_sop_fields.Where(Function(m) m.TargetColumn.StartsWith("SOP_DETAIL_USER"))?.ToList
                lc_detail_fields = lc_sop_fields.Where(Function(m) m.TargetTable.StartsWith("SOP_TRN_TEMP")).Except(lc_qline_fields).Except(lc_header_fields)?.ToList
            End If

            ' The loaded XML quote is handed to the exporter so that header and line mappings can
            ' read quote fields.
            Dim xmlQuote As WeldaVan.XmlApi.Quote = New WeldaVan.XmlApi.Quote(MyBase.AppObject)
            xmlQuote.Load(quote.QuoteId.Value)
            _udfExporter.Quote = xmlQuote

            Dim batchReference As String = quote.BatchReference
            Dim quoteUrgent As String = CStr(quote.Urgent)
            Dim quoteNoPartDelivery As String = CStr(quote.NoPartDelivery)

            Dim orderStatus As String = Nothing
            Dim orderType As String = Nothing

            ' Order status and type come from the quote header over the default connection; each
            ' stays Nothing when NULL or when no row is found. An empty type falls back to "ORD"
            ' on each staged line.
            Using rdr As IDataReader = MyBase.AppObject.GetConnectionFactory.GetConnectionManager().ExecuteReader("select orderstatus, ordertype from dba.quotehdr where quoteno = ?", ls_quoteno)
                If rdr.Read Then
                    If Not rdr.IsDBNull(0) Then orderStatus = rdr.Item(0).ToString
                    If Not rdr.IsDBNull(1) Then orderType = rdr.Item(1).ToString
                End If
            End Using

            ' Runs before the lines are ordered, because duplicate sequences would give two staged
            ' rows the same order line number. quote is passed ByRef, so a reload replaces the
            ' quote used from here on.
            CheckAndFixDuplicateSequences(quote)

            ' Lines are staged in Sequence order, so row 1 holds the lowest sequence. Header-level
            ' fields are written only to that row and copied to the others after the loop.
            Dim orderedLines = quote.QuoteLines.OrderBy(Function(line) line.Sequence)
            For Each dr In orderedLines

                If Not String.IsNullOrWhiteSpace(dr.ProductItemId) Then productFactory.UpsertProduct(quote.OperatingCompanyCode, dr.ProductItemId)

                Dim ll_row As Integer = ds.InsertRow
                ds.SetItem(ll_row, "sop_trn_temp_sop_order_id", CStr(quote.QuoteId))
                ' The staged order id is the quote id, the same key deleted above and passed to
                ' the stored procedure as @ps_trn_temp_id; the line number is the quote line's
                ' Sequence.
                ds.SetItem(ll_row, "sop_trn_temp_sop_order_line_no", CStr(dr.Sequence))

                If Not String.IsNullOrEmpty(dr.SalesAnalysis) Then ds.SetItem(ll_row, "sop_trn_temp_sop_analysis", dr.SalesAnalysis)

                'Map the the QuoteLineId to the chosen UserKey field number column.
                Select Case _accessUserFieldForLineId
                    ' For "1" to "3" the quote line id goes into sop_trn_user_key1 to 3. After
                    ' confirmation, GetOrderDetailToQuoteLineIdMapping reads it back from the
                    ' matching OD_DIMENSION column to find each order detail. A failed SetItem is
                    ' reported, but staging continues.
                    Case "1", "2", "3"
                        If ds.SetItem(ll_row, "sop_trn_user_key" & _accessUserFieldForLineId, CStr(dr.LineId)) < 0 Then OnError(New Exception($"Failed to store quote line ID ({dr.LineId}) into specified USER_KEY."))
                End Select
                ds.SetItem(ll_row, "sop_trn_temp_sop_status_temp", "0")

                If doc_type = "0" Then 'Set Estimate = "EST"
                    ds.SetItem(ll_row, "sop_trn_temp_sop_order_type", "EST")
                Else
                    ds.SetItem(ll_row, "sop_trn_temp_sop_order_type", If(String.IsNullOrWhiteSpace(orderType), "ORD", orderType))
                End If

                If Not String.IsNullOrWhiteSpace(batchReference) Then
                    ds.SetItem(ll_row, "sop_trn_temp_sop_batch_ref", batchReference)
                Else
                    ds.SetItem(ll_row, "sop_trn_temp_sop_batch_ref", "PSCRM")
                End If

                'Set the product type
                'Don't set an S-entrytype if cn_re is blank as this is a textline.
                Dim prodref_type As String = ""
                ' A line with a product id is a priced or stock line. String comparison with ""
                ' treats Nothing as empty, so blank and missing ids both fall to the text-line
                ' branch. Any product type other than PRICE or STOCK aborts the whole order; the
                ' line number in that message is the datastore row, not the sequence.
                If dr.ProductItemId > "" Then
                    prodref_type = Trim(dr.ProductItem.Type)
                    Select Case prodref_type
                        Case "PRICE"
                            ds.SetItem(ll_row, "sop_trn_temp_sop_entrytype", "P")
                            ds.SetItem(ll_row, "sop_trn_temp_sop_price_code", dr.ProductItemId)
                            ds.SetItem(ll_row, "sop_trn_temp_sop_stock_code", "")
                        Case "STOCK"
                            ds.SetItem(ll_row, "sop_trn_temp_sop_entrytype", "S")
                            ds.SetItem(ll_row, "sop_trn_temp_sop_price_code", "")
                            ds.SetItem(ll_row, "sop_trn_temp_sop_stock_code", dr.ProductItemId)
                        Case Else
                            Throw New Exception($"Invalid product category {prodref_type} for quote {ls_quoteno}, line {ll_row}.")
                    End Select

                    ' When this option is "1", stock lines use a sub-analysis as the warehouse:
                    ' the line's warehouse code, or the settings' DefaultWarehouse when that is
                    ' blank, and an empty sub-analysis is not allowed. Every other product line
                    ' allows an empty sub-analysis.
                    If MyBase.AppObject.GetPsSystem.GetSystemOption("use sub-analysis as warehouse in access", quote.OperatingCompanyCode) = "1" And prodref_type = "STOCK" Then
                        'Use sub-analysis as warehouse code.
                        ds.SetItem(ll_row, "sop_trn_temp_sop_allow_empty_subanalysis", CStr(0))
                        Dim subAnalysis = dr.WarehouseCode

                        ' If there is no sub-analysis passed from PSCRM or it is null or empty string then set it to defaultWarehouse
                        ' No sub-analysis from PSCRM happens when one of the stock items on the quote is not available in the DB
                        ' Probably it is missing as Access is not updating the DB
                        If (String.IsNullOrWhiteSpace(subAnalysis)) Then
                            subAnalysis = defaultWarehouse
                        End If

                        ds.SetItem(ll_row, "sop_trn_temp_sop_sub_analysis", subAnalysis)
                    Else
                        'Don't use sub-analysis as warehouse code
                        ds.SetItem(ll_row, "sop_trn_temp_sop_allow_empty_subanalysis", CStr(1))
                    End If
                Else
                    ' Text lines carry no stock or price code and a zero cost price, and allow an
                    ' empty sub-analysis.
                    ds.SetItem(ll_row, "sop_trn_temp_sop_entrytype", "T")
                    ds.SetItem(ll_row, "sop_trn_temp_sop_stock_code", "")
                    ds.SetItem(ll_row, "sop_trn_temp_sop_price_code", "")
                    ds.SetItem(ll_row, "sop_trn_temp_sop_costprice", CStr(0))
                    ds.SetItem(ll_row, "sop_trn_temp_sop_allow_empty_subanalysis", CStr(1))
                End If

                ds.SetItem(ll_row, "sop_trn_temp_sop_account", CurrentAccount)
                ' Always uses the default ledger from the division in PSCRM, never the "on behalf of" field (works with setting to pick account number when head office is present)
                ds.SetItem(ll_row, "sop_trn_temp_sop_order_account", ls_account)
                ds.SetItem(ll_row, "sop_trn_temp_sop_delivery_account", ls_account)

                'Set the order confirmation to be placed on hold depending on a option specified flag.
                If MyBase.AppObject.GetPsSystem.GetSystemOption("place orders on hold", quote.OperatingCompanyCode) = "1" Then
                    ds.SetItem(ll_row, "sop_trn_temp_sop_header_status", "HOLD")
                Else
                    Dim orderStatusNumber As Integer
                    ' A numeric order status is replaced by its SOP lookup text, and orderStatus
                    ' itself is overwritten. From the second line on it already holds that text,
                    ' TryParse fails and the same text is reused. A number with no lookup row is
                    ' staged as the number. The delivery line later uses whatever orderStatus
                    ' holds by then.
                    If Not orderStatus Is Nothing And Integer.TryParse(orderStatus, orderStatusNumber) Then
                        Dim lookupText As String = _accessConnMgr.ExecuteScalarOrDefault(Of String)("select top 1 [TXT_USER_TEXT] from [dbo].[SYS_LOOKUP_TEXT] where [dbo].[SYS_LOOKUP_TEXT].[TXT_ORIGIN] = 'SOP' and [dbo].[SYS_LOOKUP_TEXT].[TXT_PRIMARY] = ?", orderStatusNumber)
                        If Not lookupText Is Nothing Then
                            orderStatus = lookupText
                        End If
                    End If
                    If Not String.IsNullOrWhiteSpace(orderStatus) Then ds.SetItem(ll_row, "sop_trn_temp_sop_header_status", orderStatus)
                End If

                ' Quantity, factor and decimals are nullable, and .Value throws
                ' InvalidOperationException when any of them is missing, which aborts the order.
                ' AccessFunctions.ConvertPscrmQtyToAccess turns them into the staged quantity.
                Dim ld_qty As Long? = dr.Quantity
                Dim li_qty_factor As Integer? = dr.QuantityFactor
                Dim li_qty_decimals As Integer? = dr.QuantityDecimals
                Dim ld_qty_access As Decimal = AccessFunctions.ConvertPscrmQtyToAccess(MyBase.AppObject, ld_qty.Value, li_qty_factor.Value, li_qty_decimals.Value)
                ds.SetItem(ll_row, "sop_trn_temp_sop_qty_ordered", CStr(ld_qty_access))

                'Currency and Decimals
                Dim ls_fcurr As String = quote.ForeignCurrency.CurrencyCode
                MyBase.AppObject.GetLogger.WriteLine("FCurr: " & ls_fcurr, LOG_SECTION)
                Dim li_qline_sellDeci As Integer? = dr.SellDecimals
                MyBase.AppObject.GetLogger.WriteLine("Sell Deciamls: " & li_qline_sellDeci, LOG_SECTION)
                Dim li_qline_costDeci As Integer? = dr.CostDecimals
                MyBase.AppObject.GetLogger.WriteLine("Cost Decimals: " & li_qline_costDeci, LOG_SECTION)
                Dim li_ldline_fdeci As Integer? = quote.ForeignCurrencyDecimals
                MyBase.AppObject.GetLogger.WriteLine("F Decimals: " & li_ldline_fdeci, LOG_SECTION)

                ' The vat rate stored in AA is stored as a decimal, not as a percentage. 
                Dim ld_vatrate2 As Double = dr.TaxValue / 100
                Dim ldc_fcurr_price_vatrate As String

                ' Len of Nothing is 0, so a quote without a currency code stages a currency tax of
                ' "0"; otherwise the line's DecimalTaxValue is used. Example: TaxValue 20 stages
                ' sop_tax_amount 0.2.
                If Len(ls_fcurr) = 0 Then
                    ldc_fcurr_price_vatrate = "0"
                Else
                    ldc_fcurr_price_vatrate = CStr(dr.DecimalTaxValue)
                End If

                ' Attach vat currency to the datastore.
                Dim tax_amount As Double = ld_vatrate2
                ds.SetItem(ll_row, "sop_trn_temp_sop_tax_amount", CStr(tax_amount))
                Dim currency_tax_amount As Double = CDbl(ldc_fcurr_price_vatrate)
                ds.SetItem(ll_row, "sop_trn_temp_sop_currency_tax_amount", CStr(currency_tax_amount))
                MyBase.AppObject.GetLogger.WriteLine($"Tax amount: {currency_tax_amount} | FCurrency tax amount: {tax_amount}", LOG_SECTION)
                ' The retired option only produces a reported error. Reservation depends solely on
                ' 'auto allocate stock in access dimensions': "1" stages sop_reserve_stk as 1, and
                ' anything else as 0.
                If Not String.IsNullOrWhiteSpace(MyBase.AppObject.GetPsSystem.GetSystemOption("reserve stock for access dimensions", quote.OperatingCompanyCode)) Then OnError(New Exception("The option ""reserve stock for access dimensions"" is obsolete. Please review this and instead set the option ""auto allocate stock in access dimensions""."))
                Dim option_auto_reserve_stock = MyBase.AppObject.GetPsSystem.GetSystemOption("auto allocate stock in access dimensions", quote.OperatingCompanyCode)
                If Not String.IsNullOrEmpty(option_auto_reserve_stock) AndAlso option_auto_reserve_stock = "1" Then
                    ds.SetItem(ll_row, "sop_trn_temp_sop_reserve_stk", CStr(1))
                Else
                    ds.SetItem(ll_row, "sop_trn_temp_sop_reserve_stk", CStr(0))
                End If

                ' The foreign-currency unit price is converted with factor 1 and the quote's
                ' currency decimals. A missing price or missing decimals throws on .Value.
                Dim ld_qline_price As Long? = dr.ForeignCurrencyPrice
                Dim ld_qline_price_modify As Decimal = AccessFunctions.ConvertPscrmQtyToAccess(MyBase.AppObject, ld_qline_price.Value, 1, li_ldline_fdeci.Value)
                MyBase.AppObject.GetLogger.WriteLine($"Converted fcurr price from PSCRM to access. PSCRM: {ld_qline_price} | Access: {ld_qline_price_modify}", LOG_SECTION)
                ds.SetItem(ll_row, "sop_trn_temp_sop_currency_unitcost", CStr(ld_qline_price_modify))

                ' The currency code is looked up only when the converted foreign price is
                ' positive. The currency datastore is retrieved, filtered to the quote's currency
                ' code, and its first row is taken. A zero-priced line therefore carries no
                ' currency code.
                If ld_qline_price_modify > 0 Then
                    Using rdrFCurr As WeldaVan.DataWindow.DataStore = New WeldaVan.DataWindow.DataStore("d_accimp_dimensions_fcurrency_source", AccessImportItem.GetLibraryLocation, MyBase.AppObject, _accessConnMgr.ConnectionName)
                        rdrFCurr.Retrieve()
                        rdrFCurr.SetFilter($"fcurrcode = '{ls_fcurr}'")
                        rdrFCurr.Filter()
                        Dim ls_currency_code As String = rdrFCurr.GetItem(1, "sys_currency_curr_code")
                        ds.SetItem(ll_row, "sop_trn_temp_sop_currencycode", ls_currency_code)
                    End Using
                End If

                ' Sell and cost prices are converted with factor 1 and the line's own sell and
                ' cost decimals; a missing value throws on .Value.
                Dim ld_qline_price_sell As Long? = dr.Price
                Dim mc_price As Decimal = AccessFunctions.ConvertPscrmQtyToAccess(MyBase.AppObject, ld_qline_price_sell.Value, 1, li_qline_sellDeci.Value)

                MyBase.AppObject.GetLogger.WriteLine($"Converted price from PSCRM to access. PSCRM: {ld_qline_price_sell} | Access: {mc_price}", LOG_SECTION)
                ds.SetItem(ll_row, "sop_trn_temp_sop_unitcost", CStr(mc_price))

                Dim ld_qline_price_cost As Long? = dr.CostPrice

                Dim mc_cost_price As Decimal = AccessFunctions.ConvertPscrmQtyToAccess(MyBase.AppObject, ld_qline_price_cost.Value, 1, li_qline_costDeci.Value)

                MyBase.AppObject.GetLogger.WriteLine($"Converted cost price from PSCRM to access. PSCRM: {ld_qline_price_cost} | Access: {mc_cost_price}", LOG_SECTION)
                ds.SetItem(ll_row, "sop_trn_temp_sop_costprice", CStr(mc_cost_price))

                'Set the vat code to be related to the VATRate.

                ds.SetItem(ll_row, "sop_trn_temp_sop_vatcode", dr.TaxCode)

                ' The discount is divided by 100 to give a fraction, so 12.5 becomes 0.125. If
                ' Discount is Nothing, the result is Nothing and .Value throws.
                Dim lc_linediscount_perc As Double? = dr.Discount / 100
                ds.SetItem(ll_row, "sop_trn_temp_sop_line_discount_perc", CStr(lc_linediscount_perc.Value))

                ' The line detail starts as the description, followed by a carriage return and the
                ' extended description when that is non-empty. Priced lines, and stock lines when
                ' the copy-description setting is 0, then use only the extended description. The
                ' result is cut to 240 characters, and Left of Nothing gives an empty string.
                Dim ls_ord_details As String = dr.Description
                MyBase.AppObject.GetLogger.WriteLine($"Default ls_order_detail to quotelne_desc. ord details currently: {ls_ord_details}", LOG_SECTION)
                MyBase.AppObject.GetLogger.WriteLine("Checking if quotelne_qtlnmeno is empty.", LOG_SECTION)
                If dr.ExtendedDescription > "" Then
                    ls_ord_details = ls_ord_details & vbCr & dr.ExtendedDescription
                    MyBase.AppObject.GetLogger.WriteLine($"Qtlnmeno is not empty appending onto ls_ord_details. ord details currently: {ls_ord_details}", LOG_SECTION)
                End If

                ds.SetItem(ll_row, "sop_trn_temp_sop_allow_empty_serial_no", CStr(1))

                ds.SetItem(ll_row, "sop_trn_temp_sop_costheader", dr.JobCode)

                ds.SetItem(ll_row, "sop_trn_temp_sop_costcentre", dr.JobAnalysisCode)

                MyBase.AppObject.GetLogger.WriteLine($"ls_ord_detail logging for quote: {ls_quoteno}.", LOG_SECTION)
                MyBase.AppObject.GetLogger.WriteLine("Checking quotelne_cn_ref and product type.", LOG_SECTION)
                ' If the product type is STOCK we need to check the value of stk_sop_copy_desc from AA in access. If the option = 0 we will use the qtlnmemo field from pscrm as the order line description.
                If dr.ProductItemId > "" Then
                    MyBase.AppObject.GetLogger.WriteLine("Quotelne_cn_ref is not empty", LOG_SECTION)
                    If prodref_type = "STOCK" Then
                        MyBase.AppObject.GetLogger.WriteLine("Product type is STOCK, checking stk_sop_copy_desc option from access", LOG_SECTION)
                        If stk_sop_copy_desc = 0 Then
                            ls_ord_details = dr.ExtendedDescription
                            MyBase.AppObject.GetLogger.WriteLine($"stk_sop_copy_desc option is 0, overwriting ls_ord_details with quotelne_qtlnmemo. ord details currently: {ls_ord_details}", LOG_SECTION)
                        End If
                        ' If the product type is PRICE we will use the qtlnmemo field from pscrm as the order line description.
                    ElseIf prodref_type = "PRICE" Then
                        ls_ord_details = dr.ExtendedDescription
                        MyBase.AppObject.GetLogger.WriteLine($"Product type is PRICE, overwriting ls_ord_details with quotelne_qtlnmemo. ord details currently: {ls_ord_details}", LOG_SECTION)
                    End If
                End If
                MyBase.AppObject.GetLogger.WriteLine($"Setting ord_details into sop_trn_temp_sop_line_detail. ord details final value: {Left(ls_ord_details, 240)}", LOG_SECTION)
                ds.SetItem(ll_row, "sop_trn_temp_sop_line_detail", Left(ls_ord_details, 240))

                'Check the option to ascertain the amount of days ahead to schedule orders to (e.g if order is set to end of June and the option was set to 5 the order due date will be set to 25th June).
                Dim ll_order_due_date_days_ahead As String = MyBase.AppObject.GetPsSystem.GetSystemOption("Order due date days ahead", quote.OperatingCompanyCode)
                ' Two dates are staged per line. With a blank or non-numeric days-ahead option,
                ' the header date is the quote's OrderDueDate (re-read on every line), moved up to
                ' today when past, otherwise converted from UTC; no quote date means today. With a
                ' numeric option, no quote date means today plus that many days, and the header
                ' date also replaces the line's due date. Example: option "5" and no quote date
                ' make both dates today plus 5 days.
                Dim ld_order_due_date As Date? = Nothing
                Dim dueDateDataWindowValue = dr.DeliveryDue
                If dueDateDataWindowValue.HasValue Then
                    dueDateDataWindowValue = dr.DeliveryDue
                    ld_order_due_date = CDate(dueDateDataWindowValue.Value)
                End If
                Dim ld_quote_due_date = MyBase.AppObject.ODataHelper.GetRequest(Of Quote)($"Quotes({ls_quoteno})?$select=OrderDueDate").Value.FirstOrDefault.OrderDueDate

                If Trim(ll_order_due_date_days_ahead) = "" Or Not IsNumeric(ll_order_due_date_days_ahead) Then
                    If ld_quote_due_date Is Nothing Then
                        dt_due_date = Today
                    Else
                        dt_due_date = ld_quote_due_date

                        If dt_due_date < Today Then
                            dt_due_date = Today
                        Else
                            ' The zone id comes from the 'system timezone' option.
                            ' FindSystemTimeZoneById throws when the id is not known to the
                            ' system, which aborts the order.
                            Dim tz As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(MyBase.AppObject.GetPsSystem.GetSystemOption("system timezone"))
                            dt_due_date = TimeZoneInfo.ConvertTimeFromUtc(DateTime.SpecifyKind(dt_due_date, DateTimeKind.Utc), tz)
                        End If
                    End If
                Else
                    If ld_quote_due_date Is Nothing Then
                        dt_due_date = Today.AddDays(ll_order_due_date_days_ahead)
                    Else
                        dt_due_date = ld_quote_due_date
                    End If
                    ld_order_due_date = dt_due_date
                End If

                ' The time of day is dropped, so the header date is staged as midnight.
                dt_due_date = New DateTime(dt_due_date.Year, dt_due_date.Month, dt_due_date.Day, 0, 0, 0, 0)

                ds.SetItemDateTime(ll_row, "sop_trn_temp_sop_date_required", dt_due_date)
                ' The line date falls back to the header date. An existing line date earlier than
                ' today becomes today, and any other is cut to midnight. Today carries no time, so
                ' every branch stages a midnight value.
                If ld_order_due_date Is Nothing Then
                    ld_order_due_date = dt_due_date
                Else

                    dueDateDataWindowValue = ld_order_due_date

                    If dueDateDataWindowValue < Today Then
                        ld_order_due_date = Today
                    Else
                        'Set the order due date to account for selected timezone/daylight savings time.
                        'DatePart returns the date from system without timezone/daylightsavings considered.
                        ld_order_due_date = New DateTime(CDate(ld_order_due_date).Year, CDate(ld_order_due_date).Month, CDate(ld_order_due_date).Day, 0, 0, 0, 0)
                    End If
                End If
                ds.SetItemDateTime(ll_row, "sop_trn_temp_sop_detail_date_required", ld_order_due_date.Value)

                Dim li_back_to_back As Integer?
                li_back_to_back = dr.BackToBack
                ' BackToBack must have a value or .Value throws; its text is staged as the rtp
                ' flag.
                If Not String.IsNullOrWhiteSpace(CStr(li_back_to_back.Value)) Then ds.SetItem(ll_row, "sop_trn_temp_sop_rtp_flag", CStr(li_back_to_back.Value))


                ' Header fields go only on row 1; the loop after the lines copies them to rows 2
                ' onward.
                If ll_row = 1 Then
                    ds.SetItem(ll_row, "sop_trn_temp_sop_order_description", ls_order_description)
                    If Not String.IsNullOrWhiteSpace(quoteUrgent) Then ds.SetItem(ll_row, "sop_trn_temp_sop_urgent_flag", quoteUrgent)
                    If Not String.IsNullOrWhiteSpace(quoteNoPartDelivery) Then ds.SetItem(ll_row, "sop_trn_temp_sop_no_part_delivery", quoteNoPartDelivery)

                    ' The overall discount percentage is staged as given; a missing value throws
                    ' on .Value.
                    Dim li_hdr_discount As Integer? = quote.OverallDiscountPercentage

                    ds.SetItem(ll_row, "sop_trn_temp_sop_totaldisc_perc", CStr(li_hdr_discount.Value))

                    'quotehdr_numbers_cuorder is converted to 20 characters and inserted at the beginning of the string.
                    ls_customer_ref = Left(quote.CustomerOrderReference, 20)
                    ds.SetItem(ll_row, "sop_trn_temp_sop_customer_ref", ls_customer_ref)

                    ' The notes and delivery address fields for quote headers in PSCRM need to be collapsed based on a couple of simple rules (as below) to avoid losing potentially important info:
                    '   * If the first field is short enough and the second field has content, the fields are combined on separate lines.
                    '   * Otherwise the two fields are simply combined and truncated to the maxlength supported by AA.

                    ' The order internal notes need to be consolidated into a single field in AA, meaning that if several fields exist in PSCRM,
                    ' they must be collapsed into a single field.

                    Dim quote_notes1 As String = quote.DeliveryNotes1
                    Dim quote_notes2 As String = quote.DeliveryNotes2

                    ' Example: a 40-character first note and a non-empty second note are joined on
                    ' two lines, while an 80-character first note gets the second appended
                    ' directly. Len of Nothing is 0, so a missing second note never triggers the
                    ' join.
                    If Len(quote_notes1) < 75 And Len(quote_notes2) > 0 Then
                        quote_notes1 = quote_notes1 & vbCrLf & quote_notes2
                    Else
                        quote_notes1 &= quote_notes2
                    End If

                    ds.SetItem(ll_row, "sop_trn_temp_sop_order_internal_notes", quote_notes1)

                    ' Row 1 gets delivery address number 0, and the quote's delivery fields are
                    ' staged as text below.
                    ds.SetItem(1, "sop_trn_temp_sop_delivery_address_no", "0")

                    Dim quote_address1 As String = If(quote.DeliveryAddressLine1, String.Empty)
                    Dim quote_address2 As String = If(quote.DeliveryAddressLine2, String.Empty)

                    ' Same rule as the notes, with a 30-character threshold. Carriage returns are
                    ' stripped from both parts when they go on separate lines, and the result is
                    ' truncated to 160 characters. Town, county, postcode and contact are cut to
                    ' 50 and country to 35; blank values are left unset.
                    If Len(quote_address1) < 30 And Len(quote_address2) > 0 Then
                        quote_address1 = AccessFunctions.RemoveCarriageReturns(quote_address1) & vbCrLf & AccessFunctions.RemoveCarriageReturns(quote_address2)
                    Else
                        quote_address1 &= quote_address2
                    End If

                    If Not String.IsNullOrWhiteSpace(quote_address1) Then ds.SetItem(ll_row, "sop_trn_temp_sop_delivery_address", CStr(StringExtensions.Truncate(quote_address1, 160)))

                    Dim quote_town As String = quote.DeliveryAddressLine3
                    If Not String.IsNullOrWhiteSpace(quote_town) Then ds.SetItem(ll_row, "sop_trn_temp_sop_delivery_town", CStr(StringExtensions.Truncate(quote_town, 50)))

                    Dim quote_county As String = quote.DeliveryAddressLine4
                    If Not String.IsNullOrWhiteSpace(quote_county) Then ds.SetItem(ll_row, "sop_trn_temp_sop_delivery_county", CStr(StringExtensions.Truncate(quote_county, 50)))

                    Dim quote_postcode As String = quote.DeliveryPostcode
                    If Not String.IsNullOrWhiteSpace(quote_postcode) Then ds.SetItem(ll_row, "sop_trn_temp_sop_delivery_postcode", CStr(StringExtensions.Truncate(quote_postcode, 50)))

                    Dim quote_delivery_name As String = quote.DeliveryName
                    If Not String.IsNullOrWhiteSpace(quote_delivery_name) Then ds.SetItem(ll_row, "sop_trn_temp_sop_delivery_contact", CStr(StringExtensions.Truncate(quote_delivery_name, 50)))

                    Dim quote_country As String = quote.DeliveryCountry
                    If Not String.IsNullOrWhiteSpace(quote_country) Then ds.SetItem(ll_row, "sop_trn_temp_sop_delivery_country", CStr(StringExtensions.Truncate(quote_country, 35)))

                    ds.SetItem(ll_row, "sop_trn_temp_sop_user_id", ls_uid)

                    Dim quote_ordered_by As String = quote.OrderedBy
                    ' compute_orderedby is read back from row 1 after confirmation and patched
                    ' onto the quote as OrderedBy.
                    If Not String.IsNullOrWhiteSpace(quote_ordered_by) Then ds.SetItem(ll_row, "compute_orderedby", quote_ordered_by)

                    ' Header mappings run once, for row 1 only, keyed by the quote number.
                    If lc_header_fields IsNot Nothing AndAlso lc_header_fields.Count > 0 Then
                        For Each fieldMap In lc_header_fields
                            _udfExporter.ProcessMapping(fieldMap, ds, ll_row, ls_quoteno.ToString())
                        Next
                    End If
                End If

                ' Once the initial row is appended, re-set the member class to the line in question, so any field access nested within the line will pick this up without relying on preceeding lines.

                Using quoteLine As WeldaVan.XmlApi.QuoteLine = New WeldaVan.XmlApi.QuoteLine(MyBase.AppObject)
                    ' Each line loads its own XML quote line, and the exporter's QuoteLine is set
                    ' before every mapping. Detail-user mappings receive the line id as key; other
                    ' staging-table mappings receive none.
                    quoteLine.Load(dr.LineId.Value)

                    If lc_qline_fields IsNot Nothing AndAlso lc_qline_fields.Count > 0 Then
                        For Each fieldMap In lc_qline_fields
                            _udfExporter.QuoteLine = quoteLine
                            _udfExporter.ProcessMapping(fieldMap, ds, ll_row, dr.LineId.ToString)
                        Next
                    End If

                    If lc_detail_fields IsNot Nothing AndAlso lc_detail_fields.Count > 0 Then
                        For Each fieldMap In lc_detail_fields
                            _udfExporter.QuoteLine = quoteLine
                            _udfExporter.ProcessMapping(fieldMap, ds, ll_row)
                        Next
                    End If
                End Using
                ' Company-specific block. The resource queries fill extra header and line user
                ' fields. The order description becomes the third header value cut to 30
                ' characters, and the final ord_header lookup searches for that value. The batch
                ' reference becomes "CRM" plus the quote number, for this line and any later
                ' delivery line. The line detail is rebuilt from description and extended
                ' description, overriding the PRICE and STOCK rule above. The block runs per line,
                ' so the header query repeats for every row.
                If GetSOPCompanyName(MyBase.OperatingCompany) = COMPANY_NAME_PELNEMEX Then
                    Dim ls_orderMethodDesc, ls_accountHold1, ls_accountHold3, ls_advertiseDetails1,
                        ls_advertiseDetails2, li_line_hours, ls_line_details As String

                    Dim orderHeaderInfo As IDataReader = MyBase.AppObject.GetConnectionFactory.GetConnectionManager().ExecuteReader(My.Resources.SQL_PelnemexGetQuoteHdrDetails, ls_quoteno)
                    Using (orderHeaderInfo)
                        While orderHeaderInfo.Read
                            ' Columns are read by position, so the resource query's column order
                            ' must match these indexes; the last row read wins.
                            ls_orderMethodDesc = GetString(orderHeaderInfo.GetValue(0))
                            ls_accountHold1 = GetString(orderHeaderInfo.GetValue(1))
                            Dim ls_accountHold2 As String = GetString(orderHeaderInfo.GetValue(2))
                            ls_accountHold3 = GetString(orderHeaderInfo.GetValue(3))
                            ls_order_description = Left(ls_accountHold2, 30)
                            ds.SetItem(ll_row, "sop_header_user_char2", ls_orderMethodDesc)
                            ds.SetItem(ll_row, "sop_header_user_char3", ls_accountHold3)
                            ds.SetItem(ll_row, "sop_header_user_char4", ls_accountHold1)
                        End While
                    End Using

                    ' The line query takes the quote number and line id; columns 2 to 4 supply the
                    ' detail user fields, and the last row read wins.
                    Dim orderLineInfo As IDataReader = MyBase.AppObject.GetConnectionFactory.GetConnectionManager.ExecuteReader(My.Resources.SQL_PelnemexGetQuoteLineDetails, ls_quoteno, dr.LineId)

                    Using (orderLineInfo)
                        While orderLineInfo.Read
                            ls_advertiseDetails1 = GetString(orderLineInfo.GetValue(2))
                            ls_advertiseDetails2 = GetString(orderLineInfo.GetValue(3))
                            li_line_hours = GetString(orderLineInfo.GetValue(4))
                            ds.SetItem(ll_row, "sop_detail_user_char1", ls_advertiseDetails1)
                            ds.SetItem(ll_row, "sop_detail_user_char2", ls_advertiseDetails2)
                            ds.SetItem(ll_row, "sop_detail_user_number1", li_line_hours)
                        End While
                    End Using

                    ds.SetItem(ll_row, "sop_trn_temp_sop_order_description", ls_order_description)
                    ds.SetItem(ll_row, "sop_trn_temp_sop_batch_ref", "CRM" & ls_quoteno)
                    batchReference = "CRM" & ls_quoteno

                    ls_line_details = dr.Description

                    If dr.ExtendedDescription > "" Then ls_line_details = ls_line_details & vbCr & dr.ExtendedDescription
                    ds.SetItem(ll_row, "sop_trn_temp_sop_line_detail", Left(ls_line_details, 240))
                End If
            Next

            ' Rows 2 up to the line count receive row 1's header values, so every staged row
            ' carries the same user, description, flags, order type, notes and delivery address.
            ' Row numbers match lines because exactly one row was inserted per line.
            If quote.QuoteLines.Count > 1 Then
                Dim quoteUserID As String = ds.GetItem(1, "sop_trn_temp_sop_user_id")
                Dim quoteDescription As String = ds.GetItem(1, "sop_trn_temp_sop_order_description")
                Dim quoteUrgentFlag As String = ds.GetItem(1, "sop_trn_temp_sop_urgent_flag")
                Dim quoteCusRef As String = ds.GetItem(1, "sop_trn_temp_sop_customer_ref")
                Dim quoteSubledger As String = ds.GetItem(1, "sop_trn_temp_sop_subledger")
                Dim quoteArchive As String = ds.GetItem(1, "sop_trn_temp_sop_archive_flag")
                Dim quoteNoPart As String = ds.GetItem(1, "sop_trn_temp_sop_no_part_delivery")
                Dim quotePriceKey As String = ds.GetItem(1, "sop_trn_temp_sop_price_key")
                Dim quoteOrderType As String = ds.GetItem(1, "sop_trn_temp_sop_order_type")
                Dim i As Integer
                For i = 2 To quote.QuoteLines.Count
                    ds.SetItem(i, "sop_trn_temp_sop_user_id", quoteUserID)
                    ds.SetItem(i, "sop_trn_temp_sop_order_description", quoteDescription)
                    ds.SetItem(i, "sop_trn_temp_sop_urgent_flag", quoteUrgentFlag)
                    ds.SetItem(i, "sop_trn_temp_sop_customer_ref", quoteCusRef)
                    ds.SetItem(i, "sop_trn_temp_sop_subledger", quoteSubledger)
                    ds.SetItem(i, "sop_trn_temp_sop_archive_flag", quoteArchive)
                    ds.SetItem(i, "sop_trn_temp_sop_no_part_delivery", quoteNoPart)
                    ds.SetItem(i, "sop_trn_temp_sop_price_key", quotePriceKey)
                    ds.SetItem(i, "sop_trn_temp_sop_order_type", quoteOrderType)

                    ds.SetItem(i, "sop_trn_temp_sop_delivery_address_no", ds.GetItem(1, "sop_trn_temp_sop_delivery_address_no"))
                    ds.SetItem(i, "sop_trn_temp_sop_order_internal_notes", ds.GetItem(1, "sop_trn_temp_sop_order_internal_notes"))
                    ds.SetItem(i, "sop_trn_temp_SOP_DELIVERY_CONTACT", ds.GetItem(1, "sop_trn_temp_SOP_DELIVERY_CONTACT"))
                    ds.SetItem(i, "sop_trn_temp_sop_delivery_address", ds.GetItem(1, "sop_trn_temp_sop_delivery_address"))
                    ds.SetItem(i, "sop_trn_temp_sop_delivery_town", ds.GetItem(1, "sop_trn_temp_sop_delivery_town"))
                    ds.SetItem(i, "sop_trn_temp_sop_delivery_county", ds.GetItem(1, "sop_trn_temp_sop_delivery_county"))
                    ds.SetItem(i, "sop_trn_temp_sop_delivery_postcode", ds.GetItem(1, "sop_trn_temp_sop_delivery_postcode"))
                Next
            End If

            ' A delivery charge is considered only when rows were staged and the resource query's
            ' scalar is non-zero. The reader loop handles at most the first row, because every
            ' path ends in Exit While.
            If ds.RowCount > 0 AndAlso CInt(MyBase.AppObject.GetConnectionFactory.GetConnectionManager().ExecuteScalar(My.Resources.SQL_DELIVERYCHARGEHEADERINFOEXISTS)) <> 0 Then
                'Get DeliveryCharge info for the quote that the ScheduleItem is looking at
                Using deliveryReader As IDataReader = MyBase.AppObject.GetConnectionFactory.GetConnectionManager().ExecuteReader(My.Resources.SQL_HEADERDELIVERYCHARGEINFO, ls_quoteno)
                    While deliveryReader.Read
                        Dim deliveryCharge = New With {
                            .DeliveryCode = If(Not deliveryReader.IsDBNull(deliveryReader.GetOrdinal("DeliveryCode")), deliveryReader.GetString(deliveryReader.GetOrdinal("DeliveryCode")), Nothing),
                            .ProductItemId = If(Not deliveryReader.IsDBNull(deliveryReader.GetOrdinal("ProductItemId")), deliveryReader.GetString(deliveryReader.GetOrdinal("ProductItemId")), Nothing),
                            .Description = If(Not deliveryReader.IsDBNull(deliveryReader.GetOrdinal("Description")), deliveryReader.GetString(deliveryReader.GetOrdinal("Description")), Nothing),
                            .Price = If(Not deliveryReader.IsDBNull(deliveryReader.GetOrdinal("Price")), deliveryReader.GetDecimal(deliveryReader.GetOrdinal("Price")), 0)
                        }

                        'Deliverycharges stored against headers
                        Dim addLinesForDeliveryCharges = MyBase.AppObject.GetPsSystem.GetSystemOption("access sop deliverycharge addline", OperatingCompany)

                        ' A charge without a product id adds nothing to the order.
                        MyBase.AppObject.GetLogger.WriteLine("Delivery charge prodref on header: " & deliveryCharge.ProductItemId, LOG_SECTION)
                        'Check to see if there is a prodref and is not an empty string
                        If deliveryCharge.ProductItemId Is Nothing OrElse String.IsNullOrWhiteSpace(deliveryCharge.ProductItemId) Then
                            Exit While
                        End If

                        MyBase.AppObject.GetLogger.WriteLine("Within block to add delivery to Access order", LOG_SECTION)
                        ' Unless 'access sop deliverycharge addline' is "1", the price goes onto
                        ' row 1 as a header delivery charge and no line is added.
                        If addLinesForDeliveryCharges <> "1" Then
                            ds.SetItem(1, "sop_trn_temp_sop_delivery_charge", CStr(deliveryCharge.Price))
                            ds.SetItem(1, "sop_trn_temp_sop_ec_delivery_terms", "XXX")
                            Exit While
                        End If
                        Dim newDeliveryLine As Integer = ds.InsertRow
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_order_id", CStr(ls_quoteno))
                        ' RowCount already includes the new row, so with 3 quote lines the
                        ' delivery line number is (4 + 1) * 10 = 50.
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_order_line_no", CStr((ds.RowCount + 1) * 10))
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_status_temp", "0")

                        If doc_type = "0" Then 'Set Estimate = "EST"
                            ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_order_type", "EST")
                        Else
                            ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_order_type", If(String.IsNullOrWhiteSpace(orderType), "ORD", orderType))
                        End If

                        If Not String.IsNullOrWhiteSpace(batchReference) Then
                            ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_batch_ref", batchReference)
                        Else
                            ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_batch_ref", "PSCRM")
                        End If

                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_entrytype", "P")
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_price_code", deliveryCharge.ProductItemId)
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_stock_code", "")
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_allow_empty_subanalysis", CStr(1))
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_account", CurrentAccount)
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_order_account", ls_account)
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_delivery_account", ls_account)

                        'Set the order confirmation to be placed on hold depending on a option specified flag.
                        If MyBase.AppObject.GetPsSystem.GetSystemOption("place orders on hold", quote.OperatingCompanyCode) = "1" Then
                            ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_header_status", "HOLD")
                        Else
                            If Not String.IsNullOrWhiteSpace(orderStatus) Then ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_header_status", orderStatus)
                        End If

                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_qty_ordered", CStr(1))
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_reserve_stk", CStr(0))

                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_allow_empty_serial_no", CStr(1))
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_line_detail", Left(deliveryCharge.Description, 240))
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_unitcost", CStr(deliveryCharge.Price))

                        ' The cost price comes from the product record when it loads; otherwise no
                        ' cost price is staged for the delivery line.
                        Dim product As WeldaVan.XmlApi.ProductItem = New WeldaVan.XmlApi.ProductItem
                        If (product.Load(quote.OperatingCompanyCode, deliveryCharge.ProductItemId) > 0) Then

                            'Set the cost price property based on products cost price
                            Dim prodref_updated_cost As Double = product.GetItemNumber(1, "proditem_prodcost")
                            Dim costDecimal As Double = product.GetItemNumber(1, "proditem_costdecimals")

                            Dim mc_cost_price_mandatory As Decimal = AccessFunctions.ConvertPscrmQtyToAccess(MyBase.AppObject, prodref_updated_cost, 1, CInt(costDecimal))
                            ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_costprice", CStr(mc_cost_price_mandatory))
                        End If

                        ' The detail date starts from the DeliveryDue of the last line in sequence
                        ' order. With a blank or non-numeric option, the header date is
                        ' OrderDueDate or today, moved up to today when past. With a numeric
                        ' option, it is OrderDueDate or today plus that many days, and that date
                        ' also replaces the detail date. A past detail date becomes today. No
                        ' timezone conversion or midnight truncation happens here, and this
                        ' dt_due_date is the value patched onto the quote.
                        Dim order_due_date_days_ahead As String = MyBase.AppObject.GetPsSystem.GetSystemOption("Order due date days ahead", quote.OperatingCompanyCode)
                        Dim delivery_due_date As DateTime? = Nothing
                        If orderedLines.Count > 0 Then
                            Dim quoteLineDueDate = orderedLines.Last.DeliveryDue
                            If quoteLineDueDate.HasValue Then
                                delivery_due_date = quoteLineDueDate.Value
                            End If
                        End If

                        If Trim(order_due_date_days_ahead) = "" Or Not IsNumeric(order_due_date_days_ahead) Then
                            Dim ld_quote_due_date_set = quote.OrderDueDate
                            If (ld_quote_due_date_set Is Nothing) Then
                                dt_due_date = Today
                            Else
                                dt_due_date = ld_quote_due_date_set
                                If dt_due_date < Today Then
                                    dt_due_date = Today
                                End If
                            End If
                        Else
                            dt_due_date = If(quote.OrderDueDate, Today.AddDays(CDbl(order_due_date_days_ahead)))
                            delivery_due_date = dt_due_date
                        End If

                        ds.SetItemDateTime(newDeliveryLine, "sop_trn_temp_sop_date_required", dt_due_date)

                        If delivery_due_date Is Nothing Then
                            delivery_due_date = dt_due_date
                        Else
                            If (delivery_due_date < Today()) Then
                                delivery_due_date = Today()
                            End If
                        End If

                        ds.SetItemDateTime(newDeliveryLine, "sop_trn_temp_sop_detail_date_required", delivery_due_date.Value)

                        ' Header values are copied from row 1, as for the other lines.
                        Dim saveOrderVar As String = ds.GetItem(1, "sop_trn_temp_sop_user_id")
                        Dim saveDescriptionVar As String = ds.GetItem(1, "sop_trn_temp_sop_order_description")
                        Dim saveUrgentFlag As String = ds.GetItem(1, "sop_trn_temp_sop_urgent_flag")
                        Dim saveCustomerRefVar As String = ds.GetItem(1, "sop_trn_temp_sop_customer_ref")
                        Dim saveSubledgerVar As String = ds.GetItem(1, "sop_trn_temp_sop_subledger")
                        Dim saveArchiveFlagVar As String = ds.GetItem(1, "sop_trn_temp_sop_archive_flag")
                        Dim saveNoPartDeliveryVar As String = ds.GetItem(1, "sop_trn_temp_sop_no_part_delivery")
                        Dim savePriceKeyVar As String = ds.GetItem(1, "sop_trn_temp_sop_price_key")
                        Dim saveOrderType As String = ds.GetItem(1, "sop_trn_temp_sop_order_type")

                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_user_id", saveOrderVar)
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_order_description", saveDescriptionVar)
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_urgent_flag", saveUrgentFlag)
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_customer_ref", saveCustomerRefVar)
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_subledger", saveSubledgerVar)
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_archive_flag", saveArchiveFlagVar)
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_no_part_delivery", saveNoPartDeliveryVar)
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_price_key", savePriceKeyVar)
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_order_type", saveOrderType)

                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_delivery_address_no", ds.GetItem(1, "sop_trn_temp_sop_delivery_address_no"))
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_order_internal_notes", ds.GetItem(1, "sop_trn_temp_sop_order_internal_notes"))
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_SOP_DELIVERY_CONTACT", ds.GetItem(1, "sop_trn_temp_SOP_DELIVERY_CONTACT"))
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_delivery_address", ds.GetItem(1, "sop_trn_temp_sop_delivery_address"))
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_delivery_town", ds.GetItem(1, "sop_trn_temp_sop_delivery_town"))
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_delivery_county", ds.GetItem(1, "sop_trn_temp_sop_delivery_county"))
                        ds.SetItem(newDeliveryLine, "sop_trn_temp_sop_delivery_postcode", ds.GetItem(1, "sop_trn_temp_sop_delivery_postcode"))
                        Exit While
                    End While
                End Using
            End If

            ' Saving writes the staged rows to sop_trn_temp through the accounts connection; the
            ' order tables are not touched until the stored procedure runs.
            ds.Save(True)

            'Below code has been copied from odw module and has to be executed with a good review of why this check is necessary or causes unpredictable behaviour.
            li_status_id_org = quote.StatusId

            'If the status flag is different than Online Quote Confirmation, the confirmation should be cancelled.
            If li_status_id_org = 2 Or Not li_status_id_org = li_status_id And Not li_status_id_org = 10 Then
                Throw New Exception(String.Format("This quotation {0} is already confirmed or the status of this quotation has been modified while processing. ", ls_quoteno) &
                                     "The order confirmation will be cancelled.")
            End If

            ' NOTE:
            '   With the new ODW in place, the final insert into the PSCRM order tables will be done by APIs,
            '   meaning that pscrm needs to retrieve the order number on the tracker and run like the orig
            '   code, meaning the sort of 'pass-through' of the order detail status flag is not implemented.
            '   It had been planned, but with the order process likely to change such that PSCRM is able to
            '   do a simple API call to generate the order, execute the post-save and then run the appropriate
            '   number of API calls to do any new UDF processing, we are not going down that path and will keep
            '   variations in line with the new ODW.

            'Insert datastore row to ORD tables.
            ' AA SP execution code

            For tries = 1 To 5
                ' The stored procedure runs in two passes, status 1 then 2, inside one transaction
                ' on a fresh connection, with up to five tries. XACT_ABORT ON makes SQL Server
                ' roll back the whole transaction on a runtime error. A failed rollback on an open
                ' connection is reported and returns "-1". On the fifth failure HandleDbException
                ' decides: false rethrows, and true lets the code continue to the order lookup.
                Using oConn As IDbConnection = _accessConnMgr.GetOneOffConnection()
                    Using tran = oConn.BeginTransaction()
                        Try
                            Using cmd As IDbCommand = oConn.CreateCommand()
                                cmd.Transaction = tran
                                cmd.CommandText = "SET XACT_ABORT ON;"
                                cmd.ExecuteNonQuery()
                            End Using

                            Using cmd As IDbCommand = oConn.CreateCommand()
                                cmd.Transaction = tran
                                ' The user id has its single quotes doubled so it stays one SQL
                                ' string literal; the quote number is a Long, so it is inserted as
                                ' digits.
                                cmd.CommandText = "exec dbo.aa_process_sop_trn_temp_s @Ps_user_id='" & ls_uid.Replace("'", "''") & "',@ps_trn_temp_id=" & ls_quoteno & ",@ps_proccess_status=1;"
                                cmd.ExecuteNonQuery()
                            End Using

                            Using cmd As IDbCommand = oConn.CreateCommand()
                                cmd.Transaction = tran
                                cmd.CommandText = "exec dbo.aa_process_sop_trn_temp_s @Ps_user_id='" & ls_uid.Replace("'", "''") & "',@ps_trn_temp_id=" & ls_quoteno & ",@ps_proccess_status=2;"
                                cmd.ExecuteNonQuery()
                            End Using

                            tran.Commit()
                            Exit For
                        Catch ex As Exception
                            If oConn.State = ConnectionState.Open Then
                                Try
                                    tran.Rollback()
                                Catch innerEx As Exception
                                    OnError(innerEx)
                                    Return -1
                                End Try
                            End If

                            If tries = 5 Then
                                If Not _accessConnMgr.HandleDbException(ex) Then
                                    Throw ex
                                End If
                            End If
                        End Try
                    End Using
                End Using
            Next

            ' The new order is found by its description; when several share it, the highest order
            ' number is taken, and no match returns "-1". That number is compared with the last
            ' confirmed one. A lower number, such as 1042 after 1050, reports an error and sets
            ' the flag that stops ProcessRow for all later rows; otherwise it becomes the new last
            ' number. Val of an empty stored value is 0.
            Using rdrOrderNumber As IDataReader = _accessConnMgr.ExecuteReader("Select top 1 oh_order_number, oh_primary From ord_header Where oh_description = ? order by oh_order_number desc", New Object() {ls_order_description})
                If rdrOrderNumber.Read Then
                    Dim ll_new_order_no As Integer = CInt(rdrOrderNumber("oh_order_number"))
                    Dim ll_new_order_id As Integer = CInt(rdrOrderNumber("oh_primary"))
                    ls_new_order_no = String.Format(CStr(ll_new_order_no), "0000000000")

                    Dim as_last_order_number As String = GetLastAccessOrderNumber(MyBase.OperatingCompany)
                    If ll_new_order_no < Val(as_last_order_number) Then
                        OnError(New Exception($"Access order numbers are out of sync, disabling order confirmation. Confirmed order number: {ls_new_order_no}, last order number: {as_last_order_number}, quote no: {ls_quoteno}"))
                        SetAccessOrderNumberOutOfSyncDisabledConfirmationOption(MyBase.OperatingCompany)
                    Else
                        SetLastAccessOrderNumber(MyBase.OperatingCompany, ls_new_order_no)
                    End If

                    ' The write-back sets status 2 and the order number padded to ten digits, so
                    ' 4521 becomes "0000004521". It also records the ledger, not the head office,
                    ' as SalesLedgerOrderPlacedOnId and converts the due date to UTC before
                    ' sending.
                    Dim q As Quote = New Quote With {.QuoteId = Integer.Parse(CStr(ls_quoteno))}
                    q.StatusId = 2
                    q.OrderNumber = ll_new_order_no.ToString("D10")
                    q.OrderedBy = ds.GetItem(1, "compute_orderedby")
                    q.OrderDueDate = dt_due_date.ToUniversalTime()
                    q.CustomerOrderReference = ls_customer_ref
                    q.SalesLedgerOrderPlacedOnId = ls_account

                    _appObject.ODataHelper.PatchRequest(Of WeldaVan.XmlApi.Quote)("Quotes", Integer.Parse(CStr(ls_quoteno)), q)

                    ' Active quote lines are retrieved again as a list so the post-confirmation
                    ' mappings can read each line id by row. The count passed is the quote's line
                    ' count, so rows 1 to that count must exist in the list.
                    Using qlList As WeldaVan.XmlApi.QuoteLineList = New WeldaVan.XmlApi.QuoteLineList(MyBase.AppObject)
                        qlList.AddSelectCriteria("quotelne.quoteno", CStr(ls_quoteno), WeldaVan.Criteria.ComparisonOperator.Equal)
                        qlList.AddSelectCriteria("quotelne.statusflag", "A", WeldaVan.Criteria.ComparisonOperator.Equal)

                        qlList.Retrieve()
                        ProcessUdfsPostConfirmation(qlList, quote.QuoteLines.Count, CStr(ls_quoteno), ll_new_order_id, ll_new_order_no)
                    End Using

                    ' Receipts are handled only when a positive card value was taken. An existing
                    ' PaymentReceipt for the quote is updated; otherwise a new one with status 1
                    ' is posted. ReceiptFactory.CreateReceipt must then return 1. Any failure here
                    ' throws after the order already exists, so ProcessRow's failure handling runs
                    ' for a created order.
                    If quote.CardValue.HasValue AndAlso quote.CardValue.Value > 0 Then
                        Dim receiptRequired As Boolean = False
                        Dim getOrCreatePaymentReceiptOdataStatement = $"PaymentReceipts?$filter=QuoteId eq {ls_quoteno}"
                        Dim payment = AppObject.ODataHelper.GetRequest(Of PaymentReceipt)(getOrCreatePaymentReceiptOdataStatement).Value.FirstOrDefault
                        If payment Is Nothing Then
                            receiptRequired = True
                            payment = New PaymentReceipt With {.QuoteId = CInt(ls_quoteno), .Status = 1}
                        End If
                        Dim details = GetQuoteReceiptInfo(CInt(ls_quoteno))
                        payment.ReceiptTransactionReference = details.ReceiptTransactionReference
                        payment.SalesLedgerId = details.SalesLedgerOrderPlacedOnId
                        payment.CardAuthorisationCode = details.CardAuthorisationCode
                        payment.CardTransactionRef = details.CardTransactionReference
                        payment.CardTransactionDate = details.CardTransactionDate
                        payment.CardTransactionInfo = details.CardTransactionInfo
                        payment.IsoCurrency = details.IsoPaymentCurrency
                        payment.Value = details.CardValue
                        payment.OperatingCompanyCode = details.OperatingCompanyCode
                        payment.DefaultJobCode = details.DefaultJobCode
                        payment.DefaultJobAnalysis = details.DefaultJobAnalysisCode
                        payment.CustomerReference = details.CustomerOrderReference
                        payment.OrderNumber = ll_new_order_no.ToString("D10")
                        payment.TypeId = details.PaymentType
                        If receiptRequired Then
                            ' The receipt returned by the post replaces the local one, so its
                            ' PaymentId can be checked below.
                            payment = AppObject.ODataHelper.PostRequest(Of PaymentReceipt)("PaymentReceipts()", payment)
                        Else
                            AppObject.ODataHelper.PatchRequest(Of PaymentReceipt)("PaymentReceipts", payment.PaymentId, payment)
                        End If
                        If payment IsNot Nothing AndAlso payment.PaymentId > 0 Then
                            ' Make API call to create receipt
                            Dim receiptFactory As ReceiptFactory = New ReceiptFactory(AppObject, OperatingCompany, ScheduleItem)
                            If receiptFactory.CreateReceipt(payment.PaymentId.Value) <> 1 Then
                                Throw New ApplicationException($"Failed to create Receipt in Access. This receipt will not be posted to the accounts system and will need to be manually posted. Quote no: {ls_quoteno}")
                            End If
                        Else
                            Throw New ApplicationException($"Could not find payment id when creating Receipt, this receipt will need manually creating. Quote no: {ls_quoteno}")
                        End If
                    End If
                    Return ls_new_order_no
                Else
                    Return -1
                End If

            End Using
        End Using
    End Function

    ''' <summary>
    ''' Maps each quote line id, as text, to the ORD_DETAIL primary key of the order detail that
    ''' carries it. Dictionary.Add throws ArgumentException when two details carry the same line id,
    ''' and the caller's outer catch then retries the whole pass.
    ''' </summary>
    Private Function GetOrderDetailToQuoteLineIdMapping(userKeyNumber As Integer, orderId As Integer) As Dictionary(Of String, String)

        Dim dicProductCodes As Dictionary(Of String, String) = New Dictionary(Of String, String)
        ' The line id was staged into USER_KEY n and is read back from OD_DIMENSION n. orderId is
        ' the order number (OH_ORDER_NUMBER), matched against OD_ORDER_NUMBER.
        Dim getOrderDetailWithCorrespondingQuoteLineId As String = $"SELECT OD_DIMENSION{userKeyNumber} as lineid, OD_PRIMARY FROM ORD_DETAIL WHERE OD_ORDER_NUMBER = ?"

        Using rdr As IDataReader = _accessConnMgr.ExecuteReader(getOrderDetailWithCorrespondingQuoteLineId, orderId)
            While rdr.Read
                dicProductCodes.Add(rdr.Item("lineid").ToString, rdr.Item("OD_PRIMARY").ToString)
            End While
        End Using

        Return dicProductCodes

    End Function

    ''' <summary>
    ''' Pushes header and detail mappings into the created order's tables. An error in one mapping
    ''' is reported and skipped, unless its message ends in 'Query timeout expired'. Such an error
    ''' escapes to the outer catch, which sleeps 5 seconds and repeats the whole pass, including
    ''' mappings that already succeeded. After 5 attempts the last error is reported, and nothing is
    ''' thrown to CreateOrder.
    ''' </summary>
    Private Sub ProcessUdfsPostConfirmation(quoteLineList As WeldaVan.XmlApi.QuoteLineList, lineCount As Integer, as_quoteno As String, ai_accessOrderId As Integer, ai_accessOrderNo As Integer)
        'ai_accessOrderNo is the actual order number used in AA to display the generated access order.
        'ai_accessOrderId is the generated ID in the AA database.

        _udfExporter.QuoteLine = Nothing

        Dim lc_header_cust_fields As List(Of FieldMappingSop) = _udfExporter.GetUdfMappings(MyBase.ScheduleItem.OperatingCompany, "ORD[_]HEADER%")
        Dim lc_detail_fields As List(Of FieldMappingSop) = _udfExporter.GetUdfMappings(MyBase.ScheduleItem.OperatingCompany, "ORD[_]DETAIL%")

        Dim i As Integer = 1
        While i <= 5
            Try
                If lc_header_cust_fields IsNot Nothing AndAlso lc_header_cust_fields.Count > 0 Then
                    For Each fieldMap In lc_header_cust_fields
                        ' ORD_HEADER_CUSTOM targets are keyed by the order's primary id; other
                        ' header targets are keyed by the displayed order number.
                        Dim mapToCustomTable As Boolean = fieldMap.TargetTable.ToUpper.StartsWith("ORD_HEADER_CUSTOM")
                        Try
                            If mapToCustomTable Then
                                _udfExporter.ProcessOrdMapping(fieldMap, _accessConnMgr, ai_accessOrderId.ToString, as_quoteno)
                            Else
                                _udfExporter.ProcessOrdMapping(fieldMap, _accessConnMgr, ai_accessOrderNo.ToString, as_quoteno)
                            End If
                        Catch ex As Exception When Not ex.Message Like "*Query timeout expired"
                            OnError(New Exception(String.Format("Failed to push {0} to {1} when processing quote no. {2} ", fieldMap.GetSourceName(), fieldMap.GetTargetReportColumn(), as_quoteno) &
                                                  String.Format("(Access order {0})", If(mapToCustomTable, "ID " & ai_accessOrderId, "no. " & ai_accessOrderNo)) &
                                                  vbCrLf & ex.ToString()))
                        End Try
                    Next
                End If

                If lc_detail_fields IsNot Nothing AndAlso lc_detail_fields.Count > 0 Then
                    Select Case _accessUserFieldForLineId
                        Case "1", "2", "3"

                            ' Each line id read from the list is looked up in the mapping. A
                            ' missing id raises KeyNotFoundException, which is reported for that
                            ' line only.
                            Dim odProductCodeMapping As Dictionary(Of String, String) = GetOrderDetailToQuoteLineIdMapping(CInt(_accessUserFieldForLineId), ai_accessOrderNo)
                            For Each fieldMap In lc_detail_fields
                                For l As Integer = 1 To lineCount
                                    Dim qline As String = quoteLineList.GetItem(l, "quotelne_lineid")

                                    Try
                                        Dim id As String = odProductCodeMapping(qline)
                                        _udfExporter.ProcessOrdMapping(fieldMap, _accessConnMgr, id, qline)

                                    Catch ex As Exception When Not ex.Message Like "*Query timeout expired"
                                        OnError(New Exception(String.Format("Failed to push {0} to {1} when processing quote no. {2} ", fieldMap.GetSourceName(), fieldMap.GetTargetReportColumn(), as_quoteno) &
                                                String.Format("(Line ID {0})", qline) &
                                                vbCrLf & ex.ToString()))
                                    End Try
                                Next
                            Next

                        ' Without a USER_KEY choice no detail mapping can be matched to its order
                        ' line, so all of them are skipped with one reported error.
                        Case Else
                            OnError(New Exception("Order detail mappings cannot be pushed as no USER_KEY number has been set in the System Option 'Push quote lineid into access field'."))
                    End Select
                End If

            Catch ex As Exception
                OnMessage(String.Format("Attempt #{0} failed. Sleeping for {1} seconds.", i.ToString(), 5))
                MyBase.AppObject.GetLogger.WriteLine(String.Format("Attempt #{0} failed. Sleeping for {1} seconds.", i.ToString(), 5), LOG_SECTION)
                System.Threading.Thread.Sleep(5000)
                i += 1
                If (i > 5) Then
                    MyBase.AppObject.GetLogger.WriteLine("No attempts remaining. Throwing exception.", LOG_SECTION)
                    OnError(ex)
                End If
                Continue While
            End Try
            Exit While
        End While
    End Sub

    ''' <summary>
    ''' Reads the company's disable flag. ProcessRow compares it with "1", so the default "0"
    ''' created by CreateSystemOptions allows confirmation.
    ''' </summary>
    Private Function GetAccessOrderNumberOutOfSyncDisabledConfirmationOption(as_opco As String) As String
        Return MyBase.AppObject.ODataHelper.GetSystemOption("access order numbers out of sync disabled order confirmation", as_opco)
    End Function

    ''' <summary>
    ''' Posts value "1" for the company, which makes ProcessRow refuse every later row; nothing in
    ''' this class sets it back.
    ''' </summary>
    Private Sub SetAccessOrderNumberOutOfSyncDisabledConfirmationOption(as_opco As String)

        Dim enableOrderConfirmationOption As SystemOptionByOperatingCompany = New SystemOptionByOperatingCompany With {
                                                                                .OptionId = "access order numbers out of sync disabled order confirmation",
                                                                                .OperatingCompanyCode = as_opco,
                                                                                .Value = "1"
                                                                            }
        MyBase.AppObject.ODataHelper.PostRequest(Of SystemOptionByOperatingCompany)("SystemOptionByOperatingCompanies", enableOrderConfirmationOption)

    End Sub

    Private Function GetLastAccessOrderNumber(as_opco As String) As String
        Return MyBase.AppObject.ODataHelper.GetSystemOption("last confirmed access order number", as_opco)
    End Function

    ''' <summary>
    ''' Stores the order number as text after an in-sequence confirmation; CreateOrder compares the
    ''' stored value numerically through Val.
    ''' </summary>
    Private Sub SetLastAccessOrderNumber(as_opco As String, as_ordernumber As String)
        Dim enableOrderConfirmationOption As SystemOptionByOperatingCompany = New SystemOptionByOperatingCompany With {
                                                                                .OptionId = "last confirmed access order number",
                                                                                .OperatingCompanyCode = as_opco,
                                                                                .Value = as_ordernumber
                                                                            }
        MyBase.AppObject.ODataHelper.PostRequest(Of SystemOptionByOperatingCompany)("SystemOptionByOperatingCompanies", enableOrderConfirmationOption)
    End Sub

    ''' <summary>
    ''' Per-instance cache of the company-name option, keyed by operating company. Nothing is stored
    ''' under the empty key because Dictionary keys cannot be Nothing. A value is cached even when
    ''' empty, so the option is read once per company for the life of this item.
    ''' </summary>
    Private ReadOnly _sopCompanyNames As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Private Function GetSOPCompanyName(ByVal as_opco As String) As String
        Dim lookUp As String = If(as_opco, String.Empty)
        Dim existingName As String = Nothing

        If (Not _sopCompanyNames.TryGetValue(lookUp, existingName)) Then
            existingName = MyBase.AppObject.ODataHelper.GetSystemOption("sopfactory temp customer name", as_opco)

            _sopCompanyNames.Add(lookUp, existingName)
        End If

        Return existingName
    End Function

    ''' <summary>
    ''' Returns the value's ToString, or an empty string for Nothing; DBNull.Value also yields an
    ''' empty string through ToString.
    ''' </summary>
    Private Function GetString(obj As Object) As String
        If Not obj Is Nothing Then
            GetString = obj.ToString
        Else
            GetString = ""
        End If
    End Function

    ''' <summary>
    ''' Detects repeated Sequence values among the lines that have one; lines without a sequence are
    ''' ignored. It patches the first line's sequence to 0, then reloads the quote through GetQuote
    ''' and, through ByRef, replaces the caller's reference. Example: sequences 10, 10, 20 become 0,
    ''' 10, 20.
    ''' </summary>
    Private Sub CheckAndFixDuplicateSequences(ByRef quote As Quote)

        ' First check if the quote has any duplicate sequence values. If it does then attempt to fix by taking the sequence of the first line and setting to zero.
        Dim sequences = quote.QuoteLines.Where(Function(line) line.Sequence.HasValue).Select(Function(line) line.Sequence.Value)
        If Not sequences.Count = sequences.Distinct.Count Then

            AppObject.GetLogger.WriteLine($"Found duplicate sequence values in quote {quote.QuoteId}", LOG_SECTION)

            Dim firstQuoteline = quote.QuoteLines.First
            Dim bodyData = New With {
                .Sequence = 0
            }
            AppObject.ODataHelper.PatchRequest(Of QuoteLine)("QuoteLines", firstQuoteline.LineId, bodyData)
            AppObject.GetLogger.WriteLine($"Updated first line {firstQuoteline.LineId} sequence to 0 to resolve duplicates", LOG_SECTION)

            ' Requery quote after fix is applied so we have the newly updated sequence values
            AppObject.GetLogger.WriteLine($"Reloading quote {quote.QuoteId} after sequence fix", LOG_SECTION)
            quote = GetQuote(quote.QuoteId.Value)

        End If

    End Sub
End Class
