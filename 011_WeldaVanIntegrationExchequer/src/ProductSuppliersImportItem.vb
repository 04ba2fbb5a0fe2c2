' Builds the source rows for product-supplier links from Exchequer. It walks every stock record in
' code order, optionally limited to a From/To code range, and adds one row for each alternative
' stock code that carries a supplier account. Each row holds the supplier reference, description,
' reorder cost with its foreign currency, and reorder quantity. Each row also gets a "customsort"
' hash of product, supplier account and supplier reference, which is the target's primary key. The
' stock and currency converters share a single system-setup refresh taken at the start. The
' Finally block releases the COM objects and disposes the converters on every exit path.
Option Explicit On

Imports Enterprise04
Imports WeldaVan.Database
Imports WeldaVan.DataWindow

#Region "ProductSuppliersImportItem"

Public Class ProductSuppliersImportItem
    Inherits ExchequerImportItem

    Private Const LOG_SECTION As String = "productsupplierimportitem"

#Region "Constructor"

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.new(appObject)
        ' The target is keyed on "customsort", which LoadSourceFromExchequer fills with a hash
        ' built from prodref, supaccount and supref; no source key is set here.
        SetTargetPrimaryKeys("customsort")
    End Sub

#End Region

#Region "Overrides"

#Region "Overrides Properties"

    Protected Overrides ReadOnly Property SourceAlreadySorted() As Boolean
        Get
            ' Source rows are appended in stock-code walk order, not in customsort order.
            Return False
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region "Overrides Methods"

    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_accimp_exch_proditemsupplier", GetLibraryLocation(), MyBase.AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        Dim ldw_report = New DataStore("d_accimp_exch_proditemsupplier", GetLibraryLocation(), MyBase.AppObject)
        ' An empty supfcurrcode is treated as null, which matches the source side, where a missing
        ' foreign currency is stored with SetItemNull rather than as an empty string.
        ldw_report.GetControlObject(Of DWColumnEdit)("supfcurrcode").NilIsNull = True
        Return ldw_report
    End Function

    Public Overrides Function GetTitle() As String
        Return "Product Suppliers"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New ExchFromToImportItemSettings(MyBase.AppObject)
    End Function

    ''' <summary>
    ''' This hides the base accessor with a narrower return type; the CType fails unless the
    ''' settings object really is a FromToImportItemSettings.
    ''' </summary>
    Public Shadows Function GetIntegrationItemSettings() As WeldaVan.Import.FromToImportItemSettings
        Return CType(MyBase.GetIntegrationItemSettings(), WeldaVan.Import.FromToImportItemSettings)
    End Function

    Protected Overrides Function GetConnectionModule() As WeldaVan.Database.ConnectionModule
        Return ConnectionModule.FirebirdADO
    End Function

    Protected Overrides Function LoadSourceFromExchequer() As Long
        Dim ll_retval As Long
        Dim ll_rtn As Long
        Dim ll_row_stalt As Integer = 0
        Dim i As Integer
        Dim lo_stock As IStock5 = Nothing
        Dim lo_altStockCode As IAltStockCode2 = Nothing
        Dim lo_stockConverter As New StockConverter(ExchequerToolkit, LOG_SECTION, MyBase.AppObject)
        Dim lo_currencyConverter As New CurrencyConverter(ExchequerToolkit, Me, LOG_SECTION)

        Try
            ' The system setup is refreshed once here, and auto-refresh is then switched off on
            ' both converters, so every conversion in the loop uses this one snapshot.
            DirectCast(ExchequerToolkit, Enterprise04.IToolkit3).SystemSetup.Refresh()
            lo_stockConverter.AutoRefreshSystemSetup = False
            lo_currencyConverter.AutoRefreshSystemSetup = False
            ' Only the cost decimals are used below; the quantity and sales decimals are read but
            ' never applied.
            Dim liQtyDecimals As Short = DirectCast(ExchequerToolkit, Enterprise04.IToolkit3).SystemSetup.ssQtyDecimals
            Dim liSalesDecimals As Short = DirectCast(ExchequerToolkit, Enterprise04.IToolkit3).SystemSetup.ssSalesDecimals
            Dim liCostDecimals As Short = DirectCast(ExchequerToolkit, Enterprise04.IToolkit3).SystemSetup.ssCostDecimals

            lo_stock = DirectCast(ExchequerToolkit, Enterprise04.IToolkit3).Stock
            ' Indexing by code makes GetFirst/GetNext return records in stCode order, the same
            ' field that the range test compares.
            lo_stock.Index = TStockIndex.stIdxCode
            ll_rtn = lo_stock.GetFirst()
            MyBase.SourceReport.Reset()
            Dim lsProdRef As String
            Dim ls_hash As String
            Dim ldec_supcostexch As Double
            Dim li_supcostcurrexch As Integer
            Dim ls_supcostcurr As String
            Dim ldec_cost As Long
            Dim ls_currency_out As String
            Dim ll_rowgc As Integer

            If ll_rtn = 0 Then
                Do While ll_rtn = 0
                    ' A stop request returns 1 at once. Rows inserted so far stay in SourceReport,
                    ' ResetUpdateStatus is skipped, and the Finally block still releases
                    ' everything.
                    If (ScheduleItem IsNot Nothing) AndAlso ScheduleItem.StopRequested Then
                        ll_retval = 1
                        Return ll_retval
                    End If

                    ' When the range type is not Range, every record qualifies. Otherwise stCode
                    ' must lie between From and To inclusive by string comparison. The walk does
                    ' not stop after To; records beyond it are visited and ignored.
                    If (GetIntegrationItemSettings().RangeType <> WeldaVan.Import.RangeType.Range OrElse (lo_stock.stCode >= GetIntegrationItemSettings().From And lo_stock.stCode <= GetIntegrationItemSettings().To)) Then

                        If lo_stock.stType <> TStockType.stTypeGroup Then
                            lsProdRef = Strings.Trim(lo_stock.stCode)
                            AppObject.GetLogger.WriteLine("Processing Product: " & lsProdRef, LOG_SECTION)
                            ' A code that is blank after trimming produces no rows.
                            If Not String.IsNullOrWhiteSpace(lsProdRef) Then
                                lo_altStockCode = DirectCast(lo_stock.stAltStockCode, IAltStockCode2)
                                ' ll_rtn is reused for the alternative-code walk and is nonzero
                                ' when that walk ends; this is harmless because it is overwritten
                                ' by the stock GetNext before the outer loop test.
                                ll_rtn = lo_altStockCode.GetFirst()
                                Do While ll_rtn = 0
                                    ' Alternative codes without a supplier account are not
                                    ' supplier links and are skipped.
                                    If Not String.IsNullOrWhiteSpace(lo_altStockCode.ascAcCode) Then
                                        AppObject.GetLogger.WriteLine("Processing Product alternative : " & lo_altStockCode.ascAltCode & " from supplier " & lo_altStockCode.ascAcCode, LOG_SECTION)
                                        ll_row_stalt = MyBase.SourceReport.InsertRow()
                                        If ll_row_stalt < 1 Then Throw New System.ApplicationException("Error while inserting rows.")

                                        MyBase.SourceReport.SetItem(ll_row_stalt, "prodref", lsProdRef)
                                        ' The null-conditional Trim keeps Nothing as Nothing
                                        ' instead of throwing when the toolkit returns no string.
                                        MyBase.SourceReport.SetItem(ll_row_stalt, "supaccount", lo_altStockCode.ascAcCode?.Trim())
                                        MyBase.SourceReport.SetItem(ll_row_stalt, "supref", lo_altStockCode.ascAltCode?.Trim())
                                        MyBase.SourceReport.SetItem(ll_row_stalt, "supdesc", lo_altStockCode.ascAltDesc?.Trim())
                                        ' Without the reorder-price flag the row gets cost 0, cost
                                        ' decimals 0 and a null currency.
                                        If lo_altstockcode.ascUseReorderPrice Then
                                            ldec_supcostexch = lo_altstockcode.ascReorderPrice
                                            li_supcostcurrexch = lo_altstockcode.ascReorderCurrency
                                            ' Currency numbers 0 and 1 give no currency code, so
                                            ' the column is set to null; for example, 3 is looked
                                            ' up through the converter, and a blank result from
                                            ' that lookup also ends as null.
                                            If li_supcostcurrexch <= 1 Then
                                                ls_supcostcurr = ""
                                            Else
                                                ' lookup currency
                                                ls_supcostcurr = lo_currencyConverter.Exch_currencyNo_to_ps_currencyCode(li_supcostcurrexch)
                                            End If
                                            If String.IsNullOrWhiteSpace(ls_supcostcurr) Then
                                                MyBase.SourceReport.SetItemNull(ll_row_stalt, "supfcurrcode")
                                            Else
                                                MyBase.SourceReport.SetItem(ll_row_stalt, "supfcurrcode", ls_supcostcurr)
                                            End If

                                            ' ls_currency_out is cleared before each call so that
                                            ' no value carries over from the previous alternative
                                            ' code.
                                            ls_currency_out = ""
                                            lo_stockConverter.Cost_ExchToWeldaVan(lsProdRef, CDec(ldec_supcostexch), ldec_cost, liCostDecimals, ls_currency_out)
                                            MyBase.SourceReport.SetItem(ll_row_stalt, "supcost", CStr(ldec_cost))
                                            MyBase.SourceReport.SetItem(ll_row_stalt, "costdecimals", CStr(liCostDecimals))
                                        Else
                                            MyBase.SourceReport.SetItemNull(ll_row_stalt, "supfcurrcode")
                                            MyBase.SourceReport.SetItem(ll_row_stalt, "supcost", CStr(0))
                                            MyBase.SourceReport.SetItem(ll_row_stalt, "costdecimals", CStr(0))
                                        End If
                                        If lo_altstockcode.ascUseReorderQty Then
                                            MyBase.SourceReport.SetItem(ll_row_stalt, "supecqty", CStr(lo_altstockcode.ascReorderQty))
                                        Else
                                            MyBase.SourceReport.SetItem(ll_row_stalt, "supecqty", CStr(0))
                                        End If


                                        ' Each key part is upper-cased and hashed, the hashes are
                                        ' joined, and the joined string is hashed again, so "abc"
                                        ' and "ABC" give the same customsort; the parts are read
                                        ' back from the row, so they are the trimmed values.
                                        ls_hash = HashString(UCase(MyBase.SourceReport.GetItem(ll_row_stalt, "prodref")))
                                        ls_hash = ls_hash & HashString(UCase(MyBase.SourceReport.GetItem(ll_row_stalt, "supaccount")))
                                        ls_hash = ls_hash & HashString(UCase(MyBase.SourceReport.GetItem(ll_row_stalt, "supref")))
                                        MyBase.SourceReport.SetItem(ll_row_stalt, "customsort", HashString(UCase(ls_hash)))

                                    End If
                                    ll_rtn = lo_altStockCode.GetNext()
                                Loop

                            End If
                        End If
                    End If

                    ' DivRem puts i mod 2000 into ll_rowgc, so a collection is forced at i = 0,
                    ' 2000, 4000 and so on; i counts stock records visited, including skipped
                    ' ones, not rows inserted.
                    Math.DivRem(i, 2000, ll_rowgc)
                    If ll_rowgc = 0 Then GC.Collect()
                    i += 1
                    ' Because i is incremented first, the first stock record reports "Loading 1".
                    OnSourceRetrieved("Loading " & i)
                    ll_rtn = lo_stock.GetNext()
                Loop
                MyBase.SourceReport.ResetUpdateStatus()

                ' Returns the row number from the last InsertRow call, or 0 when no supplier row
                ' was inserted at all.
                ll_retval = ll_row_stalt

            Else

                Dim ls_error As String = DirectCast(ExchequerToolkit, Enterprise04.IToolkit3).LastErrorString
                ' An "end of file reached" error from the first GetFirst, matched
                ' case-insensitively, means there is no stock: it gives a message and -1. Any
                ' other error text is thrown.
                If LCase(ls_error).Contains("end of file reached") Then
                    Me.OnMessage("No product suppliers currently setup in the Exchequer data.")
                Else
                    Throw New System.ApplicationException(ls_error)
                End If
                ll_retval = -1

            End If
        Finally
            ' lo_altstockcode refers only to the last alternative-code object obtained, so only
            ' that one is released here.
            If lo_stock IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lo_stock)
                lo_stock = Nothing
            End If
            If lo_altstockcode IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lo_altstockcode)
                lo_altstockcode = Nothing
            End If
            If lo_stockConverter IsNot Nothing Then
                lo_stockConverter.Dispose()
                lo_stockConverter = Nothing
            End If
            If lo_currencyConverter IsNot Nothing Then
                lo_currencyConverter.Dispose()
                lo_currencyConverter = Nothing
            End If
            GC.Collect()
        End Try
        Return ll_retval
    End Function

#End Region

#End Region

End Class

#End Region
