' Base for integration extensions. Subclasses supply a name and a feature check, and override the
' many default hooks (batch items, order confirmation, sales ledger, validation, log sections),
' most of which return Nothing, an empty value or -100 until overridden. The obsolete product
' methods load a quote line, its quote header and the referenced CRM product, copy a fixed set of
' product fields into a dictionary, and pass it to the three-argument CreateProduct or
' UpdateProduct overloads. Updates are gated by the catalogue code report, which is retrieved
' once, cached in a field and released in Dispose together with the connection. The extension name
' doubles as plugin and assembly name, and the assembly name keys the opco and connection-name
' lookups.
Imports System.ComponentModel
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Configuration

Partial Public MustInherit Class IntegrationExtension
	Inherits BaseIntegrationExtension

    ''' <summary>
    ''' Section name used on every log line here; the per-field dictionary dumps are written only
    ''' when this section is enabled system-wide.
    ''' </summary>
    Private Const LOG_SECTION As String = "integrationextension"

    ''' <summary>
    ''' Only referenced in Dispose, where it is disposed if set.
    ''' </summary>
    Private io_connection As ConnectionManager
    ''' <summary>
    ''' Backing field for CatalogueCodeReport; it stays Nothing until first read, then holds one
    ''' retrieved DataStore whose filter each catalogue lookup changes.
    ''' </summary>
    Private io_catalogueCodeReport As DataStore
    ''' <summary>
    ''' Set at the end of every Dispose call whether or not disposing was true, so later calls skip
    ''' releasing resources.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' Also returned by GetPluginName and GetAssemblyName, so it is the key for the opco and
    ''' connection-name retrievals.
    ''' </summary>
    Public MustOverride ReadOnly Property ExtensionName As String
    Public MustOverride Function IsFeatureSupported(ao_feature As IntegrationFeature) As Boolean

    ''' <summary>
    ''' PB Stylee
    ''' </summary>
    ''' <param name="appObject"></param>
    Protected Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    <Obsolete("You should now use the product factory class instead")>
    Public Overridable Sub CreateProduct(ai_quoteNo As Integer, ai_quoteLineId As Integer)
        GetLogger.WriteLine("Create Product for quote: " & ai_quoteNo & " and lineid: " & ai_quoteLineId, LOG_SECTION)
        Dim ll_ret As Long
        Dim ls_opco As String
        Dim ls_templateProdRef As String
        Dim ltsv_updateFields As Dictionary(Of String, Object)
        Using lo_quoteLine As New XmlApi.QuoteLine
            Using lo_quote As New XmlApi.Quote
                ll_ret = lo_quoteLine.Load(ai_quoteLineId)
                ' A Load result below 1 means nothing was loaded; the line is checked before the
                ' header, so a bad line id is reported first.
                If ll_ret < 1 Then
                    Throw New ApplicationException("Unable to load the quote line record. Quote No:" & ai_quoteNo & ", Line ID:" & ai_quoteLineId)
                End If
                ll_ret = lo_quote.Load(ai_quoteNo)
                If ll_ret < 1 Then
                    Throw New ApplicationException("Unable to load the quote header record. Quote No:" & ai_quoteNo)
                End If
                Using prodItem As New XmlApi.ProductItem
                    ' Row 1 of each loaded record is read: the header gives the operating company,
                    ' and the line's cn_ref names the product to load.
                    ls_opco = lo_quote.GetItem(1, "quotehdr_opco_code")
                    ls_templateProdRef = lo_quoteLine.GetItem(1, "quotelne_cn_ref")
                    ltsv_updateFields = New Dictionary(Of String, Object)

                    ll_ret = prodItem.Load(ls_opco, ls_templateProdRef)
                    GetLogger().WriteLine("Loading product: opco=" & ls_opco & ", prodref=" & ls_templateProdRef & ", Retrieve=" & ll_ret, LOG_SECTION)
                    If ll_ret < 1 Then
                        Throw New ApplicationException("Unable to load product in CRM. Opco:" & ls_opco & ", prodref:" & ls_templateProdRef)
                    End If

                    ' The variable is reused: it held the quote line's product reference for the
                    ' load, and now takes the product's template reference, which is what gets
                    ' passed to the three-argument overload.
                    ls_templateProdRef = prodItem.GetItem(1, "proditem_templateprodref")
                    ' The eight keys are fixed and distinct, so Add never meets a duplicate;
                    ' values are stored exactly as GetItem returns them, with no conversion.
                    ltsv_updateFields.Add("proditem_prodref", prodItem.GetItem(1, "proditem_prodref"))
                    ltsv_updateFields.Add("proditem_proddesc", prodItem.GetItem(1, "proditem_proddesc"))
                    ltsv_updateFields.Add("proditem_prodsell", prodItem.GetItem(1, "proditem_prodsell"))
                    ltsv_updateFields.Add("proditem_prodcost", prodItem.GetItem(1, "proditem_prodcost"))
                    ltsv_updateFields.Add("proditem_selldecimals", prodItem.GetItem(1, "proditem_selldecimals"))
                    ltsv_updateFields.Add("proditem_costdecimals", prodItem.GetItem(1, "proditem_costdecimals"))
                    ltsv_updateFields.Add("proditem_memo", prodItem.GetItem(1, "proditem_memo"))
                    ltsv_updateFields.Add("proditem_altref1", prodItem.GetItem(1, "proditem_altref1"))
                    ' The dump is skipped unless the section is enabled, so normal runs write no
                    ' line per field.
                    If FileLogger.SystemEnabledLogSections.Contains(LOG_SECTION) Then
                        GetLogger.WriteLine("Items in product dictionary:", LOG_SECTION)
                        For Each li In ltsv_updateFields
                            GetLogger.WriteLine("Key: " & li.Key & ", Value: " & Convert.ToString(li.Value), LOG_SECTION)
                        Next
                    End If
                    ' The three-argument overload receives the opco, the template reference and
                    ' the copied field values.
                    CreateProduct(ls_opco, ls_templateProdRef, ltsv_updateFields)
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Get the factory used to create new products
    ''' </summary>
    ''' <returns></returns>
    Public Overridable Function GetProductFactory() As ProductFactory
        ' A new factory bound to this extension is made on each call.
        Return New ProductFactory(Me)
    End Function

    ''' <summary>
    ''' Get the factory used to create a sales ledger in the accounting program
    ''' </summary>
    ''' <returns></returns>
    Public Overridable Function GetSalesLedgerFactory() As SalesLedgerFactory
        Return New SalesLedgerFactory(Me)
    End Function

    ''' <summary>
    ''' Get all the available items the extension can create in the batch integration utility
    ''' </summary>
    Public Overridable Function GetAvailableBatchItems() As List(Of BatchIntegrationItem)
        ' The default is Nothing rather than an empty list; callers must allow for it when a
        ' subclass does not override.
        Return Nothing
    End Function

    ''' <summary>
    ''' Get all the available items the extension can create for a given section in the batch integration utility
    ''' </summary>
    ''' <param name="ao_importSection"></param>
    ''' <returns></returns>
	Public Overridable Function GetBatchItemsBySection(ao_importSection As BatchSection) As List(Of BatchIntegrationItem)
		Return Nothing
    End Function

    ''' <summary>
    ''' Confirm the order has been confirmed
    ''' </summary>
    ''' <param name="ao_args">0 or more arguments that can be passed to the confirm so it can behave in different manners. If needed derived classes should expose this method and use the arguments to provide a more functional interface</param>
    ''' <returns></returns>
    Public Overridable Function ConfirmOrder(ParamArray ao_args() As Object) As Long
        ' -100 is the default result when a subclass does not implement confirmation.
        Return -100
    End Function

    ''' <summary>
    ''' Create a sales ledger entry audit
    ''' </summary>
    ''' <param name="ao_args">0 or more arguments that can be passed to the confirm so it can behave in different manners. If needed derived classes should expose this method and use the arguments to provide a more functional interface</param>
    ''' <returns></returns>
    Public Overridable Function CreateSalesLedger(ParamArray ao_args() As Object) As Long
        ' Same -100 default as ConfirmOrder.
        Return -100
    End Function

    ''' <summary>
    ''' Get a list of the libraries in the extension
    ''' </summary>
    ''' <returns></returns>
    Public Overridable Function LibraryList() As String
        Return ""
    End Function

#Region "Property - CatalogueCodeReport"

    ''' <summary>
    ''' Get the report with all the catalogue codes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property CatalogueCodeReport() As DataStore
        Get
            ' Lazy load: the first read builds and retrieves the whole catalogue list, and later
            ' reads reuse the same rows without retrieving again.
            If io_catalogueCodeReport Is Nothing Then
                io_catalogueCodeReport = New DataStore("d_list_prodcatalogue")
                io_catalogueCodeReport.Retrieve()
            End If
            Return io_catalogueCodeReport
        End Get
        Set(ByVal Value As DataStore)
            io_catalogueCodeReport = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Get all the catalogue codes that can be updated for the given code using the sequence number
    ''' </summary>
    ''' <param name="as_catalogueCode"></param>
    ''' <returns></returns>
    Protected Function GetListOfUpdateableCatalogueCodes(as_catalogueCode As String) As HashSet(Of String)
        ' Finds the given code case-insensitively, reads its sequence, then collects every
        ' catalogue code whose sequence is equal or higher, in lower case. Example: if the code
        ' has sequence 3 and the report holds codes with sequences 1 to 5, the set holds the codes
        ' with sequences 3, 4 and 5, including the given code itself.
        Dim li_sequence As Integer
        Dim ls_sequence As String
        Dim lhs_catalogueCodes As HashSet(Of String) = New HashSet(Of String)
        ' Both sides are lowercased so matching ignores case; the filter stays set on the cached
        ' report until the next call replaces it.
        CatalogueCodeReport.SetFilter("lower(cataloguecode) = '" & LCase(as_catalogueCode) & "'")
        CatalogueCodeReport.Filter()
        ' When no code matches, the empty set is returned, which makes both UpdateProduct
        ' overloads exit without updating.
        If CatalogueCodeReport.RowCount > 0 Then
            ' Reads the field directly, which is already populated because the property was just
            ' read; only the first matching row's sequence is used.
            ls_sequence = io_catalogueCodeReport.GetItem(1, "sequence")
            ' A non-numeric sequence throws rather than returning an empty set.
            If IsNumeric(ls_sequence) Then
                li_sequence = ls_sequence

                ' The loop then collects every row that passes this sequence filter.
                CatalogueCodeReport.SetFilter("sequence >= " & li_sequence)
                CatalogueCodeReport.Filter()
                Dim li_row As Integer
                For li_row = 1 To CatalogueCodeReport.RowCount
                    lhs_catalogueCodes.Add(CatalogueCodeReport.GetItem(li_row, "cataloguecode").ToLower())
                Next
            Else
                Throw New InvalidOperationException("The specified catalolgue has an invalid sequence number")
            End If
        Else
            'No catalogue code corresponds to the one specified.  Do nothing
            Return lhs_catalogueCodes
        End If
        Return lhs_catalogueCodes
    End Function

    <Obsolete("You should now use the product factory class instead")>
    Public Sub UpdateProduct(as_opco As String, as_prodref As String)
        GetLogger.WriteLine("Update Product for: opco=" & as_opco & ", prodref=" & as_prodref, LOG_SECTION)
        Dim ltsv_updateFields As New Dictionary(Of String, Object)
        Dim ll_ret As Long
        Dim ls_catalogueCode As String
        Using prodItem As New XmlApi.ProductItem
            ll_ret = prodItem.Load(as_opco, as_prodref)
            GetLogger.WriteLine("Loading product: opco=" & as_opco & ", prodref=" & as_prodref & ", Retrieve=" & ll_ret, LOG_SECTION)
            If ll_ret < 1 Then
                Throw New ApplicationException("Unable to load product in CRM. Opco:" & as_opco & ", prodref:" & as_prodref)
            End If

            ls_catalogueCode = prodItem.GetItem(1, "proditem_cataloguecode")
            ' Skips the product when its own code is "system", or when "system" is not at or above
            ' its sequence. Example: with the product's code at sequence 2 and "system" at 4, the
            ' set contains "system" and the update goes ahead; with the product's code at 5 it
            ' exits.
            If LCase(ls_catalogueCode) = "system" OrElse Not GetListOfUpdateableCatalogueCodes(ls_catalogueCode).Contains("system") Then
                Exit Sub
            End If
            ltsv_updateFields.Add("proditem_prodref", prodItem.GetItem(1, "proditem_prodref"))
            ltsv_updateFields.Add("proditem_proddesc", prodItem.GetItem(1, "proditem_proddesc"))
            ltsv_updateFields.Add("proditem_prodsell", prodItem.GetItem(1, "proditem_prodsell"))
            ltsv_updateFields.Add("proditem_prodcost", prodItem.GetItem(1, "proditem_prodcost"))
            ltsv_updateFields.Add("proditem_selldecimals", prodItem.GetItem(1, "proditem_selldecimals"))
            ltsv_updateFields.Add("proditem_costdecimals", prodItem.GetItem(1, "proditem_costdecimals"))
            ltsv_updateFields.Add("proditem_memo", prodItem.GetItem(1, "proditem_memo"))
            ltsv_updateFields.Add("proditem_altref1", prodItem.GetItem(1, "proditem_altref1"))
        End Using
        If FileLogger.SystemEnabledLogSections.Contains(LOG_SECTION) Then
            GetLogger.WriteLine("Items in product dictionary:", LOG_SECTION)
            For Each li In ltsv_updateFields
                GetLogger.WriteLine("Key: " & li.Key & ", Value: " & Convert.ToString(li.Value), LOG_SECTION)
            Next
        End If
        ' The opco and product reference are passed as given, with the fields copied from the
        ' loaded product.
        UpdateProduct(as_opco, as_prodref, ltsv_updateFields)
    End Sub

    <Obsolete("You should now use the product factory class instead")>
    Public Overridable Sub UpdateProduct(ai_quoteNo As Integer, ai_quoteLineId As Integer)
        GetLogger.WriteLine("Update Product for: quoteno=" & ai_quoteNo & ", lineid=" & ai_quoteLineId, LOG_SECTION)
        Dim ltsv_updateFields As Dictionary(Of String, Object)
        Dim li_ret As Long
        Dim ls_opco As String
        Dim ls_prodRef As String
        Dim lo_quote As XmlApi.Quote
        Dim ls_catalogueCode As String
        Using lo_quoteLine As New XmlApi.QuoteLine
            ' The quote is created outside a Using and released in the Finally, so it is disposed
            ' even when a load throws or the early Exit Sub runs.
            lo_quote = New XmlApi.Quote
            Try
            li_ret = lo_quoteLine.Load(ai_quoteLineId)
            If li_ret < 1 OrElse lo_quote Is Nothing Then
                Throw New ApplicationException("Unable to load the quote line record. Quote No:" & ai_quoteNo & ", Line ID:" & ai_quoteLineId)
            End If
            li_ret = lo_quote.Load(ai_quoteNo)
            If li_ret < 1 Then
                Throw New ApplicationException("Unable to load the quote header record. Quote No:" & ai_quoteNo)
            End If

            ls_opco = lo_quote.GetItem(1, "quotehdr_opco_code")
            ' Here the line's cn_ref is both the product to load and the reference passed on,
            ' whereas the quote-based CreateProduct passes the template reference instead.
            ls_prodRef = lo_quoteLine.GetItem(1, "quotelne_cn_ref")

            ltsv_updateFields = New Dictionary(Of String, Object)
            Using prodItem As XmlApi.ProductItem = New XmlApi.ProductItem()
                li_ret = prodItem.Load(ls_opco, ls_prodRef)
                GetLogger.WriteLine("Loading product: opco=" & ls_opco & ", prodref=" & ls_prodRef & ", Retrieve=" & li_ret, LOG_SECTION)
                If li_ret < 1 Then
                    Throw New ApplicationException("Unable to load product in CRM. Opco:" & ls_opco & ", prodref:" & ls_prodRef)
                End If
                ls_catalogueCode = prodItem.GetItem(1, "proditem_cataloguecode")
                ' Only the "system" membership test gates this path: a product whose own code is
                ' "system" gets a set that contains "system", so it is updated.
                If Not GetListOfUpdateableCatalogueCodes(ls_catalogueCode).Contains("system") Then
                    Exit Sub
                End If
                ltsv_updateFields.Add("proditem_prodref", prodItem.GetItem(1, "proditem_prodref"))
                ltsv_updateFields.Add("proditem_proddesc", prodItem.GetItem(1, "proditem_proddesc"))
                ltsv_updateFields.Add("proditem_prodsell", prodItem.GetItem(1, "proditem_prodsell"))
                ltsv_updateFields.Add("proditem_prodcost", prodItem.GetItem(1, "proditem_prodcost"))
                ltsv_updateFields.Add("proditem_selldecimals", prodItem.GetItem(1, "proditem_selldecimals"))
                ltsv_updateFields.Add("proditem_costdecimals", prodItem.GetItem(1, "proditem_costdecimals"))
                ltsv_updateFields.Add("proditem_memo", prodItem.GetItem(1, "proditem_memo"))
                ltsv_updateFields.Add("proditem_altref1", prodItem.GetItem(1, "proditem_altref1"))
            End Using
            If FileLogger.SystemEnabledLogSections.Contains(LOG_SECTION) Then
                GetLogger.WriteLine("Items in product dictionary:", LOG_SECTION)
                For Each li In ltsv_updateFields
                    GetLogger.WriteLine("Key: " & li.Key & ", Value: " & Convert.ToString(li.Value), LOG_SECTION)
                Next
            End If
            UpdateProduct(ls_opco, ls_prodRef, ltsv_updateFields)
            Finally
            If TypeOf lo_quote Is IDisposable Then
                lo_quote.Dispose()
            End If
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Get the menu item name for extension
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function GetPluginName() As String
        ' The menu item name is the extension name.
        Return ExtensionName
    End Function

    ''' <summary>
    ''' Get the name of the install file for the extension
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function GetAssemblyName() As String
		' Same value as GetPluginName; it is also the retrieval argument for GetOperatingCompanies
		' and GetConnectionNames.
		Return ExtensionName
    End Function

    ''' <summary>
    ''' Gets the friendly name of the extension for the user
    ''' </summary>
    ''' <returns></returns>
    Public Overridable Function FriendlyName() As String
        Return ""
    End Function

    ''' <summary>
    ''' Get the status items associated with the extensions
    ''' </summary>
    ''' <returns></returns>
    Public Overridable Function GetValidationItems() As IEnumerable(Of Validation.ValidationItem)
        ' The default is Nothing, not an empty sequence.
        Return Nothing
    End Function

    Public Overridable Function GetLogSections() As IEnumerable(Of LogSection)
        ' Unlike most defaults here, this returns an empty list rather than Nothing.
        Return New List(Of LogSection)
    End Function

    ''' <summary>
    ''' Gets a list of operating companies this extension can be deployed to 
    ''' </summary>
    ''' <returns></returns>
    Public Function GetOperatingCompanies() As IEnumerable(Of String)
        ' One opco is added per row retrieved for this assembly name, reading rows from 1; no rows
        ' gives an empty list, and repeated values are kept.
        Dim lhs_opcos As List(Of String) = New List(Of String)
        Using lds_opcos As DataStore = New DataStore("sys_opco_by_dbsystem")
            lds_opcos.Retrieve(GetAssemblyName)
            For i As Integer = 1 To lds_opcos.RowCount
                lhs_opcos.Add(lds_opcos.GetItem(i, "system_moduleconnections_opco"))
            Next
        End Using
        Return lhs_opcos
    End Function

    ''' <summary>
    ''' Gets a list of connection string names this extension provides (or can provide if external)
    ''' </summary>
    ''' <returns></returns>
    Public Function GetConnectionNames() As IEnumerable(Of String)
        ' Same pattern as GetOperatingCompanies, reading connection names instead.
        Dim lhs_connectionNames As List(Of String) = New List(Of String)
        Using lds_ConnectionNames As DataStore = New DataStore("sys_opco_connname_by_dbsystem")
            lds_ConnectionNames.Retrieve(GetAssemblyName)
            For i As Integer = 1 To lds_ConnectionNames.RowCount
                lhs_connectionNames.Add(lds_ConnectionNames.GetItem(i, "system_dbconnections_connection_name"))
            Next
        End Using
        Return lhs_connectionNames
    End Function

    Public Overridable Function GetErrorSolutionDetails(as_solutionId As String) As Dictionary(Of String, String)
        Return Nothing
    End Function

    ' IDisposable
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Base disposal runs first; the connection and the cached report are released only when
        ' disposing is true, and a call with disposing false just sets the flag.
        MyBase.Dispose(disposing)
        If Not Me.disposedValue Then
            If disposing Then
                If io_connection IsNot Nothing Then
                    io_connection.Dispose()
                End If
                If io_catalogueCodeReport IsNot Nothing Then
                    io_catalogueCodeReport.Dispose()
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Overrides Function GetPluginVersion() As String
        ' Four-part version (major.minor.build.revision) of the application assembly, from
        ' My.Application.Info.
        Return My.Application.Info.Version.ToString(4)
    End Function

End Class
