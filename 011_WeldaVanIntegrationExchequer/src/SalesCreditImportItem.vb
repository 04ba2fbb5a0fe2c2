' Reads sales credit transactions from the Exchequer COM toolkit into a DataWindow source report,
' one row per importable transaction line, so the base import item can work on them.
' LoadSourceFromExchequer walks the transaction OurRef index from the start of the configured
' range. It converts each line's quantity, price and cost through a StockConverter, stores money
' values with their sign reversed and scaled to hundredths, and links each credit to a matching
' order where there is one. After a completed walk, FindOldestInvoiceNotImported saves a reference
' in _fromAutoRange. OnFinished then stores that reference as the next auto-range start, but only
' when the run was not stopped.
#Region " Imports "

Imports System.Runtime.InteropServices
Imports Enterprise04
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

#End Region

Public Class SalesCreditImportItem
    Inherits ExchequerImportItem

#Region " Constants "

    ''' <summary>
    ''' Section name for every logger line this item writes; it is also handed to the StockConverter
    ''' so its log lines fall in the same section.
    ''' </summary>
    Private Const LOG_SECTION As String = "salescreditimportitem"
    ''' <summary>
    ''' Key stem for the saved auto-range start; the trailing space matters because the document
    ''' prefix is appended directly, so a prefix of ABC gives the key "exchequer fromrange ABC".
    ''' </summary>
    Private Const SYSTEMOPTION_INVOICE_FROMRANGE As String = "exchequer fromrange "

#End Region

#Region " Private Member Variables "

    ''' <summary>
    ''' Next auto-range start found at the end of a completed load; it stays empty until
    ''' LoadSourceFromExchequer reaches its success path, and OnFinished ignores it while empty.
    ''' </summary>
    Private _fromAutoRange As String

#End Region

#Region " Constructor "

    Public Sub New(ByVal appObject As App)

        ' The base constructor must run first, because the properties set below belong to the base
        ' import item.
        MyBase.New(appObject)

        ' Flags are OR-combined, so this item counts as both an integration item and a financial
        ' import.
        Me.ImportProperties = Import.ImportProperties.IntegrationItem Or Import.ImportProperties.Financial
        Me.PerformCataloguePriorityChecks = False

    End Sub

#End Region

#Region " Protected Overridable Method Overrides "

    ''' <summary>
    ''' Tells the base item that the source is filled into a DataWindow DataStore rather than by
    ''' another retrieval method.
    ''' </summary>
    Protected Overrides ReadOnly Property SourceRetrievalMethod() As RetrievalMethod
        Get
            Return RetrievalMethod.DataWindow
        End Get
    End Property

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        ' Each call builds a fresh DataStore on the same object name and library, so callers never
        ' share a report instance.
        Return New WeldaVan.DataWindow.DataStore("d_accimp_exch_salescredit", ExchequerImportItem.GetLibraryLocation, Me.AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        ' The target uses the same layout as the source, but as a separate new instance.
        Return GetNewSourceReport()
    End Function

    Public Overrides Function GetTitle() As String
        Return "Credits"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As Integration.IntegrationItemSettings
        ' The settings object supplies the document prefix, document type, range type and range
        ' checks that the load and OnFinished rely on.
        Return New TransactionsImportItemSettings("SCR", TDocTypes.dtSCR, Me.AppObject)
    End Function

    Public Shadows Function GetIntegrationItemSettings() As TransactionsImportItemSettings
        ' Narrows the base settings to the transaction type; CType throws InvalidCastException if
        ' the base ever returns a settings object of another type.
        Return CType(MyBase.GetIntegrationItemSettings, TransactionsImportItemSettings)
    End Function

#End Region

    ' the method that will return the connectionmodule that can be used for this specific item (can be overridden in child classes)
    Protected Overrides Function GetConnectionModule() As WeldaVan.Database.ConnectionModule
        Return Database.ConnectionModule.ImportSalesInvoices
    End Function

    Protected Overrides Sub OnFinished(ByVal e As System.EventArgs)

        ' Base finishing work runs first; the range update below is skipped entirely when a stop
        ' was requested.
        MyBase.OnFinished(e)

        If Not Me.StopRequested Then
            ' Only auto-range settings move forward. A load that exited early, failed or found
            ' nothing leaves _fromAutoRange empty, so saved settings stay as they were.
            If _fromAutoRange <> "" AndAlso Me.GetIntegrationItemSettings.RangeType = RangeType.Auto Then
                ' The value is written to the per-company system option keyed by prefix and also
                ' copied into From and saved, so the next auto run's load starts from it.
                Me.AppObject.GetPsSystem.SetSystemOption(SYSTEMOPTION_INVOICE_FROMRANGE & Me.GetIntegrationItemSettings.DocumentPrefix, Me.OperatingCompany, _fromAutoRange)
                Me.GetIntegrationItemSettings.From = _fromAutoRange
                Me.GetIntegrationItemSettings.SaveSettings()
            End If
        End If

    End Sub

#Region " Private Methods "

    ''' <summary>
    ''' Picks a reference to resume from. It first takes the first transaction carrying this prefix
    ''' with run number 0, walking forward in run-number order. Failing that, it takes the highest
    ''' existing OurRef with this prefix. As a last resort it returns the prefix followed by six
    ''' zeros.
    ''' </summary>
    Protected Function FindOldestInvoiceNotImported() As String
        Dim tx As ITransaction6
        Dim lastOurRef As String
        Dim trimmedOurRef As String
        Dim lastIndex As Integer

        Dim invRef As String

        ' Starts as Nothing so the Finally block can tell whether a COM object was obtained before
        ' releasing it.
        tx = Nothing

        Try
            tx = CType(Me.ExchequerToolkit.Transaction, ITransaction6)

            ' On the run-number index, GetLessThanOrEqual with key (0, "S") positions on the last
            ' entry at or below that key, and GetNext then walks forward from there.
            tx.Index = TTransactionIndex.thIdxRunNo
            lastIndex = tx.GetLessThanOrEqual(tx.BuildRunNoIndex(0, "S"))
            ' The toolkit returns 0 for a successful read, so the walk ends at the first non-zero
            ' code, such as end of file.
            While lastIndex = 0
                trimmedOurRef = tx.thOurRef
                ' Both the three-character prefix and a run number of 0 must match; a run number
                ' of 0 is the opposite of the thRunNo > 0 test used when loading.
                If Left(trimmedOurRef, 3) = Me.GetIntegrationItemSettings.DocumentPrefix AndAlso tx.thRunNo = 0 Then
                    invRef = Trim(trimmedOurRef)
                    Return invRef
                End If

                lastIndex = tx.GetNext()
            End While
            ' Fallback: switch to the OurRef index to find the highest reference carrying this
            ' prefix.
            tx.Index = TTransactionIndex.thIdxOurRef

            ' Letters sort after digits, so prefix & "ZZZZZZ" lands on the last numbered reference
            ' of this prefix. If none exists it lands on an earlier prefix, which the Left check
            ' below rejects.
            lastIndex = tx.GetLessThanOrEqual(tx.BuildOurRefIndex(Me.GetIntegrationItemSettings.DocumentPrefix & "ZZZZZZ"))
            If lastIndex = 0 Then
                lastOurRef = tx.thOurRef

                If Left(lastOurRef, 3) = Me.GetIntegrationItemSettings.DocumentPrefix Then
                    invRef = Trim(lastOurRef)
                    Return invRef
                End If

            End If

            ' Same value the load uses as its start when RangeType is All.
            Return Me.GetIntegrationItemSettings.DocumentPrefix & "000000"

        Finally
            If Not tx Is Nothing Then
                ' Final release drops the runtime callable wrapper at once instead of waiting for
                ' finalisation; GC.Collect then runs even when a reference was returned.
                Marshal.FinalReleaseComObject(tx)
                tx = Nothing
            End If
            GC.Collect()
        End Try

    End Function

#End Region

#Region " Protected Method Overrides"

    ''' <summary>
    ''' Returns 1 on a completed or stopped walk and -1 when the first read finds no records; any
    ''' other toolkit error or conversion failure is thrown. Rows are built only for transactions
    ''' with a non-zero run number inside the range.
    ''' </summary>
    Protected Overrides Function LoadSourceFromExchequer() As Long

        ' DECLARATION STATEMENTS
        Dim li_stocknofound As Integer
        Dim li_linecount As Integer
        Dim ll_qty As Long
        Dim ll_prodcost As Long
        Dim ls_temptlstockcode As String
        Dim ls_tempdescr As String
        Dim li_Row As Integer
        Dim ls_ourref As String
        Dim ls_inv_orderno As String
        Dim ls_newDocumentRef As String
        Dim li_tempKitLine As Integer
        Dim li_tempKitCode As Integer
        Dim ll_selldecimals As Long
        Dim li_prodquantitydecimals As Integer
        Dim li_tempPrice As Integer
        Dim li_tempQty As Integer
        Dim ls_curr As String
        Dim SCR As ITransaction5
        Dim SCRLine As ITransactionLine3
        Dim li_factor As Integer
        Dim instTxInt As Integer
        Dim ld_linevalue As Double
        Dim ld_linevaluegross As Double
        Dim ld_basevalue As Double
        Dim ld_basevaluegross As Double
        Dim ls_inv_account As String
        Dim invMatch As Boolean
        Dim ssSymbol As String
        Dim lastOurRef As String

        ' end of declarations
        Dim recordCount As Integer = 0

        Dim qtyInEx As Double
        Dim invoicedQty As Decimal
        Dim prodcost As Long
        Dim costdec As Long = 0

        Dim costRateType As String = ""
        Dim sellRateType As String = ""
        Dim qtyType As String = ""
        Dim lineText As String = ""

        'flags
        Dim enableStockConverter As Boolean
        Dim pdNetValue As Decimal
        Dim warehouse As String

        SCR = Nothing
        SCRLine = Nothing
        ' Created outside the Try, but disposed in the Finally, so every exit path, including Exit
        ' Function and exceptions, releases it.
        Dim stockConverter As New StockConverter(Me.ExchequerToolkit, LOG_SECTION, AppObject)

        Try
            ' The licence flag gates only the expiry-date and contract columns further down.
            enableStockConverter = AppObject.GetPsSystem.IsModuleLicensed(MibelorModules.ProductConverter)
            ll_selldecimals = stockConverter.SellDecimals

            SCR = CType(Me.ExchequerToolkit.Transaction, ITransaction5)

            Dim defaultStartRange As String
            ' RangeType All starts from prefix & "000000", the lowest numbered reference; any
            ' other range type starts from the saved From value.
            If Me.GetIntegrationItemSettings.RangeType = RangeType.All Then
                defaultStartRange = Me.GetIntegrationItemSettings.DocumentPrefix & "000000"
            Else
                defaultStartRange = Me.GetIntegrationItemSettings.From
            End If
            SCR.Index = TTransactionIndex.thIdxOurRef
            ' GetGreaterThanOrEqual positions on the first reference at or after the start; 0
            ' means a record was found.
            li_stocknofound = SCR.GetGreaterThanOrEqual(SCR.BuildOurRefIndex(defaultStartRange))

            ' Detailed SetItem errors make a bad column name or value fail loudly, and Reset
            ' empties rows left from an earlier load.
            Me.SourceReport.ThrowDetailedSetItemError = True
            Me.SourceReport.Reset()

            If li_stocknofound = 0 Then
                ' The walk relies on the OurRef index keeping each document type together. It
                ' stops at the first read failure, the first other document type, or the first
                ' reference outside the range.
                Do While li_stocknofound = 0 And SCR.thDocType = Me.GetIntegrationItemSettings.DocumentType And Me.GetIntegrationItemSettings.IsValueInRange(SCR.thOurRef.Trim)
                    ' check to see if we should stop our importing
                    If Me.ScheduleItem IsNot Nothing AndAlso Me.ScheduleItem.StopRequested Then
                        ' A stop returns 1, like success, but skips setting _fromAutoRange, so
                        ' OnFinished has nothing to save.
                        LoadSourceFromExchequer = 1
                        Exit Function
                    End If

                    ' if we've got a document that we haven't seen before or needs re-importing then process it
                    If SCR.thRunNo > 0 AndAlso Me.GetIntegrationItemSettings.IsValueInRange(SCR.thOurRef.Trim) Then
                        AppObject.GetLogger.WriteLine("Transaction Ref: " & SCR.thOurRef, LOG_SECTION)
                        AppObject.GetLogger.WriteLine("Number of lines: " & SCR.thLines.thLineCount, LOG_SECTION)

                        ' Transaction lines are indexed from 1 up to and including thLineCount.
                        For li_linecount = 1 To SCR.thLines.thLineCount

                            SCRLine = CType(SCR.thLines.thLine(li_linecount), ITransactionLine3)

                            li_tempKitLine = SCRLine.tlBOMKitLink
                            li_tempPrice = SCRLine.tlNetValue
                            li_tempQty = SCRLine.tlQty

                            AppObject.GetLogger.WriteLine("li_tempKitLine: " & li_tempKitLine, LOG_SECTION)
                            AppObject.GetLogger.WriteLine("li_tempPrice: " & li_tempPrice, LOG_SECTION)
                            AppObject.GetLogger.WriteLine("li_tempQty: " & li_tempQty, LOG_SECTION)

                            'line text info still included
                            If Not CBool(SCRLine.tlPayment) AndAlso (li_tempKitLine = 0 Or li_tempPrice <> 0 Or li_tempQty <> 0) Then

                                li_tempKitCode = SCR.thLines.thLine(li_linecount).tlBOMKitLink

                                li_Row = SourceReport.InsertRow()

                                ' Quantity decimals come from the system setup and are stored per
                                ' row so quantity conversion and invoicedQty use the same
                                ' precision.
                                li_prodquantitydecimals = Me.ExchequerToolkit.SystemSetup.ssQtyDecimals

                                SourceReport.SetItem(li_Row, "glcode", SCR.thLines.thLine(li_linecount).tlGLCode)
                                SourceReport.SetItem(li_Row, "departmentcode", SCR.thLines.thLine(li_linecount).tlDepartment)

                                ls_ourref = SCR.thOurRef
                                SourceReport.SetItem(li_Row, "inv_document", ls_ourref)
                                SourceReport.SetItem(li_Row, "inv_line", SCR.thLines.thLine(li_linecount).tlLineNo)

                                ' Invoice number is the trimmed reference plus a hyphen, so
                                ' "ABC000123 " becomes "ABC000123-".
                                ls_newDocumentRef = Trim(SCR.thOurRef) & "-"
                                SourceReport.SetItem(li_Row, "invoiceno", ls_newDocumentRef)

                                ls_inv_orderno = SCR.thYourRef
                                SourceReport.SetItem(li_Row, "inv_orderno", ls_inv_orderno)

                                ' Stock Code/Product Ref                    
                                ls_tempdescr = SCR.thLines.thLine(li_linecount).tlStockCode

                                ls_temptlstockcode = Trim(ls_tempdescr)
                                SourceReport.SetItem(li_Row, "prodref", ls_temptlstockcode)

                                ls_tempdescr = SCR.thLines.thLine(li_linecount).tlDescr
                                SourceReport.SetItem(li_Row, "inv_productdesc", ls_tempdescr)

                                ' LOCATION/WAREHOUSE CODE
                                warehouse = SCR.thLines.thLine(li_linecount).tlLocation
                                If String.IsNullOrWhiteSpace(warehouse) Then
                                    warehouse = "*NOTSET*"   ' No location set on item so default to *NOTSET*
                                End If
                                SourceReport.SetItem(li_Row, "warehousecode", warehouse)

                                ' QTY
                                qtyInEx = SCR.thLines.thLine(li_linecount).tlQty
                                ' The converter fills ll_qty, qtyType, li_prodquantitydecimals and
                                ' li_factor by reference; the SetItem calls below and the
                                ' invoicedQty calculation read those outputs.
                                stockConverter.Qty_ExchToWeldaVan(ls_temptlstockcode, qtyInEx, ll_qty, qtyType, li_prodquantitydecimals, li_factor)
                                SourceReport.SetItem(li_Row, "inv_orderqty", ll_qty)
                                SourceReport.SetItem(li_Row, "qtytype", qtyType)
                                SourceReport.SetItem(li_Row, "qtydecimals", li_prodquantitydecimals)
                                SourceReport.SetItem(li_Row, "qtyfactor", li_factor)

                                ' Ordered, delivered and invoiced quantities all receive the same
                                ' converted value.
                                SourceReport.SetItem(li_Row, "qtydelivered", ll_qty)
                                SourceReport.SetItem(li_Row, "inv_invoiceqty", ll_qty)

                                ' keep a note of the qty so we can use it when calculating the costprice                    
                                Try
                                    ' With qtyType "D", the integer quantity is scaled down by its
                                    ' decimals, so 1500 with 3 decimals gives 1.5. Otherwise it is
                                    ' divided by the factor, so 12 with factor 4 gives 3. A zero
                                    ' factor makes the Double division infinite or NaN, which
                                    ' fails the conversion to Decimal and is rethrown with
                                    ' context.
                                    If qtyType = "D" Then
                                        invoicedQty = ll_qty * (0.1 ^ li_prodquantitydecimals)
                                    Else
                                        invoicedQty = ll_qty / li_factor
                                    End If
                                Catch ex As Exception
                                    Throw New InvalidCastException("Error converting quantity to decimal: " & ex.ToString & vbCrLf & _
                                                                    " qty=" & ll_qty & vbCrLf & _
                                                                    " qtydecimal=" & li_prodquantitydecimals & vbCrLf & _
                                                                    " qtytype=" & qtyType & vbCrLf & _
                                                                    " inv_document=" & SCR.thOurRef & vbCrLf & _
                                                                    " inv_line=" & SCR.thLines.thLine(li_linecount).tlLineNo, ex)
                                End Try

                                ' ll_prodcost - semi-decimalised price
                                Try
                                    pdNetValue = CType(SCR.thLines.thLine(li_linecount).tlNetValue, Decimal)
                                Catch ex As Exception
                                    Throw New InvalidCastException("Error converting tlNetValue to decimal: " & ex.ToString & vbCrLf & _
                                                        " tlNetValue=" & SCR.thLines.thLine(li_linecount).tlNetValue & vbCrLf & _
                                                        " inv_document=" & SCR.thOurRef & vbCrLf & _
                                                        " inv_line=" & SCR.thLines.thLine(li_linecount).tlLineNo, ex)
                                End Try
                                ' The price is converted as it stands in Exchequer and only
                                ' negated when written, so the credit shows as a negative price.
                                stockConverter.Price_ExchToWeldaVan(ls_temptlstockcode, pdNetValue, ll_prodcost, sellRateType)
                                SourceReport.SetItem(li_Row, "inv_price", ll_prodcost * (-1))        ' Apply a reversal
                                SourceReport.SetItem(li_Row, "selldecimals", ll_selldecimals)

                                Try
                                    ' The cost, unlike the price, is negated before conversion, so
                                    ' prodcost already carries the reversed sign.
                                    pdNetValue = -SCR.thLines.thLine(li_linecount).tlCost   ' Apply a reversal
                                Catch ex As Exception
                                    Throw New InvalidCastException("Error converting tlCost to decimal: " & ex.ToString & vbCrLf & _
                                                        " tlCost=" & SCR.thLines.thLine(li_linecount).tlCost & vbCrLf & _
                                                        " inv_document=" & SCR.thOurRef & vbCrLf & _
                                                        " inv_line=" & SCR.thLines.thLine(li_linecount).tlLineNo, ex)
                                End Try
                                stockConverter.Cost_ExchToWeldaVan(ls_temptlstockcode, pdNetValue, prodcost, costdec, costRateType)
                                SourceReport.SetItem(li_Row, "costprice", prodcost)
                                SourceReport.SetItem(li_Row, "costdecimals", costdec)

                                ' generate cost value
                                Try
                                    ' Cost value is held in hundredths. A cost of 12345 with 4
                                    ' cost decimals is 1.2345, and with an invoiced quantity of 2
                                    ' this gives 24690 * 10^-2 = 246.9.
                                    SourceReport.SetItem(li_Row, "costvalue", Convert.ToDouble(prodcost * invoicedQty) * (10 ^ (2 - costdec)))
                                Catch ex As Exception
                                    Throw New InvalidCastException("Error setting costvalue as decimal: " & ex.ToString & vbCrLf & _
                                                                " ll_prodcost=" & prodcost & vbCrLf & _
                                                                " ld_puredecimal=" & invoicedQty & vbCrLf & _
                                                                " ll_costdecimals=" & costdec & vbCrLf & _
                                                                " inv_document=" & SCR.thOurRef & vbCrLf & _
                                                                " inv_line=" & SCR.thLines.thLine(li_linecount).tlLineNo, ex)
                                End Try

                                ' Currency and base currency decimals are fixed at 2, matching the
                                ' ×100 rounding applied to every value below.
                                SourceReport.SetItem(li_Row, "currdecimals", 2)    ' CURRENCY DECIMALS
                                SourceReport.SetItem(li_Row, "basecurrdecimals", 2)    ' BASE CURRENCY DECIMALS

                                ' LINE AND BASE VALUE
                                ld_linevalue = SCR.thLines.thLine(li_linecount).entLineTotal(True, 0) * -1 ' Apply a reversal
                                SourceReport.SetItem(li_Row, "inv_linevalue", Math.Round(ld_linevalue * 100, 0, MidpointRounding.AwayFromZero))

                                'call calcvatamount to process byref variables in entLineTotal.
                                SCR.thLines.thLine(li_linecount).CalcVATAmount()
                                ' CalcVATAmount must run before tlVATAmount is read; gross is the
                                ' reversed net plus the reversed VAT.
                                ld_linevaluegross = ld_linevalue + (SCR.thLines.thLine(li_linecount).tlVATAmount * -1)
                                SourceReport.SetItem(li_Row, "valuegross", Math.Round(ld_linevaluegross * 100, 0, MidpointRounding.AwayFromZero))

                                'Use base value from Ex SDK and convert to MIBELOR
                                ld_basevalue = ExchequerToolkit.Functions.entConvertAmountWithRates _
                                            (ld_linevalue, True, SCR.thLines.thLine(li_linecount).tlCurrency, _
                                            SCR.thLines.thLine(li_linecount).tlCompanyRate, SCR.thLines.thLine(li_linecount).tlDailyRate)
                                SourceReport.SetItem(li_Row, "basevalue", Math.Round(ld_basevalue * 100, 0, MidpointRounding.AwayFromZero))

                                ld_basevaluegross = ExchequerToolkit.Functions.entConvertAmountWithRates _
                                            (ld_linevaluegross, True, SCR.thLines.thLine(li_linecount).tlCurrency, _
                                            SCR.thLines.thLine(li_linecount).tlCompanyRate, SCR.thLines.thLine(li_linecount).tlDailyRate)
                                SourceReport.SetItem(li_Row, "basevaluegross", Math.Round(ld_basevaluegross * 100, 0, MidpointRounding.AwayFromZero))

                                'TRANSACTION DATE
                                ls_ourref = ExchequerToolkit.Functions.entFormatDate(SCR.thTransDate, "yyyy-mm-dd")
                                SourceReport.SetItem(li_Row, "inv_invoicedate", CDate(ls_ourref))

                                'DUE DATE
                                If SCR.thLines.thLine(li_linecount).tlLineDate > "" Then
                                    ls_ourref = ExchequerToolkit.Functions.entFormatDate(SCR.thLines.thLine(li_linecount).tlLineDate, "yyyy-mm-dd")
                                Else
                                    ls_ourref = ExchequerToolkit.Functions.entFormatDate(ExchequerToolkit.Transaction.thDueDate, "yyyy-mm-dd")
                                End If
                                SourceReport.SetItem(li_Row, "inv_duedate", CDate(ls_ourref))

                                ' Expiry and contract columns are filled only when the product
                                ' converter module is licensed.
                                If enableStockConverter Then
                                    ' EXPIRY DATE
                                    Dim dateStr As String = SCR.thLines.thLine(li_linecount).tlUserField3
                                    ' A missing or unparseable user field 3 gives a null expiry
                                    ' date instead of an error.
                                    If dateStr Is Nothing Then
                                        SourceReport.SetItemNull(li_Row, "inv_expiredate")
                                    ElseIf IsDate(dateStr) Then
                                        SourceReport.SetItem(li_Row, "inv_expiredate", CDate(dateStr))
                                    Else
                                        SourceReport.SetItemNull(li_Row, "inv_expiredate")
                                    End If

                                    'CONTRACT
                                    ls_ourref = SCR.thLines.thLine(li_linecount).tlUserField4
                                    SourceReport.SetItem(li_Row, "inv_contract", ls_ourref)
                                End If

                                ' ACCOUNT LEVEL
                                ls_inv_account = SCR.thAcCode
                                ' get related SO for this credit
                                SCR.SavePosition()
                                Dim lastTxInt As Integer = SCR.Position
                                instTxInt = SCR.thMatching.GetFirst
                                invMatch = False
                                ' The first match that is an order type with an SOR reference
                                ' wins. Its account replaces the credit's account, and its long
                                ' your-ref becomes quoteref; if no match is found, quoteref is
                                ' left unset.
                                Do While instTxInt = 0 And invMatch = False
                                    If SCR.thMatching.maType = TMatchingSubType.maSOR And Left(SCR.thMatching.maPayRef, 3) = "SOR" Then
                                        SCR.GetEqual(SCR.BuildOurRefIndex(SCR.thMatching.maPayRef))
                                        ls_inv_account = SCR.thAcCode
                                        ls_ourref = SCR.thLongYourRef
                                        SourceReport.SetItem(li_Row, "quoteref", ls_ourref)
                                        invMatch = True
                                    Else
                                        instTxInt = SCR.thMatching.GetNext
                                    End If
                                Loop
                                ' Position and RestorePosition together return SCR to the credit,
                                ' so the following thAcCode and line reads apply to the credit
                                ' again.
                                SCR.Position = lastTxInt
                                SCR.RestorePosition()
                                SourceReport.SetItem(li_Row, "inv_account", ls_inv_account)

                                ' LEDGER LEVEL
                                ls_ourref = SCR.thAcCode
                                SourceReport.SetItem(li_Row, "inv_ledger", ls_ourref)

                                ' CURRENCY CODE
                                ls_ourref = ExchequerToolkit.SystemSetup.ssCurrency(SCR.thLines.thLine(li_linecount).tlCurrency).scSymbol
                                If Trim(ls_ourref) = "" OrElse Asc(ls_ourref) = 156 Then
                                    'use pound symbol if currency not specified - Asc 156 is probably pound symbol missing from database (web 3703)
                                    ssSymbol = "£"
                                    SourceReport.SetItem(li_Row, "currcode", ssSymbol)
                                Else
                                    SourceReport.SetItem(li_Row, "currcode", ls_ourref)
                                End If

                                ' Proforma and delivery references are always set to empty strings
                                ' for credits.
                                SourceReport.SetItem(li_Row, "custref", SCR.thLongYourRef)
                                SourceReport.SetItem(li_Row, "proformaref", "")
                                SourceReport.SetItem(li_Row, "deliveryref", "")

                                ' The delivery date is set only when the formatted line date
                                ' parses as a date; otherwise the column keeps its default.
                                ls_ourref = ExchequerToolkit.Functions.entFormatDate(SCR.thLines.thLine(li_linecount).tlLineDate, "yyyy-mm-dd")
                                If IsDate(ls_ourref) = True Then
                                    SourceReport.SetItem(li_Row, "deliverydate", CDate(ls_ourref))
                                End If

                                SourceReport.SetItem(li_Row, "analysis1", SCR.thLines.thLine(li_linecount).tlAnalysisCode)

                                'pick up the job code setting.
                                Dim jobCode As String = SCR.thLines.thLine(li_linecount).tlJobCode
                                ' A job code is written trimmed, and only when it is not blank.
                                If jobCode IsNot Nothing AndAlso Trim(jobCode) <> String.Empty Then
                                    SourceReport.SetItem(li_Row, "job_code", jobCode.Trim())
                                End If

                                ' Clearing lineText here lets the text lines that follow an
                                ' imported line start a new block instead of adding to the
                                ' previous one.
                                lineText = ""
                            Else

                                'save the line text but don't attach it to the parent component
                                If li_tempKitLine = 0 Or li_tempPrice <> 0 Or li_tempQty <> 0 Then
                                    lineText = SCR.thLines.thLine(li_linecount).tlDescr
                                Else
                                    lineText = lineText & vbCrLf & SCR.thLines.thLine(li_linecount).tlDescr
                                End If

                                li_tempKitCode = SCR.thLines.thLine(li_linecount).tlBOMKitLink

                                ' The text goes onto li_Row, which is the row most recently
                                ' inserted, not a row for this line.
                                SourceReport.SetItem(li_Row, "inv_extendeddesc", lineText)

                            End If

                        Next

                    End If

                    ' Collected once per transaction, to release COM wrappers for lines read
                    ' during the loop.
                    GC.Collect()

                    ' The counter and progress events count every transaction visited, including
                    ' those skipped for a zero run number.
                    recordCount += 1
                    OnSourceRetrieved("Loading " & recordCount)
                    OnSourceRowRetrieved(recordCount)

                    ' Remembering the last reference lets the loop detect the index going
                    ' backwards after GetNext.
                    lastOurRef = SCR.thOurRef
                    li_stocknofound = SCR.GetNext

                    ' A reference that sorts before the previous one after a successful read means
                    ' the index order is broken. The user is told, and the walk jumps to the first
                    ' reference after lastOurRef, so records are not revisited in an endless loop.
                    If (li_stocknofound = 0) AndAlso (SCR.thOurRef < lastOurRef) Then

                        Dim errStr As String = "There is an error in the Exchequer Index - contact your reseller about running a 'Special Function 1' routine to fix this problem." & vbCrLf & vbCrLf & _
                            "The import encountered the error after return code " & li_stocknofound & ". It will resume from the next record." & vbCrLf & _
                            "Last record in loop " & lastOurRef & vbCrLf & _
                            "Current record after error " & SCR.thOurRef & vbCrLf & _
                            "Current doctype after error " & SCR.thDocType

                        OnMessage(errStr)

                        ' Reset indexing and then move to the next record to avoid problems
                        SCR.Index = TTransactionIndex.thIdxOurRef
                        li_stocknofound = SCR.GetGreaterThan(SCR.BuildOurRefIndex(lastOurRef))
                    End If

                Loop

                ' Retrieval-end events fire, then ResetUpdateStatus marks the loaded rows as
                ' unchanged, before the next auto-range start is looked up.
                OnSourceEndRetrieved(recordCount)

                Me.SourceReport.ResetUpdateStatus()

                _fromAutoRange = FindOldestInvoiceNotImported()

                Return 1

            Else

                ' The toolkit's error text is lowercased so the end-of-file test is not case
                ' sensitive. End of file means no data and returns -1 with a message; any other
                ' error is thrown.
                ls_curr = LCase(ExchequerToolkit.LastErrorString)

                If ls_curr.Contains("end of file reached") Then
                    ' no records returned, but no error state
                    OnMessage("No " & Me.GetIntegrationItemSettings.DocumentPrefix & " transactions currently available in the Exchequer data.")
                Else
                    Throw New System.ApplicationException(ls_curr)
                End If

                Return -1
            End If

        Finally

            ' The Finally block runs on every exit, so the transaction and last line COM objects
            ' are always released, even when an exception escapes.
            If Not SCR Is Nothing Then
                Marshal.FinalReleaseComObject(SCR)
                SCR = Nothing
            End If
            If Not SCRLine Is Nothing Then
                Marshal.FinalReleaseComObject(SCRLine)
                SCRLine = Nothing
            End If
            If Not stockConverter Is Nothing Then
                stockConverter.Dispose()
                stockConverter = Nothing
            End If

            GC.Collect()
        End Try

    End Function

#End Region

End Class
