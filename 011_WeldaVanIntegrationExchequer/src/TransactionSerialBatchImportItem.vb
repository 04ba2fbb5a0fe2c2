' Reads the serial and batch records used on posted Exchequer transaction lines of one document
' type into a DataWindow source report, one row per record, keyed by a hashed "customsort" value.
' LoadSourceFromExchequer walks transactions in OurRef order from a start reference chosen by the
' range type, skips duplicate keys, and turns an empty or unreadable use-by date into null. In
' auto-range mode, InitialiseImportItem seeds the From value from a stored system option.
' LoadSourceFromExchequer then records the next start point in _fromAutoRange via
' FindOldestInvoiceNotImported, and OnFinished stores it only after a run that changed rows.
' Toolkit COM objects are released in Finally blocks.
Imports Enterprise04
Imports WeldaVan.Import
Imports Sybase.DataWindow
Imports WeldaVan.Database
Public Class TransactionSerialBatchImportItem : Inherits ExchequerImportItem 
    Friend Const LOG_SECTION_INVOICE As String = "serialbatchimportitem"
    ''' <summary>
    ''' Key prefix for the stored auto-range start; the document prefix is appended, so prefix SIN
    ''' gives "exchequer fromrange serialbatch SIN" (the trailing space is part of the key).
    ''' </summary>
    Private Const SYSTEMOPTION_INVOICE_FROMRANGE As String = "exchequer fromrange serialbatch "
    ''' <summary>
    ''' Default ID type passed to the settings created in GetNewIntegrationItemSettings.
    ''' </summary>
    Private Const ls_IDType_SIN As String = "SIN"
    Private Const ls_IDType_SOR As String = "SOR"
    Private Const ls_IDType_SDN As String = "SDN"
    Private Const ls_IDType_SQU As String = "SQU"
    ''' <summary>
    ''' Next auto-range start, set by LoadSourceFromExchequer and read by OnFinished; while it is
    ''' Nothing or empty, OnFinished saves nothing.
    ''' </summary>
    Private _fromAutoRange As String

    Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
        ' The key is the hashed column built in LoadSourceFromExchequer, so source and target rows
        ' pair up on that value alone.
        SetTargetPrimaryKeys(New String() {"customsort"})
        ImportProperties = WeldaVan.Import.ImportProperties.AllowIDJoin Or WeldaVan.Import.ImportProperties.AllowSourceMultipleMatch Or WeldaVan.Import.ImportProperties.PerformCatalogueMatching
        PerformCataloguePriorityChecks = False
    End Sub

    Protected Overrides ReadOnly Property SourceAlreadySorted() As Boolean
        Get
            ' The source arrives in transaction-reference order, not in customsort order.
            Return False
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
        Get
            Return False
        End Get
    End Property


    Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
        ' Source and target use the same DataWindow object, so both reports share one column
        ' layout, including customsort.
        Return New DataWindow.DataStore("d_accimp_exch_serialbatch", GetLibraryLocation, AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
        Return New DataWindow.DataStore("d_accimp_exch_serialbatch", GetLibraryLocation, AppObject)
    End Function

    Public Overrides Function GetTitle() As String
        Return "Transaction Serial Batch"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As WeldaVan.Integration.IntegrationItemSettings
        ' Fallback settings use the SIN ID type with 0 as the second argument.
        Return New TransactionsImportItemSettings(ls_IDType_SIN, 0, AppObject)
    End Function

    Public Function GetIntegrationItemSettings() As TransactionsImportItemSettings
        ' Narrows the base settings object to the transaction settings type so that callers can
        ' reach From, To, DocumentPrefix and RangeType.
        Return MyBase.GetIntegrationItemSettings
    End Function

    Protected Overrides Function GetConnectionModule() As ConnectionModule
        Return ConnectionModule.Target
    End Function

    ''' <summary>
    ''' Scans upwards by OurRef from the current From and returns the first reference with the
    ''' document prefix whose run number is 0 (unposted). If there is none, it returns the highest
    ''' reference with the prefix, or prefix &amp; "000000" when the prefix has no transactions.
    ''' Example: From SIN000100, SIN000100 to SIN000120 posted and SIN000121 unposted gives
    ''' "SIN000121".
    ''' </summary>
    Protected Friend Function FindOldestInvoiceNotImported() As String
        OnSourceRetrieved("Locating oldest unposted transaction...")

        Dim o_Trans As ITransaction6 = Nothing
        Dim l_ret As Integer
        Dim as_thOurRef As String

        FindOldestInvoiceNotImported = Nothing
        Try
            o_Trans = ExchequerToolkit.Transaction
            o_Trans.Index = TTransactionIndex.thIdxOurRef
            as_thOurRef = GetIntegrationItemSettings.From
            ' Toolkit calls return 0 on success; any other code ends the scan.
            l_ret = o_Trans.GetGreaterThanOrEqual(o_Trans.BuildOurRefIndex(as_thOurRef))
            Do While l_ret = 0
                as_thOurRef = o_Trans.thOurRef
                If Left(as_thOurRef, 3) = GetIntegrationItemSettings.DocumentPrefix And o_Trans.thRunNo = 0 Then
                    ' See if posted - ignore posted transactions
                    AppObject.GetLogger.WriteLine("Found an unposted Invoice: " & as_thOurRef, LOG_SECTION_INVOICE)
                    FindOldestInvoiceNotImported = Trim(as_thOurRef)
                    Exit Function
                End If
                l_ret = o_Trans.GetNext
            Loop
            AppObject.GetLogger.WriteLine("Did not find any unposted invoices.", LOG_SECTION_INVOICE)

            ' Use the highest+1 or first
            o_Trans.Index = TTransactionIndex.thIdxOurRef
            ' "ZZZZZZ" sorts after any numeric suffix, so this lands on the last reference with
            ' the prefix, or on an earlier prefix's reference, which the Left check below rejects.
            l_ret = o_Trans.GetLessThanOrEqual(o_Trans.BuildOurRefIndex(GetIntegrationItemSettings.DocumentPrefix & "ZZZZZZ"))
            If l_ret = 0 Then
                as_thOurRef = o_Trans.thOurRef
                If Left(as_thOurRef, 3) = GetIntegrationItemSettings.DocumentPrefix Then
                    AppObject.GetLogger.WriteLine("Found last posted transaction: " & as_thOurRef, LOG_SECTION_INVOICE)
                    FindOldestInvoiceNotImported = Trim(as_thOurRef)
                    Exit Function
                End If
            End If

            AppObject.GetLogger.WriteLine("No transactions found, start at the beginning.", LOG_SECTION_INVOICE)

            ' cannot find any transactions.

            FindOldestInvoiceNotImported = GetIntegrationItemSettings.DocumentPrefix & "000000"
        Finally
            If o_Trans IsNot Nothing Then
                ' Releases the COM wrapper at once rather than waiting for finalisation; the
                ' forced collection then frees any remaining toolkit references.
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(o_Trans)
                o_Trans = Nothing
            End If
            GC.Collect()
        End Try
    End Function


    ''' <summary>
    ''' The base handling runs first. The new start is kept only when the run was not stopped, an
    ''' auto range was computed, the mode is AutoRange, at least one row was updated or inserted and
    ''' loading had no error. It is then written both to the per-prefix, per-company system option
    ''' and to the saved settings.
    ''' </summary>
    Protected Overrides Sub OnFinished(ByVal e As System.EventArgs)
        MyBase.OnFinished(e)
        ' Save the new from range 

        If Not StopRequested AndAlso
            _fromAutoRange <> "" AndAlso
            GetIntegrationItemSettings.RangeType = RangeType.AutoRange AndAlso
            RowsUpdated + RowsInserted > 0 And Not ErrorLoading Then
            AppObject.GetPsSystem.SetSystemOption(SYSTEMOPTION_INVOICE_FROMRANGE & GetIntegrationItemSettings.DocumentPrefix, OperatingCompany, _fromAutoRange)
            AppObject.GetLogger.WriteLine("AutoRange set to: " & _fromAutoRange & " for operating company " & OperatingCompany, LOG_SECTION_INVOICE)
            GetIntegrationItemSettings.From = _fromAutoRange
            GetIntegrationItemSettings.SaveSettings()
        End If
    End Sub

    Protected Overrides Function LoadSourceFromExchequer() As Long
        Dim l_ret As Integer
        Dim s_origKey As String
        Dim s_errormsg As String
        Dim l_VRow As Integer
        Dim l_recCount As Long = 0
        AppObject.GetPsSystem.IsModuleLicensed(WeldaVan.PscrmModules.PRO_INVOICINGMODULE)
        Dim o_Trans As ITransaction5 = Nothing
        Dim o_Conv As New StockConverter(ExchequerToolkit, LOG_SECTION_INVOICE, AppObject)
        Dim o_iLine As ITransactionLine4 = Nothing
        Dim o_iSerialBatch As ISerialBatchDetails2
        Dim l_ics As Integer
        Dim l_LineCount As Integer

        Dim ht_invLines As New HashSet(Of String)
        Dim s_thOurRef As String

        Try

            If GetIntegrationItemSettings.RangeType = WeldaVan.Import.RangeType.AutoRange Then
                ' Computed before the scan, so the next run restarts at the oldest transaction
                ' still unposted now and picks it up once it has been posted.
                _fromAutoRange = FindOldestInvoiceNotImported()
                AppObject.GetLogger.WriteLine("Next Auto Range From: " & _fromAutoRange, LOG_SECTION_INVOICE)
            End If

            Dim l_SellDecimals As Long
            l_SellDecimals = CLng(o_Conv.SellDecimals)

            o_Trans = ExchequerToolkit.Transaction
            o_Trans.Index = TTransactionIndex.thIdxOurRef
            Dim from As String
            ' FullRange always restarts from prefix & "000000"; CustomRange and AutoRange start at
            ' the saved From value.
            If GetIntegrationItemSettings.RangeType = WeldaVan.Import.RangeType.FullRange Then
                from = GetIntegrationItemSettings.DocumentPrefix & "000000"
            Else
                from = GetIntegrationItemSettings.From
            End If

            AppObject.GetLogger.WriteLine("Current From: " & from & " - Current To: " & GetIntegrationItemSettings.To, LOG_SECTION_INVOICE)
            l_ret = o_Trans.GetGreaterThanOrEqual(o_Trans.BuildOurRefIndex(from))

            ' Clears rows from any previous load, so the report holds only this run's records.
            CType(SourceReport, Sybase.DataWindow.DataStore).Reset()

            If l_ret = 0 Then
                ' Because the index is ordered by OurRef, the loop ends at the first failed read,
                ' the first transaction of another document type, or the first reference outside
                ' the configured range.
                Do While l_ret = 0 And o_Trans.thDocType = GetIntegrationItemSettings.DocumentType And GetIntegrationItemSettings.IsValueInRange(o_Trans.thOurRef)
                    If ScheduleItem IsNot Nothing AndAlso ScheduleItem.StopRequested Then
                        ' A stop request returns success with whatever rows have been loaded so
                        ' far.
                        Return 1
                    End If
                    AppObject.GetLogger.WriteLine("Document: " & o_Trans.thOurRef & ", RunNo: " & o_Trans.thRunNo, LOG_SECTION_INVOICE)
                    ' get line descriptions to check for serial or imei numbers 
                    If o_Trans.thRunNo > 0 AndAlso GetIntegrationItemSettings.IsValueInRange(o_Trans.thOurRef.Trim()) Then
                        l_LineCount = o_Trans.thLines.thLineCount
                        For l_ics = 1 To l_LineCount
                            o_iLine = o_Trans.thLines.thLine(l_ics)
                            Dim l_BOMKitLink As Integer = o_iLine.tlBOMKitLink
                            Dim l_lineNetValue As Integer = CInt(o_iLine.tlNetValue)
                            Dim l_lineQty As Integer = CInt(o_iLine.tlQty)
                            Dim skip As Boolean = o_iLine.tlPayment
                            ' Payment lines are excluded. Kit component lines (non-zero BOM link)
                            ' count only when the net value or quantity is positive after CInt
                            ' rounding, so a quantity of 0.4 counts as 0.
                            If Not o_iLine.tlPayment AndAlso (l_BOMKitLink = 0 Or l_lineNetValue > 0 Or l_lineQty > 0) Then
                                Dim serbatno As Integer = 0
                                For l_serial As Integer = 1 To o_iLine.tlSerialBatch.tlCount
                                    If o_iLine.tlSerialBatch.tlUsesSerialBatchNo Then
                                        o_iSerialBatch = o_iLine.tlSerialBatch.tlUsedSerialBatch(l_serial)
                                        l_VRow = SourceReport.InsertRow
                                        ' serbatno numbers only entries whose type is above 0,
                                        ' counting within the line; entry types 1, 0, 1 give
                                        ' serbatno 1, blank, 2.
                                        If CInt(o_iSerialBatch.snType) > 0 Then
                                            serbatno += 1
                                            SourceReport.SetItem(l_VRow, "serbatno", CStr(serbatno))
                                        End If
                                        SourceReport.SetItem(l_VRow, "batchno", Trim(o_iSerialBatch.snBatchNo))
                                        SourceReport.SetItem(l_VRow, "batchqty", CStr(o_iSerialBatch.snBatchQuantity))
                                        SourceReport.SetItem(l_VRow, "batchqtysold", CStr(o_iSerialBatch.snBatchQuantitySold))
                                        SourceReport.SetItem(l_VRow, "serialno", Trim(o_iSerialBatch.snSerialNo))
                                        SourceReport.SetItem(l_VRow, "indocref", Trim(o_iSerialBatch.snInDocRef))
                                        SourceReport.SetItem(l_VRow, "indocline", CStr(o_iSerialBatch.snInDocLine))
                                        SourceReport.SetItem(l_VRow, "type", CStr(CInt(o_iSerialBatch.snType)))
                                        SourceReport.SetItem(l_VRow, "bincode", o_iSerialBatch.snBinCode)
                                        SourceReport.SetItem(l_VRow, "inorderref", Trim(o_iSerialBatch.snInOrderRef))
                                        SourceReport.SetItem(l_VRow, "inorderline", CStr(o_iSerialBatch.snInOrderLine))
                                        SourceReport.SetItem(l_VRow, "outdocref", Trim(o_iSerialBatch.snOutDocRef))
                                        SourceReport.SetItem(l_VRow, "outdocline", CStr(o_iSerialBatch.snOutDocLine))
                                        SourceReport.SetItem(l_VRow, "outorderref", Trim(o_iSerialBatch.snOutOrderRef))
                                        SourceReport.SetItem(l_VRow, "outorderline", CStr(o_iSerialBatch.snOutOrderLine))
                                        SourceReport.SetItem(l_VRow, "sold", CStr(IIf(o_iSerialBatch.snSold, "1", "0")))
                                        ' The key combines hashes of seven lower-cased identifying
                                        ' fields and then hashes the joined string. Quantities,
                                        ' bin code, order references and the sold flag are not
                                        ' part of the key.
                                        Dim s_customsort As String = HashString(LCase(SourceReport.GetItem(l_VRow, "serbatno")))
                                        s_customsort += HashString(LCase(SourceReport.GetItem(l_VRow, "batchno")))
                                        s_customsort += HashString(LCase(SourceReport.GetItem(l_VRow, "serialno")))
                                        s_customsort += HashString(LCase(SourceReport.GetItem(l_VRow, "indocref")))
                                        s_customsort += HashString(LCase(SourceReport.GetItem(l_VRow, "indocline")))
                                        s_customsort += HashString(LCase(SourceReport.GetItem(l_VRow, "outdocref")))
                                        s_customsort += HashString(LCase(SourceReport.GetItem(l_VRow, "outdocline")))
                                        s_customsort = HashString(LCase(s_customsort))
                                        SourceReport.SetItem(l_VRow, "customsort", s_customsort)

                                        ' Duplicates are detected across the whole run; a repeated
                                        ' key removes the just-inserted row before it is counted.
                                        If ht_invLines.Contains(s_customsort) Then
                                            AppObject.GetLogger.WriteLine("Found duplicate for: " + s_customsort + ", deleting row: " & l_VRow, LOG_SECTION)
                                            SourceReport.DeleteRow(l_VRow)
                                            Continue For
                                        Else
                                            ht_invLines.Add(s_customsort)
                                        End If

                                        ' The reference variable is reused to hold the use-by date
                                        ' text.
                                        s_thOurRef = o_iSerialBatch.snUseByDate
                                        If s_thOurRef Is Nothing Or s_thOurRef = "" Then
                                            CType(SourceReport, Sybase.DataWindow.DataStore).SetItemNull(l_VRow, "usebydate")
                                        Else
                                            Try
                                                ' The toolkit date is formatted as yyyy-mm-dd and
                                                ' then parsed with CDate; any failure stores null
                                                ' instead of aborting the load.
                                                s_thOurRef = ExchequerToolkit.Functions.entFormatDate(o_iSerialBatch.snUseByDate, "yyyy-mm-dd")
                                                SourceReport.SetItem(l_VRow, "usebydate", CStr(CDate(s_thOurRef)))
                                            Catch ex As Exception
                                                CType(SourceReport, Sybase.DataWindow.DataStore).SetItemNull(l_VRow, "usebydate")
                                            End Try
                                        End If

                                        ' The progress counter rises once for each serial row and
                                        ' again for each transaction below, so the reported count
                                        ' mixes both.
                                        l_recCount += 1
                                        OnSourceRetrieved("Loading " & CStr(l_recCount))
                                        OnSourceRowRetrieved(CInt(l_recCount))
                                    End If
                                Next
                            End If
                        Next
                    End If

                    GC.Collect()
                    l_recCount += 1
                    ' s_origKey still holds the previous transaction's reference here, and is
                    ' empty on the first pass.
                    OnSourceRetrieved("Loading " & CStr(l_recCount) & " (" & s_origKey & ")")
                    OnSourceRowRetrieved(New RowRetrievedEventArgs(CInt(l_recCount)))
                    s_origKey = o_Trans.thOurRef
                    l_ret = o_Trans.GetNext
                    ' A next record that sorts before the current one shows an inconsistent index.
                    ' The user is told, and the read repositions strictly after the last good key,
                    ' so the scan does not revisit records. Example: SIN000200 followed by
                    ' SIN000150 resumes at the first reference after SIN000200.
                    If l_ret = 0 AndAlso o_Trans.thOurRef < s_origKey Then
                        s_errormsg = "There is an error in the Exchequer Index - contact your reseller about running a 'Special Function 1' routine to fix this problem." & ControlChars.NewLine _
                                & "The import encountered the error after return code " & CStr(l_ret) & ". It will resume from the next record." & ControlChars.NewLine _
                                & "Last record in loop " & s_origKey & ControlChars.NewLine _
                                & "Current record after error " & o_Trans.thOurRef & ControlChars.NewLine _
                                & "Current doctype after error " & CStr(CInt(o_Trans.thDocType))
                        OnMessage(s_errormsg)
                        o_Trans.Index = TTransactionIndex.thIdxOurRef
                        l_ret = o_Trans.GetGreaterThan(o_Trans.BuildOurRefIndex(s_origKey))
                    End If
                Loop

                OnSourceEndRetrieved(Me, New EndRetrieveEventArgs(CInt(l_recCount)))
                ' Marks the loaded rows as unmodified, so the source report's own status does not
                ' treat them as pending inserts.
                CType(SourceReport, Sybase.DataWindow.DataStore).ResetUpdateStatus()
                Return 1
            Else
                s_errormsg = ExchequerToolkit.LastErrorString
                ' An empty data set is reported as a message and returns -1; any other failure of
                ' the first read is raised as an exception.
                If LCase(s_errormsg).Contains("end of file reached") Then
                    OnMessage("No " & GetIntegrationItemSettings.DocumentPrefix & " transactions currently available in the Exchequer data.")
                Else
                    Throw New ApplicationException(s_errormsg)
                End If
                Return -1
            End If
        Finally
            If o_Trans IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(o_Trans)
                o_Trans = Nothing
            End If
            If o_Conv IsNot Nothing Then
                o_Conv.Dispose()
                o_Conv = Nothing
            End If
            If o_iLine IsNot Nothing Then
                ' Only the last line object fetched is still referenced here for release.
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(o_iLine)
                o_iLine = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Works only on lines without a stock code. It searches the upper-cased description for
    ''' as_idident, so the identifier must be upper case, and collects the digits that follow it
    ''' directly. The result is the identifier plus those digits. Example: "Ref IMEI12345 x" with
    ''' "IMEI" gives "IMEI12345". When checking is on, the result is returned only if it appears,
    ''' followed by a comma, in as_existingidnumbers, compared case-insensitively. Otherwise the
    ''' result is "".
    ''' </summary>
    Public Function GetIdFromLineDesc(
        ByVal ao_trans As ITransaction5,
        ByVal as_idident As String,
        ByVal as_existingidnumbers As String,
        ByVal ab_checkexistingids As Boolean,
        ByVal al_lineNo As Integer) As Object

        Dim s_idnumber As String = ""
        Dim s_idvalue As String = ""
        Dim i_position As Integer = 0
        Dim s_curChar As String = ""

        If Len(ao_trans.thLines.thLine(al_lineNo).tlStockCode) = 0 Then
            s_idvalue = ao_trans.thLines.thLine(al_lineNo).tlDescr
            If s_idvalue Is Nothing Then s_idvalue = ""

            i_position = s_idvalue.ToUpper.IndexOf(as_idident)
            If i_position >= 0 Then
                s_curChar = ""
                s_idnumber = ""

                ' IndexOf is zero-based and Mid is one-based, so adding the identifier length plus
                ' one points Mid at the first character after the identifier.
                i_position = i_position + Len(as_idident) + 1
                Do
                    ' Mid past the end returns an empty string, which IsNumeric rejects, so the
                    ' loop also ends at the end of the description.
                    s_curChar = Mid(s_idvalue, i_position, 1)
                    If IsNumeric(s_curChar) Then
                        s_idnumber += s_curChar
                    End If
                    i_position += 1
                Loop While IsNumeric(s_curChar)

                s_idnumber = as_idident & s_idnumber

                If ab_checkexistingids Then
                    ' The existing list is expected to be comma-terminated; each entry must be
                    ' followed by a comma to match.
                    If as_existingidnumbers.ToLower.IndexOf(s_idnumber.ToLower & ",") >= 0 Then
                        Return s_idnumber
                    End If
                Else
                    Return s_idnumber
                End If

            End If
        End If

        Return ""

    End Function

    ''' <summary>
    ''' Normalises the range before a run and always saves the settings, including for FullRange.
    ''' </summary>
    Public Overrides Sub InitialiseImportItem()
        MyBase.InitialiseImportItem()

        Dim fromRange As String
        Select Case GetIntegrationItemSettings.RangeType
            Case RangeType.CustomRange
                ' A custom From that does not begin with the document prefix (compared
                ' case-insensitively) is reset to the start of that prefix.
                If Left(GetIntegrationItemSettings.From, 3).ToUpper <> GetIntegrationItemSettings.DocumentPrefix Then
                    GetIntegrationItemSettings.From = GetIntegrationItemSettings.DocumentPrefix & "000000"
                End If
            Case RangeType.AutoRange
                ' Retrieve the system option stored in case this is the first time or a complete reset is required
                fromRange = AppObject.GetPsSystem.GetSystemOption(SYSTEMOPTION_INVOICE_FROMRANGE & GetIntegrationItemSettings.DocumentPrefix)
                ' A missing or foreign stored value falls back to prefix & "000000", which is the
                ' first-run and full-reset case.
                If Left(fromRange, 3) <> GetIntegrationItemSettings.DocumentPrefix Then fromRange = GetIntegrationItemSettings.DocumentPrefix & "000000"

                GetIntegrationItemSettings.From = fromRange
                ' "ZZZZZZ" sorts above every numeric suffix, so the auto range covers all
                ' references with the prefix.
                GetIntegrationItemSettings.To = GetIntegrationItemSettings.DocumentPrefix & "ZZZZZZ"
        End Select
        GetIntegrationItemSettings.SaveSettings()

    End Sub

End Class
