' Builds the full serial and batch number list from Exchequer stock. It adds one source row per
' serial/batch record of each stock item valued by serial or batch number. The target is made from
' the same DataStore definition, and rows are matched on seven columns together.
' LoadSourceFromExchequer walks stock by code and, for each qualifying item, runs an inner walk
' over that item's serial/batch records, numbering positive-type records within the item.
Imports Enterprise04

Public Class SerialBatchImportItem
    Inherits ExchequerImportItem

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
        ' The key combines batchno, serialno, indocref, indocline, outdocref, outdocline and
        ' serbatno. Because serbatno follows record order within a stock item, a change in that
        ' order changes the keys.
        MyBase.SetTargetPrimaryKeys("batchno", "serialno", "indocref", "indocline", "outdocref", "outdocline", "serbatno")
        MyBase.ImportProperties = ImportProperties.AllowInsertEdit Or ImportProperties.AllowClear
        MyBase.PerformCataloguePriorityChecks = False

    End Sub

    Protected Overrides ReadOnly Property SourceAlreadySorted() As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        Return New WeldaVan.DataWindow.DataStore("d_accimp_exch_serialbatch", ExchequerImportItem.GetLibraryLocation, Me.AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Return New WeldaVan.DataWindow.DataStore("d_accimp_exch_serialbatch", ExchequerImportItem.GetLibraryLocation, Me.AppObject)
    End Function

    Public Overrides Function GetTitle() As String
        Return "Serial Batch"
    End Function

    Protected Overrides Function GetConnectionModule() As WeldaVan.Database.ConnectionModule
        Return WeldaVan.Database.ConnectionModule.Inventory
    End Function

    Protected Overrides Function LoadSourceFromExchequer() As Long

        Dim ls_error As String
        Dim ll_returncode As Integer
        Dim ll_row As Integer
        Dim ll_count As Integer
        ll_count = 0

        Dim lo_stock As Enterprise04.IStock5 = Nothing
        Dim ll_valuationmethod As Integer
        Dim lo_SerialBatch As Enterprise04.ISerialBatch3

        Try

            lo_stock = ExchequerToolkit.Stock
            lo_stock.Index = Enterprise04.TStockIndex.stIdxCode
            ll_returncode = lo_stock.GetFirst()
            lo_SerialBatch = Nothing
            ' An empty stock file shows a message and returns -1 before the source is reset. Any
            ' other error is thrown.
            If ll_returncode <> 0 Then
                ls_error = ExchequerToolkit.LastErrorString
                If LCase(ls_error).Contains("end of file reached") Then
                    OnMessage("No serial batch items currently available in the Exchequer data.")
                Else
                    Throw New System.ApplicationException(ls_error)
                End If
                Return -1
            End If

            Me.SourceReport.Reset()
            While ll_returncode = 0

                ' The stop request is checked once per stock item, not per serial/batch record.
                If Not Me.ScheduleItem Is Nothing AndAlso Me.ScheduleItem.StopRequested Then
                    Return 1
                End If

                ll_valuationmethod = CInt(lo_stock.stValuationMethod)
                ' Items with any other valuation method are passed over without reading
                ' serial/batch records.
                If ll_valuationmethod = Enterprise04.TStockValuationMethod.stSerialNo _
                Or ll_valuationmethod = Enterprise04.TStockValuationMethod.stBatchNo Then
                    ' Process serial/batch numbers for stock items that use them

                    lo_SerialBatch = lo_stock.stSerialBatch
                    lo_SerialBatch.Index = Enterprise04.TSerialBatchIndex.sbIdxNoLineNo
                    ll_returncode = lo_SerialBatch.GetFirst()
                    Dim ll_batchnoseq As Integer
                    ' The sequence restarts for each stock item. Positive-type records get 1, 2,
                    ' 3, and other records leave serbatno unset, so types 1, 0, 1 give 1, unset,
                    ' 2.
                    ll_batchnoseq = 0

                    ' The inner walk leaves a non-zero code in ll_returncode. The stock GetNext
                    ' below overwrites that code, so the end of the inner walk does not end the
                    ' outer walk.
                    While ll_returncode = 0

                        ll_row = Me.SourceReport.InsertRow()

                        If lo_SerialBatch.snType > 0 Then
                            ll_batchnoseq = ll_batchnoseq + 1
                            Me.SourceReport.SetItem(ll_row, "serbatno", ll_batchnoseq)
                        End If
                        Me.SourceReport.SetItem(ll_row, "batchno", Trim(lo_SerialBatch.snBatchNo))
                        Me.SourceReport.SetItem(ll_row, "batchqty", lo_SerialBatch.snBatchQuantity)
                        Me.SourceReport.SetItem(ll_row, "batchqtysold", lo_SerialBatch.snBatchQuantitySold)
                        Me.SourceReport.SetItem(ll_row, "serialno", Trim(lo_SerialBatch.snSerialNo))
                        Me.SourceReport.SetItem(ll_row, "indocref", Trim(lo_SerialBatch.snInDocRef))
                        Me.SourceReport.SetItem(ll_row, "indocline", lo_SerialBatch.snInDocLine)
                        Me.SourceReport.SetItem(ll_row, "type", lo_SerialBatch.snType)
                        Me.SourceReport.SetItem(ll_row, "bincode", lo_SerialBatch.snBinCode)
                        Me.SourceReport.SetItem(ll_row, "inorderref", Trim(lo_SerialBatch.snInOrderRef))
                        Me.SourceReport.SetItem(ll_row, "inorderline", lo_SerialBatch.snInOrderLine)
                        Me.SourceReport.SetItem(ll_row, "outdocref", Trim(lo_SerialBatch.snOutDocRef))
                        Me.SourceReport.SetItem(ll_row, "outdocline", lo_SerialBatch.snOutDocLine)
                        Me.SourceReport.SetItem(ll_row, "outorderref", Trim(lo_SerialBatch.snOutOrderRef))
                        Me.SourceReport.SetItem(ll_row, "outorderline", lo_SerialBatch.snOutOrderLine)
                        Me.SourceReport.SetItem(ll_row, "sold", Me.ConvertBooleanToInteger(lo_SerialBatch.snSold))

                        Dim ls_tempDate As String
                        ls_tempDate = lo_SerialBatch.snUseByDate
                        ' An empty or missing use-by date is stored as null. A value the toolkit
                        ' cannot format, or CDate cannot convert, is also stored as null.
                        If ls_tempDate Is Nothing Or ls_tempDate = "" Then
                            Me.SourceReport.SetItemNull(ll_row, "usebydate")
                        Else
                            Try
                                ls_tempDate = Me.ExchequerToolkit.Functions.entFormatDate(lo_SerialBatch.snUseByDate, "yyyy-mm-dd")
                                Me.SourceReport.SetItem(ll_row, "usebydate", CDate(ls_tempDate))
                            Catch ex As Exception
                                Me.SourceReport.SetItemNull(ll_row, "usebydate")
                            End Try
                        End If

                        ll_count += 1
                        MyBase.OnSourceRetrieved("Loading " & ll_count)
                        MyBase.OnSourceRowRetrieved(ll_count)

                        ll_returncode = lo_SerialBatch.GetNext()
                    End While

                    ' A collection is forced after the records of each serial- or batch-valued
                    ' item.
                    GC.Collect()
                End If

                ll_returncode = lo_stock.GetNext()
            End While

            MyBase.OnSourceEndRetrieved(ll_count)
            Me.SourceReport.ResetUpdateStatus()

        Finally
            ' Releases the stock object and the last serial/batch object fetched.
            If Not lo_stock Is Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lo_stock)
                lo_stock = Nothing
            End If
            If Not lo_SerialBatch Is Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lo_SerialBatch)
                lo_SerialBatch = Nothing
            End If
            GC.Collect()
        End Try

        Return 1

    End Function

    ''' <summary>
    ''' Returns a boxed 1 for True and 0 for False, which is the value written to the sold column.
    ''' </summary>
    Private Function ConvertBooleanToInteger(ByVal ab_value As Boolean) As Object
        If ab_value = True Then Return 1
        Return 0
    End Function

End Class
