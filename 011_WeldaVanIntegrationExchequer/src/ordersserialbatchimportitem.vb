' Builds a source set of the serial and batch number entries used on open sales transaction lines,
' read through the Exchequer toolkit. The base import compares this set with a target built from
' the same DataStore definition. LoadSourceFromExchequer walks transactions by run number in two
' passes, filters them by document type and the configured OurRef range, and adds one row per used
' serial/batch entry. Each row gets a customsort hash of its identifying columns, which is also
' the only target key. A row whose hash was already seen in this load is dropped. Progress, stop
' requests and messages go through the base class, and the toolkit COM objects are released when
' the load ends.
Imports Enterprise04

Public Class OrdersSerialBatchImportItem
    Inherits ExchequerImportItem

    Private Const LOG_SECTION As String = "ordersserialbatchimportitem"

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
        ' The flags are OR-combined, so clearing and inserting are enabled and no edit flag is set
        ' for this item.
        MyBase.ImportProperties = ImportProperties.AllowClear Or ImportProperties.AllowInsert
        ' Rows are matched on customsort alone, and LoadSourceFromExchequer fills it with a hash
        ' of seven identifying columns.
        MyBase.SetTargetPrimaryKeys("customsort")
        MyBase.PerformCataloguePriorityChecks = False
    End Sub

    ''' <summary>
    ''' Source and target come from the same DataStore definition and library location, so both
    ''' sides carry the same columns, including customsort.
    ''' </summary>
    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        Return New WeldaVan.DataWindow.DataStore("d_accimp_exch_serialbatch", ExchequerImportItem.GetLibraryLocation, Me.AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Return New WeldaVan.DataWindow.DataStore("d_accimp_exch_serialbatch", ExchequerImportItem.GetLibraryLocation, Me.AppObject)
    End Function

    Public Overrides Function GetTitle() As String
        Return "Orders Serial Batch"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        ' These settings supply the range test that is applied to each transaction's trimmed
        ' OurRef during the load.
        Return New ExchFromToImportItemSettings(Me.AppObject)
    End Function

    Public Function GetIntegrationItemSettings() As ExchFromToImportItemSettings
        Return CType(MyBase.GetIntegrationItemSettings(), ExchFromToImportItemSettings)
    End Function

    Protected Overrides Function GetConnectionModule() As WeldaVan.Database.ConnectionModule
        Return WeldaVan.Database.ConnectionModule.Inventory
    End Function

    ''' <summary>
    ''' Takes an identifier plus the digits after it from the description of a line that has no
    ''' stock code. It returns "" when the line has a stock code, when the identifier is absent, or
    ''' when ab_checkexistingids is set and the result is not in the list. Example: with as_idident
    ''' "ID" and the description "ID123 spare", the result is "ID123". With the list "ID9,ID123,"
    ''' and the check on, "ID123," is found, so "ID123" is returned.
    ''' </summary>
    Private Function GetIdFromLineDesc(ByVal ao_trans As Enterprise04.ITransaction5, _
                                            ByVal as_idident As String, _
                                            ByVal as_existingidnumbers As String, _
                                            ByVal ab_checkexistingids As Boolean, _
                                            ByVal al_lineNo As Integer) As Object
        Dim ls_pid As String
        Dim ls_testDesc As String
        Dim ll_pos As Integer
        Dim ls_char As String

        If Len(ao_trans.thLines.thLine(al_lineNo).tlStockCode) = 0 Then
            ls_testDesc = ao_trans.thLines.thLine(al_lineNo).tlDescr
            If ls_testDesc Is Nothing Then ls_testDesc = ""
            ' Only the description is uppercased, so as_idident matches only when it is passed in
            ' uppercase.
            ll_pos = ls_testDesc.ToUpper.IndexOf(as_idident)
            If ll_pos >= 0 Then
                ls_char = ""
                ls_pid = ""
                ' IndexOf is 0-based and Mid is 1-based, so the identifier length plus 1 gives the
                ' Mid position of the first character after the identifier; for "ID123" that is 0
                ' + 2 + 1 = 3.
                ll_pos = ll_pos + Len(as_idident) + 1
                Do
                    ' Mid returns "" past the end and IsNumeric("") is False, so the loop stops at
                    ' the first non-digit or at the end of the text. If no digit follows, the
                    ' result is the identifier alone.
                    ls_char = Mid(ls_testDesc, ll_pos, 1)
                    If IsNumeric(ls_char) Then
                        ls_pid += ls_char
                    End If
                    ll_pos = ll_pos + 1
                Loop Until Not IsNumeric(ls_char)
                ls_pid = as_idident & ls_pid
                If ab_checkexistingids = True Then
                    ' The match ignores case and needs a comma right after the id, so every entry
                    ' in the list, including the last, must end with a comma.
                    If as_existingidnumbers.ToLower.IndexOf(ls_pid.ToLower & ",") >= 0 Then Return ls_pid
                Else
                    Return ls_pid
                End If
            End If
        End If
        Return ""
    End Function

    Protected Overrides Function LoadSourceFromExchequer() As Long

        Dim ls_error As String
        Dim ll_returncode As Integer
        Dim ll_row As Integer
        Dim ll_count As Integer
        ll_count = 0
        Dim ll_qty As Integer
        Dim ll_netvalue As Integer

        Dim lo_trans As Enterprise04.ITransaction5 = Nothing
        Dim lo_transline As Enterprise04.ITransactionLine3 = Nothing
        Dim lo_serialBatchDetails As Enterprise04.ISerialBatchDetails2

        ' Set up a stock converter for checking if the stock items being imported should be converted to SN or BN
        Dim lo_converter As StockConverter = New StockConverter(Me.ExchequerToolkit, LOG_SECTION, Me.AppObject)
        Dim lhs_rowhashes As New System.Collections.Generic.HashSet(Of String)

        Dim ll_lowrunno As Integer

        Try

            lo_trans = Me.ExchequerToolkit.Transaction
            Me.SourceReport.Reset()
            ' The run number is the working index: each pass positions and walks by run number.
            lo_trans.Index = Enterprise04.TTransactionIndex.thIdxRunNo

            Me.AppObject.GetPsSystem().IsModuleLicensed(WeldaVan.PscrmModules.SalesOrders)
            Dim ll_recursedirection As Integer

            ' Pass 0 positions at the last key at or below run number -40 with "S" and walks
            ' backward with GetPrevious. Pass 1 positions at the first key at or above run number
            ' 0 and walks forward with GetNext.
            For ll_recursedirection = 0 To 1
                If ll_recursedirection = 0 Then
                    ll_lowrunno = -40
                    ll_returncode = lo_trans.GetLessThanOrEqual(lo_trans.BuildRunNoIndex(ll_lowrunno, "S"))
                Else
                    ll_lowrunno = 0
                    ll_returncode = lo_trans.GetGreaterThanOrEqual(lo_trans.BuildRunNoIndex(ll_lowrunno, "S"))
                End If

                If ll_returncode = 0 Then

                    ' A walk lasts only while the current record keeps the starting run number, so
                    ' each pass reads just the block of transactions with that run number.
                    While ll_returncode = 0 And lo_trans.thRunNo = ll_lowrunno

                        ' A stop request returns 1 at once without calling OnSourceEndRetrieved,
                        ' and any rows already added stay; the Finally block still releases the
                        ' COM objects.
                        If Not Me.ScheduleItem Is Nothing AndAlso Me.ScheduleItem.StopRequested Then
                            Return 1
                        End If

                        ' Only iSOR, iSDN and iSIN transactions whose trimmed OurRef is in range
                        ' are read. Every other transaction is stepped over.
                        If (lo_trans.thDocType = Enterprise04.TDocTypes.iSOR Or _
                           lo_trans.thDocType = Enterprise04.TDocTypes.iSDN Or _
                           lo_trans.thDocType = Enterprise04.TDocTypes.iSIN) And _
                           Me.GetIntegrationItemSettings.IsValueInRange(lo_trans.thOurRef.Trim) Then

                            For outer = 1 To lo_trans.thLines.thLineCount
                                lo_transline = lo_trans.thLines.thLine(outer)

                                ' A line is examined further when its BOM kit link is 0, or when
                                ' its net value or quantity is positive. It is then skipped if the
                                ' delivered plus written-off quantity reaches the line quantity,
                                ' for example quantity 5 with 3 delivered and 2 written off.
                                Dim ll_bomlink As Integer
                                ll_bomlink = lo_transline.tlBOMKitLink
                                ll_netvalue = lo_transline.tlNetValue
                                ll_qty = lo_transline.tlQty

                                ' go to the next transaction line if this one is a part of a BOM kit,
                                ' has a value, or requires a quantity to be entered
                                If ll_bomlink = 0 Or ll_netvalue > 0 Or ll_qty > 0 Then

                                    ' go to the next transaction if this line is completely delivered/WOFFed
                                    If lo_trans.thLines.thLine(outer).tlQtyDel + lo_trans.thLines.thLine(outer).tlQtyWOFF >= lo_trans.thLines.thLine(outer).tlQty Then Continue For

                                    If lo_transline.tlSerialBatch.tlUsesSerialBatchNo Then

                                        Dim ll_SerialBatchSequence As Integer
                                        ' The counter restarts for each transaction line, so
                                        ' serbatno numbers entries within one line only.
                                        ll_SerialBatchSequence = 0

                                        For inner = 1 To lo_transline.tlSerialBatch.tlCount

                                            If lo_transline.tlSerialBatch.tlUsesSerialBatchNo Then

                                                lo_serialBatchDetails = lo_transline.tlSerialBatch.tlUsedSerialBatch(inner)
                                                ' The row is inserted before its hash is known, so a
                                                ' duplicate is removed again with DeleteRow below.
                                                ll_row = Me.SourceReport.InsertRow()

                                                ' positive type indicate that the record represents a serial batch no, otherwise tyep = 0 (count of items only)
                                                If lo_serialBatchDetails.snType > 0 Then
                                                    ' Entries with a positive type are numbered 1, 2, 3
                                                    ' in order, and type 0 entries get "0": types 1, 0,
                                                    ' 1 give 1, 0, 2. The counter also advances for an
                                                    ' entry that is later dropped as a duplicate.
                                                    ll_SerialBatchSequence += 1
                                                    Me.SourceReport.SetItem(ll_row, "serbatno", ll_SerialBatchSequence)
                                                Else
                                                    Me.SourceReport.SetItem(ll_row, "serbatno", "0")
                                                End If

                                                Me.SourceReport.SetItem(ll_row, "batchno", Trim(lo_serialBatchDetails.snBatchNo))
                                                Me.SourceReport.SetItem(ll_row, "batchqty", Trim(lo_serialBatchDetails.snBatchQuantity))
                                                Me.SourceReport.SetItem(ll_row, "batchqtysold", Trim(lo_serialBatchDetails.snBatchQuantitySold))
                                                Me.SourceReport.SetItem(ll_row, "serialno", Trim(lo_serialBatchDetails.snSerialNo))
                                                Me.SourceReport.SetItem(ll_row, "indocref", Trim(lo_serialBatchDetails.snInDocRef))
                                                Me.SourceReport.SetItem(ll_row, "indocline", Trim(lo_serialBatchDetails.snInDocLine))
                                                Me.SourceReport.SetItem(ll_row, "type", Trim(lo_serialBatchDetails.snType))
                                                Me.SourceReport.SetItem(ll_row, "bincode", Trim(lo_serialBatchDetails.snBinCode))
                                                Me.SourceReport.SetItem(ll_row, "inorderref", Trim(lo_serialBatchDetails.snInOrderRef))
                                                Me.SourceReport.SetItem(ll_row, "inorderline", Trim(lo_serialBatchDetails.snInOrderLine))
                                                Me.SourceReport.SetItem(ll_row, "outdocref", Trim(lo_serialBatchDetails.snOutDocRef))
                                                Me.SourceReport.SetItem(ll_row, "outdocline", Trim(lo_serialBatchDetails.snOutDocLine))
                                                Me.SourceReport.SetItem(ll_row, "outorderref", Trim(lo_serialBatchDetails.snOutOrderRef))
                                                Me.SourceReport.SetItem(ll_row, "outorderline", Trim(lo_serialBatchDetails.snOutOrderLine))
                                                Me.SourceReport.SetItem(ll_row, "sold", IIf(lo_serialBatchDetails.snSold, "1", "0"))

                                                Dim ls_hash As String
                                                ' Each of serbatno, batchno, serialno, indocref,
                                                ' indocline, outdocref and outdocline is lowercased
                                                ' and hashed, the hashes are joined, and the result
                                                ' is lowercased and hashed again. Rows that agree on
                                                ' all seven values, ignoring case, therefore share a
                                                ' customsort. Quantities, bin code, order references
                                                ' and the sold flag do not affect it.
                                                ls_hash = WeldaVan.Import.ImportItem.HashString(LCase(Me.SourceReport.GetItem(ll_row, "serbatno")))
                                                ls_hash = ls_hash & WeldaVan.Import.ImportItem.HashString(LCase(Me.SourceReport.GetItem(ll_row, "batchno")))
                                                ls_hash = ls_hash & WeldaVan.Import.ImportItem.HashString(LCase(Me.SourceReport.GetItem(ll_row, "serialno")))
                                                ls_hash = ls_hash & WeldaVan.Import.ImportItem.HashString(LCase(Me.SourceReport.GetItem(ll_row, "indocref")))
                                                ls_hash = ls_hash & WeldaVan.Import.ImportItem.HashString(LCase(Me.SourceReport.GetItem(ll_row, "indocline")))
                                                ls_hash = ls_hash & WeldaVan.Import.ImportItem.HashString(LCase(Me.SourceReport.GetItem(ll_row, "outdocref")))
                                                ls_hash = ls_hash & WeldaVan.Import.ImportItem.HashString(LCase(Me.SourceReport.GetItem(ll_row, "outdocline")))

                                                ls_hash = WeldaVan.Import.ImportItem.HashString(LCase(ls_hash))
                                                Me.SourceReport.SetItem(ll_row, "customsort", ls_hash)

                                                ' The set exists only for this call and spans both
                                                ' passes, so the first row seen for a key is the one
                                                ' kept.
                                                If lhs_rowhashes.Contains(ls_hash) Then
                                                    Me.AppObject.GetLogger.WriteLine("Found duplicate for: " & ls_hash & ", deleting row: " & ll_row, LOG_SECTION)
                                                    Me.SourceReport.DeleteRow(ll_row)
                                                Else
                                                    ' add the hash value to a hashtable so we can check for dups as we enter new lines to the ds
                                                    lhs_rowhashes.Add(ls_hash)

                                                    Dim ls_tempDate As String
                                                    ls_tempDate = lo_serialBatchDetails.snUseByDate
                                                    If ls_tempDate Is Nothing Or ls_tempDate = "" Then
                                                        Me.SourceReport.SetItemNull(ll_row, "usebydate")
                                                    Else
                                                        Try
                                                            ' The toolkit formats the date as yyyy-mm-dd before
                                                            ' CDate converts it. A failure in either step stores
                                                            ' null instead of ending the load.
                                                            ls_tempDate = Me.ExchequerToolkit.Functions.entFormatDate(lo_serialBatchDetails.snUseByDate, "yyyy-mm-dd")
                                                            Me.SourceReport.SetItem(ll_row, "usebydate", CDate(ls_tempDate))
                                                        Catch ex As Exception
                                                            Me.SourceReport.SetItemNull(ll_row, "usebydate")
                                                        End Try
                                                    End If

                                                    ' Only kept rows are counted, and this count drives
                                                    ' the progress text and the row notifications.
                                                    ll_count += 1
                                                    MyBase.OnSourceRetrieved("Loading " & ll_count)
                                                    MyBase.OnSourceRowRetrieved(ll_count)
                                                End If

                                            End If
                                        Next
                                    End If
                                End If

                            Next

                        End If

                        GC.Collect()
                        Dim ls_compareWithLastTransIndex As String
                        ' The current OurRef is saved before moving, so the walk can be
                        ' repositioned relative to it if the next record is unexpected.
                        ls_compareWithLastTransIndex = lo_trans.thOurRef
                        If ll_recursedirection = 0 Then
                            ll_returncode = lo_trans.GetPrevious()
                        Else
                            ll_returncode = lo_trans.GetNext
                        End If

                        ' Only in the backward pass, a successful move that lands on a type other
                        ' than iSOR or iSDN raises this message. The cursor then moves to the
                        ' record before the saved OurRef on the OurRef index, and that positioning
                        ' code is what the While condition tests next.
                        If ll_returncode = 0 AndAlso (ll_recursedirection = 0 And Not (lo_trans.thDocType = Enterprise04.TDocTypes.iSOR Or lo_trans.thDocType = Enterprise04.TDocTypes.iSDN)) Then
                            Dim ls_message As String
                            ls_message = "There is an error in the Exchequer Index - contact your reseller about " & _
                                          "running a 'Special Function 1' routine to fix this problem." & vbNewLine & vbNewLine & _
                                          "The import encountered the error after return code " & ll_returncode & _
                                          ". It will resume from the next record." & vbNewLine & _
                                          "Last record in loop " & ls_compareWithLastTransIndex & _
                                          vbNewLine & "Current record after error " & lo_trans.thOurRef & _
                                          vbNewLine & "Current doctype after error " & lo_trans.thDocType
                            OnMessage(ls_message)
                            ' Index positioning by OurRef is done on the OurRef index. The
                            ' run-number index is restored straight afterwards, so later GetPrevious
                            ' and GetNext calls keep their order.
                            lo_trans.Index = Enterprise04.TTransactionIndex.thIdxOurRef
                            If ll_recursedirection = 0 Then
                                ll_returncode = lo_trans.GetLessThan(lo_trans.BuildOurRefIndex(ls_compareWithLastTransIndex))
                            Else
                                ll_returncode = lo_trans.GetGreaterThan(lo_trans.BuildOurRefIndex(ls_compareWithLastTransIndex))
                            End If
                            lo_trans.Index = Enterprise04.TTransactionIndex.thIdxRunNo
                        End If
                    End While
                Else
                    ls_error = ExchequerToolkit.LastErrorString
                    If ls_error.Contains("end of file reached") Then
                        ' In the first pass, end of file shows the message and returns -1 at once,
                        ' so the forward pass never runs. In the second pass it only moves on to
                        ' the end of the loop.
                        If ll_recursedirection Then Continue For ' Don't need to move on twice from end of file error
                        OnMessage("No sales orders currently available in the Exchequer data.")
                        Return -1
                    Else
                        ' Any other positioning error becomes an ApplicationException, and the
                        ' Finally block still releases the objects.
                        Throw New System.ApplicationException(ls_error)
                    End If
                End If
            Next

            ' This is reached only after both passes finish, and it reports the count of kept rows
            ' to the base class.
            MyBase.OnSourceEndRetrieved(ll_count)
            Me.SourceReport.ResetUpdateStatus()

        Finally
            ' FinalReleaseComObject releases the transaction and the last line object read. The
            ' converter created at the start is disposed here too.
            If Not lo_trans Is Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lo_trans)
                lo_trans = Nothing
            End If
            If Not lo_transline Is Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lo_transline)
                lo_transline = Nothing
            End If
            If Not lo_converter Is Nothing Then
                lo_converter.Dispose()
                lo_converter = Nothing
            End If
            GC.Collect()
        End Try

        ' 1 marks a finished load, while -1 comes only from an empty first pass.
        Return 1

    End Function

End Class
