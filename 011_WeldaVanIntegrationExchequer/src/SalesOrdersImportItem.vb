' Loads Exchequer sales transactions and currency records into source data stores for import into
' WeldaVan. SalesOrdersImportItem walks the transaction file by run number in two passes. It turns
' each still-open line of a sales order, delivery note or invoice into a source row, and folds the
' text-only lines after it into that row's extended description. FCurrencyImportItem reads the
' currency table from the system setup, one row per currency that has both a description and a
' symbol, and marks removed currencies obsolete instead of deleting them. Both classes override
' LoadSourceFromExchequer, report progress through OnSourceRowRetrieved and OnSourceEndRetrieved,
' and return early when the schedule item asks to stop.
Imports System.Windows.Forms
Imports WeldaVan.DataWindow
Imports WeldaVan.Database
Imports WeldaVan.Import
Imports Enterprise04
Imports WeldaVan.Core

Imports System.IO
Imports System.Data.Common

''' <summary>
''' Provides import facilities for importing exchequer sales orders
''' </summary>
''' <remarks></remarks>
Public Class SalesOrdersImportItem
    Inherits ExchequerImportItem


    ''' <summary>
    ''' Section name handed to the StockConverter that LoadSourceFromExchequer creates.
    ''' </summary>
    Private Const LOG_SECTION As String = "salesordersimportitem"

    ''' <summary>
    ''' Existing target rows may be updated, and catalogue priority checks are switched off; the
    ''' base import item reads both settings.
    ''' </summary>
    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
        ImportProperties = WeldaVan.Import.ImportProperties.AllowUpdate
        PerformCataloguePriorityChecks = False
    End Sub

    Protected Overrides ReadOnly Property SourceRetrievalMethod() As RetrievalMethod
        Get
            Return RetrievalMethod.ChangeLogRequired
        End Get
    End Property

    Protected Overrides ReadOnly Property UpdateBlockSize() As Integer
        Get
            Return 1
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetRetrievalMethod() As RetrievalMethod
        Get
            Return RetrievalMethod.ChangeLogRequired
        End Get
    End Property

    ''' <summary>
    ''' Rows use the d_accimp_exch_salesorders layout from the Exchequer library location, so every
    ''' column that LoadSourceFromExchequer sets must exist in it.
    ''' </summary>
    Public Overrides Function GetNewSourceReport() As DataWindow.DataStore

        Return New DataStore("d_accimp_exch_salesorders", _
            ExchequerImportItem.GetLibraryLocation, AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
        ' The target is a separate, fresh data store with the same layout, so source and target
        ' rows line up column for column.
        Return Me.GetNewSourceReport
    End Function

    Public Overrides Function GetTitle() As String
        Return "Orders"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New ExchFromToImportItemSettings(Me.AppObject)
    End Function

    ''' <summary>
    ''' Shadows the base accessor so callers get the from/to settings, whose IsValueInRange filters
    ''' transactions by our reference. The cast holds only while the base keeps the object that
    ''' GetNewIntegrationItemSettings creates.
    ''' </summary>
    Public Shadows Function GetIntegrationItemSettings() As ExchFromToImportItemSettings
        Return CType(MyBase.GetIntegrationItemSettings(), ExchFromToImportItemSettings)
    End Function

    Protected Overrides Function GetConnectionModule() As ConnectionModule
        Return ConnectionModule.Sales
    End Function

    ''' <summary>
    ''' Returns the identifier followed by the digits after it in the description of line al_lineNo,
    ''' or an empty string when there is no match. When ab_checkexistingids is set, the result must
    ''' also appear in as_existingidnumbers.
    ''' </summary>
    Private Function GetIdFromLineDesc(ByVal ao_trans As Enterprise04.ITransaction5, _
    ByVal as_idident As String, _
    ByVal as_existingidnumbers As String, _
        ByVal ab_checkexistingids As Boolean, _
        ByVal al_lineNo As Integer) As Object
        '//Item identifier, such as SDN, DNOTE cannot be enforced, so we need to consider
        '//that with the reference there may be text before it at line level provided
        '//by the user.
        Dim ls_itemref As String
        Dim ls_iterelement As String
        Dim li_pos As Integer
        Dim ls_desc As String
        Dim ls_value As String

        '//Currently we don't allow non-line specific IDs to be imported - not for the
        '//given line anyway.
        If Len(ao_trans.thLines(al_lineNo).tlStockCode) = 0 Then
            '//First check to see if the ID exists within the document at all.
            ls_desc = ao_trans.thLines(al_lineNo).tlDescr

            '//Ensure its not null to prevent a NullReferenceException
            If ls_desc Is Nothing Then
                ls_desc = ""
            End If

            ' The description is upper-cased before the search, so the identifier only matches if
            ' the caller passes it in upper case. For example, "ref sdn00123" finds "SDN" at index
            ' 4.
            li_pos = ls_desc.ToUpper.IndexOf(as_idident)

            If li_pos >= 0 Then
                ls_iterelement = ""
                ls_itemref = ""
                '//Loop through the string after the identifier until we reach a
                '//non-numeric character.
                li_pos = li_pos + Len(as_idident) + 1
                ' IndexOf is zero-based and Mid$ is one-based, so adding the identifier length
                ' plus 1 lands on the first character after it. For "Ref SDN00123", 4 + 3 + 1
                ' gives position 8, the first "0". Digits are then gathered until a non-digit
                ' appears, or until Mid$ runs past the end and returns "", which is not numeric.
                Do
                    ls_iterelement = Mid$(ls_desc, li_pos, 1)
                    If IsNumeric(ls_iterelement) Then
                        ls_itemref = ls_itemref & ls_iterelement
                    End If
                    li_pos = li_pos + 1
                Loop While IsNumeric(ls_iterelement)

                ' The identifier is kept even when no digits follow, so "SDN-A" yields just "SDN".
                ls_itemref = as_idident & ls_itemref

                If ab_checkexistingids Then
                    ' The match ignores case and needs a comma after each entry.
                    ' "sdn00123,sdn00456," matches SDN00123, but a final entry without a trailing
                    ' comma never matches.
                    If as_existingidnumbers.ToLower.IndexOf( _
                        ls_itemref.ToLower & ",") >= 0 Then
                        ls_value = ls_itemref
                    Else
                        ls_value = ""
                    End If
                Else
                    ls_value = ls_itemref
                End If

            Else
                ls_value = ""
            End If
        Else
            ' Lines that carry a stock code never yield an identifier.
            ls_value = ""
        End If

        Return ls_value
    End Function


    ''' <summary>
    ''' Fills SourceReport with one row per open product line of in-range SOR, SDN and SIN
    ''' transactions. It returns 1 when the load completes or a stop is requested, and -1 when the
    ''' first pass finds no records at all.
    ''' </summary>
    Protected Overrides Function LoadSourceFromExchequer() As Long
        Dim li_newRow As Integer
        Dim li_line As Integer
        Dim rc As Integer
        Dim ls_value As String
        Dim symbol As String 'MAP Chr(156) in Exch creates an "£" in PS
        Dim ld_zero_currvalue As Double
        Dim ls_costcurr As String = ""
        Dim li_count As Integer
        Dim li_rowsretrieved As Integer = 0
        Dim ls_descr As String = ""
        Dim ls_prodcode As String = ""
        Dim sprod_lines As String = ""
        Dim ll_costdivisor As Long 'Decimal places in the cost value to import to
        Dim ll_zero_costprice As Long 'No of decimals to use for the sell price
        Dim ld_tempsource As Double 'Holder for the original source qty until exch values derived
        Dim lb_dateStopTran As Boolean = False 'Stop adding lines
        Dim ls_temp_descr As String = ""
        Dim ls_temp As String
        Dim ls_cost_factor As String = ""
        Dim ls_qty_type As String = ""
        Dim tabFact As Integer
        Dim ld_qtysold As Double
        Dim anetValue As Long
        Dim anetCost As Long
        Dim anetQty As Long
        Dim anetQtyDel As Long
        Dim anetQtyOS As Long

        Dim lo_trans As Enterprise04.ITransaction5 = Nothing
        Dim lo_transline As ITransactionLine3 = Nothing
        ' Supplies sell decimals and converts quantity, price and cost for each product code; it
        ' is disposed in the Finally block.
        Dim lo_stockConv As New StockConverter(MyBase.ExchequerToolkit, LOG_SECTION, MyBase.AppObject)
        Try

            ' The same toolkit transaction object is positioned, re-indexed and read throughout,
            ' then released in the Finally block.
            lo_trans = Me.ExchequerToolkit.Transaction

            SourceReport.Reset()

            'Run number index
            lo_trans.Index = 5
            ' Sell decimals are read once and written to every row as selldecimals.
            ll_zero_costprice = lo_stockConv.SellDecimals

            ' The licence is checked once; it decides whether expiry date and contract fields are
            ' filled.
            Dim lb_pscrm As Boolean = MyBase.AppObject.GetPsSystem().IsModuleLicensed(PscrmModules.Contracts)

            ' The first pass reads backwards through one run number and the second reads forwards
            ' through another, both on the run number index with the "S" prefix.
            For li_count = 0 To 1
                Dim li_location As Integer
                If li_count = 0 Then 'First pass
                    li_location = -40
                    ' Positions on the last record at or below run number -40, which GetPrevious
                    ' then walks back from.
                    rc = lo_trans.GetLessThanOrEqual(lo_trans.BuildRunNoIndex(li_location, "S"))

                Else 'Second pass
                    li_location = 0
                    ' Positions on the first record at or above run number 0, which GetNext then
                    ' walks forward from.
                    rc = lo_trans.GetGreaterThanOrEqual(lo_trans.BuildRunNoIndex(li_location, "S"))
                End If

                If rc = 0 Then
                    ' VB evaluates <> before Not, so the loop continues while the current record's
                    ' run number equals the pass's run number; the first record with a different
                    ' run number ends the pass.
                    Do While rc = 0 And Not lo_trans.thRunNo <> li_location

                        If ScheduleItem IsNot Nothing Then
                            ' A stop returns 1 without calling OnSourceEndRetrieved or
                            ' ResetUpdateStatus, and the rows loaded so far stay in SourceReport.
                            If ScheduleItem.StopRequested Then
                                LoadSourceFromExchequer = 1
                                Exit Function
                            End If
                        End If

                        '// Only insert lines for the transaction if it's a type of order
                        '// we are interested in.
                        If (lo_trans.thDocType = TDocTypes.dtSOR Or _
                            lo_trans.thDocType = TDocTypes.dtSDN Or _
                            lo_trans.thDocType = TDocTypes.dtSIN) _
                            And Me.GetIntegrationItemSettings.IsValueInRange(lo_trans.thOurRef.Trim) Then
                            ' Transaction lines are numbered from 1. Transactions of other types,
                            ' or outside the configured range, get no rows but are still counted
                            ' below.
                            For li_line = 1 To lo_trans.thLines.thLineCount

                                '//Follow the same methodology as used when importing sales invoices - for
                                '//line detail stock item must be specified - the identifier of
                                '//SDN is always used but we only import it if we can find a
                                '//reference to it in the first line.
                                Dim ls_itemid As String = CType(GetIdFromLineDesc(lo_trans, "SDN", "", False, 1), String)

                                lo_transline = DirectCast(lo_trans.thLines(li_line), Enterprise04.ITransactionLine3)
                                Dim lnBomKitLink As Long = lo_transline.tlBOMKitLink
                                Dim lnNetValue As Long = CLng(lo_transline.tlNetValue)
                                Dim lnDocQty As Long = CLng(lo_transline.tlQty)

                                ' A line becomes a row when it has no BOM kit link, or a positive
                                ' value or quantity; any other line goes down the text branch.
                                ' CLng rounds first, so a kit line with net value 0.4 and quantity
                                ' 0.3 counts as text.
                                If lnBomKitLink = 0 Or lnNetValue > 0 Or lnDocQty > 0 Then

                                    '...Calculate Qty O/S as Qty - Qty W/O - Qty Deld
                                    If lo_trans.thLines(li_line).tlQtyDel + lo_trans.thLines(li_line).tlQtyWOFF >= lo_trans.thLines(li_line).tlQty Then
                                        ' Fully covered lines get no row. For example, quantity 10
                                        ' with 6 delivered and 4 written off is skipped, and the
                                        ' flag also stops the text lines after it being attached
                                        ' elsewhere.
                                        lb_dateStopTran = True
                                    Else
                                        lb_dateStopTran = False

                                        Dim ll_bomkitlink As Long = lo_trans.thLines(li_line).tlBOMKitLink
                                        ' li_newRow keeps pointing at this row, so the text lines
                                        ' that follow can write its extended description.
                                        li_newRow = SourceReport.InsertRow()

                                        Dim qtydecimal As Integer
                                        qtydecimal = CType(Me.ExchequerToolkit.SystemSetup.ssQtyDecimals, Integer)

                                        Dim ls_ord_num As String = lo_trans.thOurRef

                                        SourceReport.SetItem(li_newRow, "inv_document", ls_ord_num)

                                        SourceReport.SetItem(li_newRow, "inv_line", lo_trans.thLines(li_line).tlLineNo)

                                        ' The references come from the our-ref prefix: an SOR is
                                        ' its own order reference, an SDN its own delivery
                                        ' reference, and an SIN gets neither here.
                                        Dim so_order_ref As String = ""
                                        Dim so_delivery_ref As String = ""
                                        Dim lr_matching As Enterprise04.IMatching
                                        ' Set the delivery/order references.
                                        ' Note: this isn't perfect - a SOR may be matched to an invoice
                                        ' only, not an SDN; in this case the link is lost.
                                        Select Case UCase(Left(ls_ord_num, 3))
                                            Case "SOR"
                                                so_order_ref = ls_ord_num
                                            Case "SDN"
                                                so_delivery_ref = ls_ord_num
                                        End Select

                                        ' Now check the matching lines for an SOR.
                                        If UCase(Left(ls_ord_num, 3)) <> "SOR" Then
                                            ' For SDN and SIN, the matching records of type 1 are
                                            ' scanned for a pay reference starting with SOR. If
                                            ' several are found, the last one wins.
                                            lr_matching = lo_trans.thMatching
                                            If lr_matching.GetFirst() = 0 Then
                                                Do
                                                    If lr_matching.maType = 1 Then
                                                        ls_temp_descr = CStr(lr_matching.maPayRef)
                                                        Select Case UCase(Left(ls_temp_descr, 3))
                                                            Case "SOR"
                                                                so_order_ref = ls_temp_descr
                                                        End Select
                                                    End If
                                                Loop While lr_matching.GetNext() = 0
                                            End If
                                        End If

                                        ' An invoice linked to an order takes its delivery
                                        ' reference from the first line's description, which may
                                        ' be empty or just "SDN".
                                        If UCase(Left(ls_ord_num, 3)) = "SIN" And so_order_ref <> "" Then
                                            so_delivery_ref = ls_itemid
                                        End If

                                        SourceReport.SetItem(li_newRow, "inv_orderno", so_order_ref)
                                        SourceReport.SetItem(li_newRow, "deliveryref", so_delivery_ref)

                                        ' The product reference is written only when the code is
                                        ' not blank, but the converter calls below still receive
                                        ' the blank code.
                                        ls_prodcode = Trim(lo_trans.thLines(li_line).tlStockCode)
                                        If Not String.IsNullOrWhiteSpace(ls_prodcode) Then
                                            SourceReport.SetItem(li_newRow, "prodref", ls_prodcode)
                                        End If

                                        ls_value = lo_trans.thLines(li_line).tlDescr

                                        SourceReport.SetItem(li_newRow, "inv_productdesc", ls_value)

                                        qtydecimal = CType(Me.ExchequerToolkit.SystemSetup.ssQtyDecimals, Integer)
                                        ' The quantity sold excludes write-offs before conversion;
                                        ' anetQty, ls_qty_type and tabFact come back through ByRef
                                        ' arguments.
                                        ld_tempsource = lo_trans.thLines(li_line).tlQty - lo_trans.thLines(li_line).tlQtyWOFF
                                        lo_stockConv.Qty_ExchToWeldaVan(ls_prodcode, CType(ld_tempsource, Decimal), anetQty, ls_qty_type, qtydecimal, tabFact)


                                        ' ld_qtysold turns anetQty back into a plain quantity. For
                                        ' type D it shifts by qtydecimal places, so 2500 with 2
                                        ' decimals gives 25; otherwise it divides by tabFact, so
                                        ' 24 with factor 12 gives 2.
                                        If ls_qty_type = "D" Then
                                            ld_qtysold = anetQty * (0.1 ^ qtydecimal)
                                        Else
                                            ld_qtysold = CDbl(anetQty) / CDbl(tabFact)
                                        End If

                                        ' The net value is converted into the integer anetValue,
                                        ' which is written as inv_price together with
                                        ' selldecimals.
                                        lo_stockConv.Price_ExchToWeldaVan(ls_prodcode, CType(lo_trans.thLines(li_line).tlNetValue, _
                                        Decimal), anetValue, ls_costcurr)
                                        SourceReport.SetItem(li_newRow, "inv_price", anetValue)

                                        SourceReport.SetItem(li_newRow, "selldecimals", CStr(ll_zero_costprice))

                                        ld_zero_currvalue = lo_trans.thLines(li_line).tlCost
                                        ' The converter returns the cost as an integer in anetCost
                                        ' and the number of decimals it carries in ll_costdivisor.
                                        lo_stockConv.Cost_ExchToWeldaVan(ls_prodcode, CType(ld_zero_currvalue, Decimal), anetCost, ll_costdivisor, ls_cost_factor)

                                        SourceReport.SetItem(li_newRow, "costprice", anetCost)
                                        SourceReport.SetItem(li_newRow, "costdecimals", CStr(ll_costdivisor))
                                        ' The cost value is rescaled to two decimals. For example,
                                        ' a cost of 12345 with 3 decimals (12.345) and a quantity
                                        ' of 2 gives 12345 × 2 × 10^-1 = 2469.
                                        SourceReport.SetItem(li_newRow, "costvalue", anetCost * ld_qtysold * 10 ^ (2 - ll_costdivisor))

                                        'Map warehouse
                                        ls_value = lo_trans.thLines(li_line).tlLocation
                                        ' A blank location becomes the placeholder *NOTSET*, so
                                        ' the warehouse code is never empty.
                                        If String.IsNullOrWhiteSpace(ls_value) Then
                                            ls_value = "*NOTSET*"
                                        End If
                                        SourceReport.SetItem(li_newRow, "warehousecode", ls_value)

                                        SourceReport.SetItem(li_newRow, "glcode", CStr(lo_trans.thLines(li_line).tlGLCode))
                                        SourceReport.SetItem(li_newRow, "departmentcode", lo_trans.thLines(li_line).tlDepartment)

                                        'Set the quantity delivered
                                        ld_tempsource = lo_trans.thLines(li_line).tlQtyDel
                                        ' The delivered quantity is converted with the same
                                        ' product code. The type, decimals and factor written next
                                        ' come from this call.
                                        lo_stockConv.Qty_ExchToWeldaVan(ls_prodcode, CType(ld_tempsource, Decimal), anetQtyDel, ls_qty_type, qtydecimal, tabFact)
                                        SourceReport.SetItem(li_newRow, "qtytype", ls_qty_type)
                                        SourceReport.SetItem(li_newRow, "qtydecimals", CStr(qtydecimal))
                                        SourceReport.SetItem(li_newRow, "qtyfactor", CStr(tabFact))

                                        'If processing a SOR, set the qtydelivered to 0
                                        If lo_trans.thDocType = TDocTypes.dtSOR Then
                                            ' For an order, delivered and invoiced quantities are
                                            ' 0, and the order quantity is what is still
                                            ' outstanding.
                                            SourceReport.SetItem(li_newRow, "qtydelivered", CStr(0))
                                            SourceReport.SetItem(li_newRow, "inv_invoiceqty", CStr(0))

                                            'Outstanding qty is the ordered qty less the qty delivered
                                            anetQtyOS = anetQty - anetQtyDel
                                            ' For example, ordered 10 with 2 written off gives
                                            ' anetQty 8, and with 3 delivered the outstanding
                                            ' quantity is 5 (in converted units).
                                            SourceReport.SetItem(li_newRow, "inv_orderqty", CStr(anetQtyOS))
                                        End If

                                        If lo_trans.thDocType = TDocTypes.dtSDN Then
                                            ' For a delivery note, the note's own quantity less
                                            ' write-offs counts as both delivered and ordered;
                                            ' tlQtyDel is not used here.
                                            SourceReport.SetItem(li_newRow, "qtydelivered", CStr(anetQty))
                                            SourceReport.SetItem(li_newRow, "inv_invoiceqty", CStr(0))
                                            SourceReport.SetItem(li_newRow, "inv_orderqty", CStr(anetQty))
                                            SourceReport.SetItem(li_newRow, "transactiontype", "D")
                                        End If

                                        If lo_trans.thDocType = TDocTypes.dtSIN Then
                                            ' An invoice reports the same net quantity as
                                            ' delivered, invoiced and ordered.
                                            SourceReport.SetItem(li_newRow, "qtydelivered", CStr(anetQty))
                                            SourceReport.SetItem(li_newRow, "inv_invoiceqty", CStr(anetQty))
                                            SourceReport.SetItem(li_newRow, "inv_orderqty", CStr(anetQty))
                                            SourceReport.SetItem(li_newRow, "transactiontype", "U")
                                        End If


                                        ' Both currency decimals are fixed at 2, which matches the
                                        ' × 100 scaling of every value below.
                                        SourceReport.SetItem(li_newRow, "currdecimals", CStr(2))
                                        SourceReport.SetItem(li_newRow, "basecurrdecimals", CStr(2))

                                        Dim ld_linevalue As Double
                                        Dim ld_vatvalue As Double

                                        '//Set the linevalue with reflection of any discount applied and convert
                                        '//into the base currency with the appropriate rate.
                                        ld_linevalue = lo_trans.thLines(li_line).entLineTotal(True, 0)
                                        ' CalcVATAmount runs before tlVATAmount is read, so the
                                        ' VAT matches the discounted line total.
                                        lo_trans.thLines(li_line).CalcVATAmount()
                                        ld_vatvalue = lo_trans.thLines(li_line).tlVATAmount

                                        If lo_trans.thDocType = TDocTypes.dtSOR Then
                                            ' An order's values are cut to the outstanding share.
                                            ' For example, a line total of 100 with anetQty 10 and
                                            ' 4 outstanding gives 40.
                                            ld_linevalue = (ld_linevalue / anetQty) * anetQtyOS
                                            ld_vatvalue = (ld_vatvalue / anetQty) * anetQtyOS
                                        End If

                                        ' Values are stored in hundredths, rounded half away from
                                        ' zero, so 12.345 becomes 1235.
                                        SourceReport.SetItem(li_newRow, "inv_linevalue", System.Math.Round(ld_linevalue * 100, 0, MidpointRounding.AwayFromZero))

                                        SourceReport.SetItem(li_newRow, "valuegross", System.Math.Round((ld_linevalue + ld_vatvalue) * 100, 0, MidpointRounding.AwayFromZero))

                                        ' The base values pass the line's currency, company rate
                                        ' and daily rate to the toolkit's
                                        ' entConvertAmountWithRates, then get the same hundredths
                                        ' rounding.
                                        SourceReport.SetItem(li_newRow, "basevalue", _
                                            System.Math.Round(Me.ExchequerToolkit.Functions.entConvertAmountWithRates(ld_linevalue, True, _
                                            lo_trans.thLines(li_line).tlCurrency, lo_trans.thLines(li_line).tlCompanyRate, _
                                            lo_trans.thLines(li_line).tlDailyRate) * 100, 0, MidpointRounding.AwayFromZero))
                                        SourceReport.SetItem(li_newRow, "basevaluegross", _
                                            System.Math.Round(Me.ExchequerToolkit.Functions.entConvertAmountWithRates((ld_linevalue + ld_vatvalue), True, _
                                            lo_trans.thLines(li_line).tlCurrency, lo_trans.thLines(li_line).tlCompanyRate, _
                                            lo_trans.thLines(li_line).tlDailyRate) * 100, 0, MidpointRounding.AwayFromZero))

                                        ' A non-empty line date is used as the due date; otherwise
                                        ' the transaction due date is used. Either way it is
                                        ' formatted as yyyy-mm-dd before CDate.
                                        If lo_trans.thLines(li_line).tlLineDate > "" Then
                                            ls_value = Me.ExchequerToolkit.Functions.entFormatDate(lo_trans.thLines(li_line).tlLineDate, "yyyy-mm-dd")
                                        Else
                                            ls_value = Me.ExchequerToolkit.Functions.entFormatDate(Me.ExchequerToolkit.Transaction.thDueDate, "yyyy-mm-dd")
                                        End If

                                        SourceReport.SetItem(li_newRow, "inv_duedate", CDate(ls_value))

                                        ls_value = Me.ExchequerToolkit.Functions.entFormatDate(Me.ExchequerToolkit.Transaction.thTransDate, "yyyy-mm-dd")
                                        SourceReport.SetItem(li_newRow, "orderdate", CDate(ls_value))

                                        'Import only when the contracts module is licensed
                                        If lb_pscrm = True Then

                                            '//Set the expiry date if one has been set against the line level.
                                            ls_value = lo_trans.thLines(li_line).tlUserField3

                                            ' User field 3 becomes the expiry date only when it
                                            ' parses as a date; blank or unparseable text leaves
                                            ' it null.
                                            If ls_value Is Nothing Or ls_value = "" Then
                                                SourceReport.SetItemNull(li_newRow, "inv_expiredate")
                                            ElseIf IsDate(ls_value) Then
                                                SourceReport.SetItem(li_newRow, "inv_expiredate", CDate(ls_value))
                                            Else
                                                SourceReport.SetItemNull(li_newRow, "inv_expiredate")
                                            End If

                                            '//Set the contract number from the user field of the line.
                                            ls_value = lo_trans.thLines(li_line).tlUserField4
                                            ' User field 4 is copied unchanged as the contract
                                            ' number.
                                            SourceReport.SetItem(li_newRow, "inv_contract", ls_value)

                                        End If

                                        'Map account
                                        ls_value = lo_trans.thAcCode
                                        SourceReport.SetItem(li_newRow, "inv_account", ls_value)

                                        'Map ledger - fixed to that of the invoice-to for the account
                                        ls_value = lo_trans.thAcCodeI.acInvoiceTo

                                        ' The ledger is the account's invoice-to code, or the
                                        ' account itself when that code is missing or blank.
                                        If ls_value Is Nothing OrElse Trim(ls_value) = "" Then
                                            'No invoice to - use the account itself
                                            ls_value = lo_trans.thAcCode
                                        End If

                                        SourceReport.SetItem(li_newRow, "inv_ledger", ls_value)

                                        SourceReport.SetItem(li_newRow, "invoiceno", "")

                                        'Map currency - Translate CHR156 to CHR163
                                        ls_value = Me.ExchequerToolkit.SystemSetup.ssCurrency(lo_trans.thLines(li_line).tlCurrency).scSymbol
                                        ' OrElse keeps Asc away from a blank symbol. A blank
                                        ' symbol, or one whose first character code is 156, is
                                        ' replaced by Chr(163), the same mapping the currency
                                        ' import uses.
                                        If Trim(ls_value) = "" OrElse Asc(ls_value) = 156 Then
                                            symbol = Chr(163)
                                            SourceReport.SetItem(li_newRow, "currcode", symbol)
                                        Else
                                            SourceReport.SetItem(li_newRow, "currcode", ls_value)
                                        End If

                                        ls_value = lo_trans.thYourRef
                                        SourceReport.SetItem(li_newRow, "custref", ls_value)

                                        ls_value = lo_trans.thLongYourRef
                                        SourceReport.SetItem(li_newRow, "quoteref", ls_value)

                                        SourceReport.SetItem(li_newRow, "proformaref", "")

                                        ' The analysis code and the four user fields are copied
                                        ' unchanged; user fields 3 and 4 also feed the contract
                                        ' columns above.
                                        SourceReport.SetItem(li_newRow, "analysis1", lo_trans.thLines(li_line).tlAnalysisCode)

                                        'Order Monitoring Job Code
                                        ls_value = lo_trans.thLines(li_line).tlJobCode
                                        ' The job code is trimmed and written only when it is not
                                        ' blank.
                                        If ls_value IsNot Nothing AndAlso Trim(ls_value) <> String.Empty Then SourceReport.SetItem(li_newRow, "job_code", ls_value.Trim)

                                        'User defined column - 1
                                        SourceReport.SetItem(li_newRow, "shuser1", lo_trans.thLines(li_line).tlUserField1)

                                        'User defined column - 2
                                        SourceReport.SetItem(li_newRow, "shuser2", lo_trans.thLines(li_line).tlUserField2)

                                        'User defined column - 3
                                        SourceReport.SetItem(li_newRow, "shuser3", lo_trans.thLines(li_line).tlUserField3)

                                        'User defined column - 4
                                        SourceReport.SetItem(li_newRow, "shuser4", lo_trans.thLines(li_line).tlUserField4)

                                        ' Clearing the accumulator means text lines only attach to
                                        ' the product row just inserted.
                                        sprod_lines = ""

                                    End If

                                Else
                                    'Free text lines are added to the extended description of the last imported line
                                    If lb_dateStopTran = False Then
                                        If lnBomKitLink = 0 Or lnNetValue > 0 Or lnDocQty > 0 Then
                                            sprod_lines = (lo_trans.thLines(li_line).tlDescr)
                                        Else
                                            ' Each text line is appended on a new line, giving a
                                            ' multi-line extended description.
                                            sprod_lines = (sprod_lines & vbCrLf & lo_trans.thLines(li_line).tlDescr)
                                        End If

                                        Dim ll_bomkitlink As Long = lo_trans.thLines(li_line).tlBOMKitLink
                                        ' The whole accumulated text overwrites inv_extendeddesc
                                        ' of the last inserted row each time.
                                        SourceReport.SetItem(li_newRow, "inv_extendeddesc", sprod_lines)

                                    End If
                                End If

                            Next
                        End If

                        ' A collection is forced after every transaction, in addition to the one
                        ' in the Finally block.
                        System.GC.Collect()

                        ' The counter counts transactions visited, not rows inserted, so skipped
                        ' and fully delivered transactions still advance the progress figure.
                        li_rowsretrieved = li_rowsretrieved + 1

                        OnSourceRetrieved("Loading " & li_rowsretrieved)

                        OnSourceRowRetrieved(li_rowsretrieved)

                        ' The current our reference is kept so the position can be re-found if the
                        ' next step lands on the wrong record.
                        ls_value = lo_trans.thOurRef

                        If li_count = 0 Then
                            rc = lo_trans.GetPrevious()
                        Else
                            rc = lo_trans.GetNext()
                        End If

                        ' In the backward pass, landing on a record that is not an order or
                        ' delivery note is reported as an index error.
                        If rc = 0 AndAlso (li_count = 0 And Not (lo_trans.thDocType = TDocTypes.dtSOR Or lo_trans.thDocType = TDocTypes.dtSDN)) Then
                            ls_temp = "There is an error in the Exchequer Index - contact your " & _
                                        "reseller about running a 'Special Function 1' routine to fix this " & _
                                        "problem." & vbCrLf & vbCrLf & _
                                        "The import encountered the error after return code " & _
                                         rc & ". It will resume from the next record." & vbCrLf & _
                                         "Last record in loop " & ls_value & vbCrLf & _
                                         "Current record after error " & lo_trans.thOurRef & vbCrLf & _
                                         "Current doctype after error " & lo_trans.thDocType
                            OnMessage(ls_temp)
                            ' Index 0 is used with BuildOurRefIndex to seek the record just before
                            ' the saved our reference, and then the run number index 5 is restored
                            ' before the loop test.
                            lo_trans.Index = 0
                            If li_count = 0 Then
                                rc = lo_trans.GetLessThan(lo_trans.BuildOurRefIndex(ls_value))
                            Else
                                rc = lo_trans.GetGreaterThan(lo_trans.BuildOurRefIndex(ls_value))
                            End If
                            lo_trans.Index = 5
                        End If
                    Loop
                Else
                    ls_descr = Me.ExchequerToolkit.LastErrorString
                    ' End of file on the first positioning means there is nothing to import: the
                    ' method returns -1 and the second pass never runs. On the second pass it is
                    ' simply the end of the data.
                    If ls_descr.Contains("end of file reached") Then
                        If li_count <> 0 Then
                            'this isn't an error condition
                        Else
                            OnMessage("No sales orders currently available in the Exchequer data.")
                            LoadSourceFromExchequer = -1
                            Exit Function
                        End If
                    Else
                        ' Any other toolkit error is raised with the toolkit's own error text.
                        Throw New ApplicationException(ls_descr)
                    End If
                End If
            Next

            OnSourceEndRetrieved(li_rowsretrieved)

            SourceReport.ResetUpdateStatus()

            ' Reached only after both passes finish.
            LoadSourceFromExchequer = 1
        Finally
            'Release the COM objects.
            If lo_trans IsNot Nothing Then
                ' The Finally block runs on every exit path, including the early returns and
                ' exceptions, so the COM objects and the converter are always released.
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lo_trans)
                lo_trans = Nothing
            End If

            If lo_transline IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lo_transline)
                lo_transline = Nothing
            End If

            If lo_stockConv IsNot Nothing Then
                lo_stockConv.Dispose()
                lo_stockConv = Nothing
            End If

            System.GC.Collect()
        End Try
    End Function
End Class
'// Import Item so that the user can choose to import currency exchange
'// rates from exchequer.

Public Class FCurrencyImportItem
    Inherits ExchequerImportItem

    ''' <summary>
    ''' Catalogue priority checks are turned off; import properties keep the base default.
    ''' </summary>
    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
        Me.PerformCataloguePriorityChecks = False
    End Sub

    Public Overrides Function GetNewSourceReport() As DataStore
        ' Source columns come without opco_code, because the Exchequer data carries no operating
        ' company.
        Return Me.GetSourceDataStoreFactory.GetSourceReport( _
            "fcurrency", Me.GetColumns(False))
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore

        Dim lo_report As DataStore

        lo_report = Me.GetTargetDataStoreFactory.GetTargetReport("fcurrency", Me.GetColumns(True))
        ' The target rows are limited to the current operating company, with single quotes doubled
        ' so a code such as AB'C becomes 'AB''C'.
        lo_report.AddSelectCriteria("opco_code = '" & Replace(Me.OperatingCompany, "'", "''") & "'")

        Return lo_report
    End Function

    ''' <summary>
    ''' Builds the column list in a fixed order: opco_code first when requested, then the eight core
    ''' columns. The target's updateable column list is consulted only for roundingmethod.
    ''' </summary>
    Private Function GetColumns(ByVal ab_includeOpco As Boolean) As List(Of String)

        Dim lt_cols As List(Of String)
        Dim lt_newcols As New List(Of String)

        lt_cols = CType(Me.GetTargetDataStoreFactory, Import.DataStoreFactory).GetUpdateableColumns("fcurrency", ab_includeOpco)

        If ab_includeOpco Then lt_newcols.Add("opco_code")

        lt_newcols.AddRange(New String() {"fcurrcode", "fcurrdesc", "fcurrdec", _
            "fcurrrate", "fcurrmult", "homecurrency", _
            "fcurrmask", "obsolete"})

        ' roundingmethod is added only when the target table has it.
        If lt_cols.Contains("roundingmethod") Then lt_newcols.Add("roundingmethod")
        Return lt_newcols
    End Function

    Public Overrides Function GetTitle() As String
        Return "Currency"
    End Function

    Protected Overrides Function GetConnectionModule() As ConnectionModule
        '//Currencies are at a general level so no matter which module
        '//license we have they are relevant.
        Return ConnectionModule.Finance
    End Function

    ''' <summary>
    ''' Returns the number of the last inserted row, which is 0 when nothing is imported, or 1 when
    ''' a stop is requested.
    ''' </summary>
    Protected Overrides Function LoadSourceFromExchequer() As Long

        Dim ll_new_row As Long
        Dim li_rowcount As Integer
        Dim ls_value As String
        Dim symbol As String 'MAP Chr(156) in Exch creates an "£" in PS
        Dim li_exch_version As Integer
        Dim ll_exch_record_count As Long

        li_exch_version = Me.ExchequerToolkit.SystemSetup.ssCurrencyVersion
        ll_exch_record_count = 0

        'Retrieve the number of currency records stored in Exchequer.
        If li_exch_version = 2 Then
            ' The setup's currency version sets how many currency slots are read: version 2 reads
            ' 89, version 1 reads 2, version 0 reads none, and any other value is rejected.
            ll_exch_record_count = 89
        ElseIf li_exch_version = 1 Then
            ll_exch_record_count = 2
        ElseIf li_exch_version = 0 Then
            ll_exch_record_count = 0
        Else
            Throw New ApplicationException("An invalid Exchequer currency version was detected")
        End If

        SourceReport.Reset()


        ' Currency slots are read from 1 to the count chosen above.
        For li_count As Integer = 1 To ll_exch_record_count

            '// Check if we need to stop the schedule.
            If Me.ScheduleItem IsNot Nothing Then
                '// If schedule item cancelled!
                If Me.ScheduleItem.StopRequested Then
                    LoadSourceFromExchequer = 1
                    Exit Function
                End If
            End If

            '//We don't want to import currencies with a blank description or symbol.
            If Me.ExchequerToolkit.SystemSetup.ssCurrency(li_count).scDesc <> "" And _
                Me.ExchequerToolkit.SystemSetup.ssCurrency(li_count).scSymbol <> "" Then

                ' Only slots with both a description and a symbol produce rows. li_rowcount counts
                ' those rows for the progress events.
                ll_new_row = SourceReport.InsertRow()
                li_rowcount = li_rowcount + 1

                ' A row number below 1 is treated as a failed insert and stops the load.
                If ll_new_row < 1 Then
                    Throw New ApplicationException("Error while inserting rows.")
                End If

                'Map currency - Translate CHR156 to CHR163
                ls_value = Me.ExchequerToolkit.SystemSetup.ssCurrency(li_count).scSymbol
                ' OrElse keeps Asc off a blank symbol. A blank symbol, or one starting with
                ' character code 156, is stored as the pound sign.
                If Trim(ls_value) = "" OrElse Asc(ls_value) = 156 Then
                    symbol = "£" 'To deal with encoding issues
                    SourceReport.SetItem(ll_new_row, "fcurrency_fcurrcode", symbol)
                Else
                    SourceReport.SetItem(ll_new_row, "fcurrency_fcurrcode", ls_value)
                End If

                ' The description is followed by fixed 2 decimals and by the daily rate stored
                ' times 10000, rounded half away from zero, so 1.23456 becomes 12346.
                ls_value = Me.ExchequerToolkit.SystemSetup.ssCurrency(li_count).scDesc
                SourceReport.SetItem(ll_new_row, "fcurrency_fcurrdesc", ls_value)

                'Set decs to default 2
                SourceReport.SetItem(ll_new_row, "fcurrency_fcurrdec", CStr(2))

                'Daily exchange rate
                SourceReport.SetItem(ll_new_row, "fcurrency_fcurrrate", System.Math.Round(Me.ExchequerToolkit.SystemSetup.ssCurrency(li_count).scDailyRate * 10000, 0, MidpointRounding.AwayFromZero))

                ' The tri-invert flag is stored as 1 or 0 in fcurrmult.
                If Me.ExchequerToolkit.SystemSetup.ssCurrency(li_count).scTriInvert Then
                    SourceReport.SetItem(ll_new_row, "fcurrency_fcurrmult", CStr(1))
                Else
                    SourceReport.SetItem(ll_new_row, "fcurrency_fcurrmult", CStr(0))
                End If

                ' The row that comes back as 1 becomes the home currency. If slot 1 is skipped for
                ' a blank description, the next kept slot takes that role.
                If ll_new_row = 1 Then
                    SourceReport.SetItem(ll_new_row, "fcurrency_homecurrency", CStr(1))
                Else
                    SourceReport.SetItem(ll_new_row, "fcurrency_homecurrency", CStr(0))
                End If

                'Set default mask.
                SourceReport.SetItem(ll_new_row, "fcurrency_fcurrmask", "#,###,##0.00")

                'Set default value for rounding method for tables with rounding method.
                SourceReport.SetItem(ll_new_row, "fcurrency_roundingmethod", "2")

                ' Progress is reported per inserted row, not per slot read.
                OnSourceRowRetrieved(li_rowcount)

            End If
        Next

        SourceReport.ResetUpdateStatus()
        OnSourceEndRetrieved(li_rowcount)
        LoadSourceFromExchequer = ll_new_row
    End Function

    ''' <summary>
    ''' Always returns False, so the base never deletes a currency row. When the base would allow
    ''' the delete and the row is not yet obsolete, the currency is flagged obsolete for this
    ''' operating company instead.
    ''' </summary>
    Protected Overrides Function CanDeleteRow(ByVal ai_targetRow As Integer) As Boolean

        '//Rather than deleting the currency, flag it as obsolete for the
        '//operating company.
        Dim ls_currcode As String
        Dim sql As String

        If MyBase.CanDeleteRow(ai_targetRow) Then

            ' A row already flagged with obsolete = "1" causes no further update.
            If Me.TargetReport.GetItem(ai_targetRow, "fcurrency_obsolete") = "0" Then

                ls_currcode = Me.TargetReport.GetItem(ai_targetRow, "fcurrency_fcurrcode")
                ' The code and the operating company are passed as parameters, not joined into the
                ' SQL text.
                sql = "update dba.fcurrency set obsolete = 1 where fcurrcode = ? and opco_code = ?"
                Me.GetTargetAppObject.GetConnectionFactory.GetConnectionManager.ExecuteNonQuery(sql, New Object() {ls_currcode, Me.OperatingCompany})
            End If
        End If

        Return False
    End Function
End Class
