' Imports product items from a source report into product item and product supplier records, one
' source row at a time, under a catalogue code that subclasses supply. Start loads the catalogue
' configuration, checks that this import's code exists, builds the set of catalogue codes it may
' overwrite, picks the columns to copy and checks the source columns before processing the list.
' For each row, ProcessRow uses the dedupe report to find an existing product, loads or creates
' the item and supplier records, copies changed values through UpdateTargetRow and saves. The
' catalogue store's filter and the cached data stores are shared state, and CleanUp releases them.
Namespace Common
''' <summary>
''' Abstract: subclasses supply GetCatalogueCode and can override the report getters, prodref
''' generation and the target-row update.
''' </summary>
Public MustInherit Class ProditemImportItem
    Inherits ProcessListItem
#Region "Class Definition"
    Private Const LOG_SECTION As String = "proditemimportitem"
    Private Const LOG_SECTION_VERBOSE As String = "proditemimportitem_verbose"
    ''' <summary>
    ''' Turns on the per-column logging in UpdateTargetRow and also decides whether its exception
    ''' filters catch and log before rethrowing; nothing in this class sets it.
    ''' </summary>
    Protected LOGGING_VERBOSE As Boolean

    ''' <summary>
    ''' Holds every configured catalogue row once Start retrieves it; each reader sets its own
    ''' filter first, because a filter stays on this shared store between calls.
    ''' </summary>
    Private io_catalogueCodeReport As WeldaVan.DataWindow.DataStore
    ''' <summary>
    ''' Keys are lower-cased catalogue codes and values are the codes as stored;
    ''' LoadListOfUpdateableCatalogueCodes fills it and CanUpdateRow reads it.
    ''' </summary>
    Private io_listOfUpdateableCatalogueCodes As Dictionary(Of String, String)

    ''' <summary>
    ''' The code every row is imported under; it drives catalogue lookups, the dedupe query, the
    ''' supplier account of new supplier records and the stamp written on both target records.
    ''' </summary>
    Public MustOverride Overloads Function GetCatalogueCode() As String

    Private io_integrationItemSettings As ProditemImportItemSettings
    Private io_importItemControl As ProditemImportItemControl

    Private io_dedupeReport As WeldaVan.DataWindow.DataStore
    Private io_proditemDetail As WeldaVan.DataWindow.DataStore
    Private io_proditemSupplier As WeldaVan.DataWindow.DataStore
    Private ii_rowsProcessed As Integer

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub
    ''' <summary>
    ''' Checks by name that the source report has the eight columns that ProcessRow and the dedupe
    ''' lookup read; if any is missing it throws, so Start's handler stops the import before any row
    ''' is processed.
    ''' </summary>
    Private Function ValidateSourceReport() As Long
        Dim lb_valid As Boolean
        Dim lstr_controls() As String

        'Ensure that the source report contains all of the required items to process.
        lb_valid = True
        lstr_controls = SourceReport.GetControls
        lb_valid = lb_valid And lstr_controls.Contains("proditem_prodref")
        lb_valid = lb_valid And lstr_controls.Contains("proditem_proddesc")
        lb_valid = lb_valid And lstr_controls.Contains("proditemsupplier_supplierref")
        lb_valid = lb_valid And lstr_controls.Contains("proditemsupplier_supref")
        lb_valid = lb_valid And lstr_controls.Contains("proditem_manufacturer")
        lb_valid = lb_valid And lstr_controls.Contains("proditem_manufacturerref")
        lb_valid = lb_valid And lstr_controls.Contains("proditem_barcode")
        lb_valid = lb_valid And lstr_controls.Contains("proditem_prodcateg")
        If lb_valid = False Then
            Throw New ApplicationException("The source report does not contain all required fields.")
        End If
        Return 1
    End Function
    ''' <summary>
    ''' Builds the set of catalogue codes whose items this import may overwrite: those whose
    ''' sequence is at least the sequence of this import's own code. For example, with an own
    ''' sequence of 3 and configured sequences 1, 3 and 5, the codes with 3 and 5 are kept.
    ''' </summary>
    Protected Sub LoadListOfUpdateableCatalogueCodes()

        Dim ls_sequence As String
        Dim li_sequence As Integer
        Dim li_cnt As Integer

        ' Recreated on each call, so codes from an earlier load never remain.
        io_listOfUpdateableCatalogueCodes = New Dictionary(Of String, String)

        ' Matches the code ignoring case; only the first matching row's sequence counts.
        io_catalogueCodeReport.SetFilter("lower(cataloguecode) = '" + Me.GetCatalogueCode().ToLower() + "'")
        io_catalogueCodeReport.Filter()
        ' With no match the dictionary stays empty; Start runs EnsureCatalogueCodeExists first,
        ' and that method throws in this case.
        If io_catalogueCodeReport.RowCount > 0 Then
            ls_sequence = io_catalogueCodeReport.GetItem(1, "sequence")
            If IsNumeric(ls_sequence) Then
                ' The string is converted to Integer implicitly, which is why the IsNumeric check
                ' comes first.
                li_sequence = ls_sequence
                io_catalogueCodeReport.SetFilter("sequence >= " + li_sequence.ToString())
                io_catalogueCodeReport.Filter()
                For li_cnt = 1 To io_catalogueCodeReport.RowCount
                    ' Two codes that differ only in case give the same key, and Dictionary.Add
                    ' throws on that duplicate.
                    io_listOfUpdateableCatalogueCodes.Add(io_catalogueCodeReport.GetItem(li_cnt, "cataloguecode").ToLower(), io_catalogueCodeReport.GetItem(li_cnt, "cataloguecode"))
                Next
            Else
                Throw New InvalidOperationException("The specified catalolgue has an invalid sequence number")
            End If
        End If

    End Sub
    ''' <summary>
    ''' Throws when no configured catalogue row matches the import's code, ignoring case, so the
    ''' import fails before any source row is read.
    ''' </summary>
    Protected Sub EnsureCatalogueCodeExists()

        io_catalogueCodeReport.SetFilter("lower(cataloguecode) = '" + GetCatalogueCode().ToLower() + "'")
        io_catalogueCodeReport.Filter()
        If io_catalogueCodeReport.RowCount < 1 Then
            Throw New InvalidOperationException("The specified catalolgue code has not been configured: " + GetCatalogueCode())
        End If


    End Sub
    ''' <summary>
    ''' Decides whether an existing product item may be overwritten, using the catalogue code
    ''' already stored on row 1 of the loaded item; the argument is not read. A blank stored code
    ''' counts as "system", so such items are overwritten only when "system" is among the updateable
    ''' codes.
    ''' </summary>
    Protected Function CanUpdateRow(ByVal ai_sourceRow As Object) As Boolean

        Dim ls_proditem_cataloguecode As String

        ' Relies on ProcessRow having already retrieved the product item for the current row.
        ls_proditem_cataloguecode = GetProditemReport.GetItem(1, "proditem_cataloguecode")
        If ls_proditem_cataloguecode = "" Then
            ls_proditem_cataloguecode = "system"
        End If
        If io_listOfUpdateableCatalogueCodes.ContainsKey(ls_proditem_cataloguecode.ToLower()) = True Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Overrides Sub Finish()

    End Sub
    ''' <summary>
    ''' Gives the base class settings of the derived type, which is what lets
    ''' GetIntegrationItemSettings_Internal cast them.
    ''' </summary>
    Protected Overrides Function GetNewIntegrationItemSettings() As WeldaVan.Integration.IntegrationItemSettings
        Return New ProditemImportItemSettings(AppObject)
    End Function
    ''' <summary>
    ''' Casts the shared settings to this item's type; the dedupe report name is read from here.
    ''' </summary>
    Protected Function GetIntegrationItemSettings_Internal() As ProditemImportItemSettings
        Return CType(GetIntegrationItemSettings, ProditemImportItemSettings)
    End Function
    Public Overrides Function GetTitle() As String
        Return "Product Items"
    End Function

    ''' <summary>
    ''' Creates the control on the first call, binds it to this item and returns the same instance
    ''' on later calls.
    ''' </summary>
    Public Overrides Function GetVisualComponent() As WeldaVan.Integration.IntegrationItemControl
        If io_importItemControl Is Nothing Then
            io_importItemControl = New ProditemImportItemControl
            io_importItemControl.SetIntegrationItem(Me)
        End If

        Return io_importItemControl
    End Function

    ''' <summary>
    ''' Order matters: the catalogue store must be retrieved before the two catalogue checks that
    ''' filter it, and ConfigureImport must run before ProcessList because UpdateTargetRow iterates
    ''' the column list it builds. Any exception goes to OnError and the integration item cleanup,
    ''' and Finally disposes the cached stores in every case.
    ''' </summary>
    Public Overrides Sub Start()
        Try


            Me.InitSource()

            Me.io_dedupeReport = GetDedupeReport()
            io_proditemDetail = GetNewProditemReport()
            io_catalogueCodeReport = New DataWindow.DataStore("d_detail_prodcatalogue")
            ' Retrieves all configured catalogue rows once; later lookups only filter this copy in
            ' memory.
            io_catalogueCodeReport.Retrieve()

            Me.EnsureCatalogueCodeExists()
            Me.LoadListOfUpdateableCatalogueCodes()

            Me.ConfigureImport()

            Dim ll_validsource As Integer
            ll_validsource = Me.ValidateSourceReport()
            Me.AppObject.GetLogger.WriteLine("Validate Source Report: " + ll_validsource.ToString, LOG_SECTION)
            If ll_validsource < 1 Then
                Return
            End If


            Me.ProcessList()
        Catch ex As Exception
            OnError(ex)
            Me.CleanupIntegrationItem()
        Finally
            CleanUp()
        End Try
    End Sub
    ''' <summary>
    ''' Disposes each cached data store and clears its field, so the lazy getters build fresh stores
    ''' if they are used again. A second call does nothing, since each field is Nothing by then.
    ''' </summary>
    Protected Overridable Sub CleanUp()
        If Me.io_proditemDetail IsNot Nothing Then
            Me.io_proditemDetail.Dispose()
            Me.io_proditemDetail = Nothing
        End If
        If Me.io_proditemSupplier IsNot Nothing Then
            Me.io_proditemSupplier.Dispose()
            Me.io_proditemSupplier = Nothing
        End If
        If Me.io_dedupeReport IsNot Nothing Then
            Me.io_dedupeReport.Dispose()
            Me.io_dedupeReport = Nothing
        End If
        If Me.io_catalogueCodeReport IsNot Nothing Then
            Me.io_catalogueCodeReport.Dispose()
            Me.io_catalogueCodeReport = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Joins the catalogue prefix and the row's supplier reference; for example, prefix "AB-" and
    ''' supplier reference "1234" give "AB-1234".
    ''' </summary>
    Protected Overridable Function GenerateProdref(ByVal ai_row As Integer) As String
        Return GetCataloguePrefix() & SourceReport.GetItem(ai_row, "proditemsupplier_supref")
    End Function
    Protected Overridable Function GetMaxProdrefLength() As Integer
        Return 25
    End Function


    ''' <summary>
    ''' Imports one source row: it resolves opco and prodref, asks the dedupe report for an existing
    ''' match, loads or creates the item and supplier records, copies changed values and saves.
    ''' Errors are passed to OnError instead of being thrown to the caller.
    ''' </summary>
    Public Overrides Function ProcessRow(ai_row As Integer) As Long
        Try

            Dim ll_count As Long

            Dim ls_prodref As String
            Dim ls_opco As String

            Dim ls_supplieraccount As String = ""
            Dim ls_supref As String
            Dim ls_manu As String
            Dim ls_manuref As String
            Dim ls_barcode As String

            Dim lb_canupdaterow As Boolean

            ls_prodref = SourceReport.GetItem(ai_row, "proditem_prodref")
            ls_opco = SourceReport.GetItem(ai_row, "proditem_opco_code")
            Me.AppObject.GetLogger.WriteLine("Loading for row " + ai_row.ToString + ", opco: " + ls_opco + ", prodref: " + ls_prodref, LOG_SECTION_VERBOSE)
            ' A blank opco falls back to the import item's operating company and a blank prodref
            ' to a generated one; both are only search inputs for the dedupe query.
            If ls_opco = "" Then
                ls_opco = Me.OperatingCompany
                Me.AppObject.GetLogger.WriteLine("Opco in source report was blank, using import item operating company: " + Me.OperatingCompany, LOG_SECTION_VERBOSE)
            End If
            If ls_prodref = "" Then
                ls_prodref = Me.GenerateProdref(ai_row)
                Me.AppObject.GetLogger.WriteLine("prodref in source report was blank, using generated prodref: " + ls_prodref, LOG_SECTION_VERBOSE)
            End If

            ls_supref = SourceReport.GetItem(ai_row, "proditemsupplier_supref")
            ls_manu = SourceReport.GetItem(ai_row, "proditem_manufacturer")
            ls_manuref = SourceReport.GetItem(ai_row, "proditem_manufacturerref")
            ls_barcode = SourceReport.GetItem(ai_row, "proditem_barcode")

            Me.AppObject.GetLogger.WriteLine("Calling dedupe report with the following parameters, opco: " + ls_opco + ", prodref: " + ls_prodref + ", cataloguecode: " + GetCatalogueCode() + ", supref: " + ls_supref + ", manu:" + ls_manu + ", manu ref:" + ls_manuref + ", barcode:" + ls_barcode + ", prefix:" + GetCataloguePrefix() + ", postfix:" + GetCataloguePostfix(), LOG_SECTION_VERBOSE)
            ' The dedupe query gets every identifying value plus the catalogue prefix and postfix;
            ' only its first row is read afterwards.
            ll_count = io_dedupeReport.Retrieve(ls_opco, ls_prodref, GetCatalogueCode(), ls_supref, ls_manu, ls_manuref, ls_barcode, GetCataloguePrefix(), GetCataloguePostfix())
            Me.AppObject.GetLogger.WriteLine("Dedupe report returned: " + ll_count.ToString(), LOG_SECTION_VERBOSE)
            ls_opco = io_dedupeReport.GetItem(1, "opco_code")
            ls_prodref = io_dedupeReport.GetItem(1, "prodref")
            ls_supplieraccount = io_dedupeReport.GetItem(1, "supplieraccount")
            Me.AppObject.GetLogger.WriteLine("Returned opco: " + ls_opco + ", prodref: " + ls_prodref + ", supaccount: " + ls_supplieraccount, LOG_SECTION_VERBOSE)
            ' A blank prodref from the dedupe report means that no existing product matched, so a
            ' new product is keyed on the generated prodref under the import's own operating
            ' company.
            If Trim(ls_prodref) = "" Then
                ls_prodref = Me.GenerateProdref(ai_row)
                Me.AppObject.GetLogger.WriteLine("Prodref Blank, generated prodref: " + ls_prodref, LOG_SECTION_VERBOSE)
                ls_opco = Me.OperatingCompany
                ls_supplieraccount = GetCatalogueCode()
            End If
            ' Loads by the opco and prodref that the dedupe step returned, so a product that
            ' matched on supplier reference, manufacturer reference or barcode is updated and not
            ' created again.
            ll_count = GetProditemReport.Retrieve(ls_opco, ls_prodref)
            Me.AppObject.GetLogger.WriteLine("Loading proditem report: " + ll_count.ToString, LOG_SECTION_VERBOSE)
            ' When nothing is found, the inserted row becomes row 1 and gets its key values; a
            ' brand-new item is always writable.
            If ll_count = 0 Then
                ll_count = GetProditemReport.InsertRow()
                ll_count = GetProditemReport.SetItem(1, "proditem_opco", ls_opco)
                ll_count = GetProditemReport.SetItem(1, "proditem_prodref", ls_prodref)
                lb_canupdaterow = True
            Else
                lb_canupdaterow = Me.CanUpdateRow(ai_row)
            End If
            Me.AppObject.GetLogger.WriteLine("Can update row: " + lb_canupdaterow.ToString, LOG_SECTION_VERBOSE)

            ' Supplier records are looked up per product and catalogue code; a missing one is
            ' created with the catalogue code as its supplier account.
            ll_count = GetProditemSupplierReport.Retrieve(ls_opco, ls_prodref, GetCatalogueCode())
            Me.AppObject.GetLogger.WriteLine("Loading proditem supplier report: " + ll_count.ToString, LOG_SECTION_VERBOSE)
            If ll_count = 0 Then
                ll_count = GetProditemSupplierReport.InsertRow()
                ll_count = GetProditemSupplierReport.SetItem(1, "proditemsupplier_opco", ls_opco)
                ll_count = GetProditemSupplierReport.SetItem(1, "proditemsupplier_prodref", ls_prodref)
                ll_count = GetProditemSupplierReport.SetItem(1, "proditemsupplier_supaccount", GetCatalogueCode())
            End If
            ' Values are copied into both records before either save, whatever lb_canupdaterow is.
            Me.UpdateTargetRow(ai_row)

            ' The supplier record is saved even when the product item is not, so a catalogue that
            ' may not overwrite the item still keeps its own supplier details current.
            If lb_canupdaterow = True Then
                ll_count = GetProditemReport.Save()
                Me.AppObject.GetLogger.WriteLine("Save proditem report: " + ll_count.ToString, LOG_SECTION_VERBOSE)
            End If

            ll_count = GetProditemSupplierReport.Save()
            Me.AppObject.GetLogger.WriteLine("Save proditem supplier report: " + ll_count.ToString, LOG_SECTION_VERBOSE)
        Catch ex As Exception
            OnError(ex)
        End Try
    End Function
    ''' <summary>
    ''' Source columns paired with their column objects, with the identity columns left out;
    ''' ConfigureImport builds it.
    ''' </summary>
    Private io_columnsToCopy As List(Of KeyValuePair(Of String, DataWindow.BaseDataWindowChild))

    ''' <summary>
    ''' Keeps every source column except the opco and prodref columns and the supplier account,
    ''' which ProcessRow sets itself; names are compared in lower case.
    ''' </summary>
    Private Sub ConfigureImport()

        Me.io_columnsToCopy = New List(Of KeyValuePair(Of String, DataWindow.BaseDataWindowChild))

        For Each kvp As KeyValuePair(Of String, DataWindow.BaseDataWindowChild) In SourceReport.GetControlObjects(DataWindow.ControlType.Column)
            Select Case LCase(kvp.Key)
                Case "proditem_prodref", "proditem_opco_code", "proditemsupplier_prodref", "proditemsupplier_opco_code", "proditemsupplier_supaccount"
                Case Else
                    io_columnsToCopy.Add(kvp)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Copies each non-key source column into row 1 of the matching target chosen by prefix,
    ''' "proditem_" to the product item and "proditemsupplier_" to the supplier record, and stamps
    ''' both with the catalogue code. Values are compared as trimmed text. Returns 1 if any value
    ''' changed and 0 if none did.
    ''' </summary>
    Protected Overridable Function UpdateTargetRow(ai_sourceRow As Integer) As Long
        Dim ls_sourcevalue As String
        Dim ls_targetvalue As String
        Dim ls_column As String
        Dim ls_updatevalue As String
        Dim lb_updatedone As Boolean = False
        Dim lb_setxnull As Boolean = False

        For Each kvp As KeyValuePair(Of String, DataWindow.BaseDataWindowChild) In Me.io_columnsToCopy
            ls_column = kvp.Key
            ' Key columns are skipped here even when ConfigureImport did not exclude them.
            If ls_column.StartsWith("proditem_") AndAlso CType(kvp.Value, DataWindow.DWColumn).Key = False Then
                Try
                    ls_sourcevalue = Trim(SourceReport.GetItem(ai_sourceRow, ls_column))
                    ls_targetvalue = Trim(Me.GetProditemReport().GetItem(1, ls_column))
                    If LOGGING_VERBOSE Then
                        Me.AppObject.GetLogger.WriteLine("Source column=" + ls_column + ", value=" + ls_sourcevalue)
                        Me.AppObject.GetLogger.WriteLine("Target column=" + ls_column + ", value=" + ls_targetvalue)
                    End If
                Catch ex As System.Exception When LOGGING_VERBOSE
                    If LOGGING_VERBOSE Then
                        Me.AppObject.GetLogger.WriteLine("Failed to get the row data, column=" + ls_column)
                    End If
                    Throw
                End Try
                Try

                    If LOGGING_VERBOSE AndAlso ls_sourcevalue <> ls_targetvalue Then
                        Me.AppObject.GetLogger.WriteLine("Field to update on row " + ai_sourceRow.ToString + ", column=" + ls_column + ", Source Value='" + ls_sourcevalue + "', Target Value='" + ls_targetvalue + "'")
                    End If


                    ' A source value equal to either spelling of 30 December 1899 means the column
                    ' is to be cleared. Replacing the source with a new GUID makes the inequality
                    ' below true for any target text, so the null branch is always reached, and
                    ' that branch writes only when the target is not already null.
                    If ls_sourcevalue = "1899-12-30" Or ls_sourcevalue = "30/12/1899" Then
                        lb_setxnull = True
                        ls_updatevalue = ""
                        ls_sourcevalue = Guid.NewGuid.ToString()
                    Else
                        lb_setxnull = False
                        ls_updatevalue = ls_sourcevalue
                    End If

                    ' Only differing values are written; for example, source " 12 " and target
                    ' "12" both trim to "12", so nothing changes.
                    If ls_targetvalue <> ls_sourcevalue Then
                        If lb_setxnull Then
                            If Me.GetProditemReport.IsItemNull(1, ls_column) = False Then
                                Me.AppObject.GetLogger.WriteLine("")
                                Me.GetProditemReport.SetItemNull(1, ls_column)
                                lb_updatedone = True
                            End If
                        Else
                            If LOGGING_VERBOSE AndAlso ls_sourcevalue <> ls_targetvalue Then
                                Me.AppObject.GetLogger.WriteLine("About to update " + ai_sourceRow.ToString + ", column=" + ls_column + ", Source Value='" + ls_sourcevalue + "', Target Value='" + ls_targetvalue + "'")
                            End If
                            ' A change is counted only when SetItem reports success by returning
                            ' 1.
                            If Me.GetProditemReport.SetItem(1, ls_column, ls_updatevalue) = 1 Then
                                lb_updatedone = True
                            End If
                        End If
                    End If
                Catch ex As System.Exception When LOGGING_VERBOSE
                    If LOGGING_VERBOSE Then
                        Me.AppObject.GetLogger.WriteLine("Failed to set the row data, column=" + ls_column + ", sourcevalue=" + ls_sourcevalue + ", targetvalue=" + ls_targetvalue)
                    End If
                    Throw
                End Try
            End If
        Next

        ' The stamp comes after the product item loop, so a copied catalogue code column is
        ' overwritten by the import's own code; CanUpdateRow reads this stamp in later imports.
        If GetProditemReport().GetItem(1, "proditem_cataloguecode") <> GetCatalogueCode() Then
            GetProditemReport().SetItem(1, "proditem_cataloguecode", GetCatalogueCode())
            lb_updatedone = True
        End If
        If GetProditemSupplierReport().GetItem(1, "proditemsupplier_cataloguecode") <> GetCatalogueCode() Then
            GetProditemSupplierReport().SetItem(1, "proditemsupplier_cataloguecode", GetCatalogueCode())
            lb_updatedone = True
        End If
        ' This loop reads the columns kept by ConfigureImport, and the Key flag also keeps key
        ' columns out.
        For Each kvp As KeyValuePair(Of String, WeldaVan.DataWindow.BaseDataWindowChild) In Me.io_columnsToCopy
            ls_column = kvp.Key
            If ls_column.StartsWith("proditemsupplier_") AndAlso CType(kvp.Value, DataWindow.DWColumn).Key = False Then
                Try
                    ls_sourcevalue = Trim(SourceReport.GetItem(ai_sourceRow, ls_column))
                    ls_targetvalue = Trim(Me.GetProditemSupplierReport().GetItem(1, ls_column))
                    If LOGGING_VERBOSE Then
                        Me.AppObject.GetLogger.WriteLine("Source column=" + ls_column + ", value=" + ls_sourcevalue)
                        Me.AppObject.GetLogger.WriteLine("Target column=" + ls_column + ", value=" + ls_targetvalue)
                    End If
                Catch ex As System.Exception When LOGGING_VERBOSE
                    If LOGGING_VERBOSE Then
                        Me.AppObject.GetLogger.WriteLine("Failed to get the row data, column=" + ls_column)
                    End If
                    Throw
                End Try

                Try

                    If LOGGING_VERBOSE AndAlso ls_sourcevalue <> ls_targetvalue Then
                        Me.AppObject.GetLogger.WriteLine("Field to update on row " + ai_sourceRow.ToString + ", column=" + ls_column + ", Source Value='" + ls_sourcevalue + "', Target Value='" + ls_targetvalue + "'")
                    End If


                    ' The same date-to-null mapping as for the product item columns.
                    If ls_sourcevalue = "1899-12-30" Or ls_sourcevalue = "30/12/1899" Then
                        lb_setxnull = True
                        ls_updatevalue = ""
                        ls_sourcevalue = Guid.NewGuid.ToString()
                    Else
                        lb_setxnull = False
                        ls_updatevalue = ls_sourcevalue
                    End If

                    If ls_targetvalue <> ls_sourcevalue Then
                        If lb_setxnull Then
                            If Me.GetProditemSupplierReport.IsItemNull(1, ls_column) = False Then
                                Me.GetProditemSupplierReport.SetItemNull(1, ls_column)
                                lb_updatedone = True
                            End If
                        Else
                            If LOGGING_VERBOSE AndAlso ls_sourcevalue <> ls_targetvalue Then
                                Me.AppObject.GetLogger.WriteLine("About to update " + ai_sourceRow.ToString + ", column=" + ls_column + ", Source Value='" + ls_sourcevalue + "', Target Value='" + ls_targetvalue + "'")
                            End If
                            If Me.GetProditemSupplierReport.SetItem(1, ls_column, ls_updatevalue) = 1 Then
                                lb_updatedone = True
                            End If
                        End If
                    End If

                Catch ex As System.Exception When LOGGING_VERBOSE
                    If LOGGING_VERBOSE Then
                        Me.AppObject.GetLogger.WriteLine("Failed to set the row data, column=" + ls_column + ", sourcevalue=" + ls_sourcevalue + ", targetvalue=" + ls_targetvalue)
                    End If
                    Throw
                End Try
            End If
        Next

        If lb_updatedone Then
            Return 1
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Builds a new dedupe store from the report named in the settings on every call; Start calls
    ''' it once per run.
    ''' </summary>
    Protected Overridable Function GetDedupeReport() As WeldaVan.DataWindow.DataStore
        Return New WeldaVan.DataWindow.DataStore(Me.GetIntegrationItemSettings_Internal.DedupeReport, "TODO: USE WELDAVAN REPORT LIBRARY")
    End Function
    ''' <summary>
    ''' Creates the product item store lazily and caches it until CleanUp.
    ''' </summary>
    Protected Overridable Function GetProditemReport() As WeldaVan.DataWindow.DataStore
        If Me.io_proditemDetail Is Nothing Then
            io_proditemDetail = Me.GetNewProditemReport
        End If
        Return io_proditemDetail
    End Function
    Protected Overridable Function GetNewProditemReport() As WeldaVan.DataWindow.DataStore
        Return GetDataStoreFactory.GetTargetReport(DataStoreFactory.StandardSourceReport.ProductItem)
    End Function
    ''' <summary>
    ''' Creates the supplier store lazily and caches it until CleanUp.
    ''' </summary>
    Protected Overridable Function GetProditemSupplierReport() As DataWindow.DataStore
        If Me.io_proditemSupplier Is Nothing Then
            io_proditemSupplier = GetDataStoreFactory.GetTargetReport(DataStoreFactory.StandardSourceReport.ProductSupplier)
        End If
        Return io_proditemSupplier
    End Function
    ''' <summary>
    ''' Returns the prefix of the catalogue row whose code equals the import's code, or empty text
    ''' when there is none. The filter is reset on every call, and ProcessRow calls this for each
    ''' row.
    ''' </summary>
    Public Overridable Function GetCataloguePrefix() As String
        io_catalogueCodeReport.SetFilter("cataloguecode = '" + GetCatalogueCode() + "'")
        io_catalogueCodeReport.Filter()
        If io_catalogueCodeReport.RowCount > 0 Then
            Return io_catalogueCodeReport.GetItem(1, "prefix")
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' The same lookup as GetCataloguePrefix, reading the postfix column.
    ''' </summary>
    Public Overridable Function GetCataloguePostfix() As String
        io_catalogueCodeReport.SetFilter("cataloguecode = '" + GetCatalogueCode() + "'")
        io_catalogueCodeReport.Filter()
        If io_catalogueCodeReport.RowCount > 0 Then
            Return io_catalogueCodeReport.GetItem(1, "postfix")
        Else
            Return ""
        End If
    End Function
#Region "Overrides - Common"
    ''' <summary>
    ''' Unlike GetVisualComponent, returns a new control that is not bound to this item.
    ''' </summary>
    Protected Overrides Function GetNewVisualComponent() As WeldaVan.Integration.IntegrationItemControl
        Return New ProditemImportItemControl
    End Function

#End Region

#End Region
End Class

End Namespace
