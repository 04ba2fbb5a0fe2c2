' Loads purchase order, delivery and invoice lines (POR, PDN and PIN document types) from
' Exchequer into the source data store. It makes one row per stock line that is not yet fully
' delivered or written off, and joins the descriptions of that line's kit lines into the row's
' extended description. LoadSourceFromExchequer walks the transaction file by run number in two
' passes: backwards over run -50, then forwards over run 0. It keeps only our-references inside
' the From/To settings and uses a StockConverter to convert quantities and prices. The COM
' transaction object and the converter are both released in the Finally block, however the load
' ends.
Imports WeldaVan.Integration.Exchequer.Extensions
Imports Enterprise04

Public Class PurchaseOrdersImportItem
    Inherits ExchequerImportItem

    ''' <summary>
    ''' Log section name shared by every logger call and by the StockConverter created in
    ''' LoadSourceFromExchequer.
    ''' </summary>
    Private Const LOG_SECTION As String = "purchaseordersimportitem"

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
        ' The four import properties are combined as bit flags with Or, so all four are enabled at
        ' once.
        ImportProperties = Import.ImportProperties.Create Or Import.ImportProperties.Insert Or Import.ImportProperties.Update Or Import.ImportProperties.Delete
        PerformCataloguePriorityChecks = False
    End Sub

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        Return New WeldaVan.DataWindow.DataStore("d_accimp_exch_purchaseorder", GetLibraryLocation, AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        ' The target gets a fresh store of the same layout, built by GetNewSourceReport, rather
        ' than sharing the source instance.
        Return GetNewSourceReport()
    End Function

    Public Overrides Function GetTitle() As String
        Return "Purchase Orders"
    End Function

    Protected Overrides ReadOnly Property UpdateBlockSize As Integer
        Get
            Return 1
        End Get
    End Property

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New ExchFromToImportItemSettings(AppObject)
    End Function

    ''' <summary>
    ''' Casts the base settings to ExchFromToImportItemSettings for the IsValueInRange check below;
    ''' the CType throws if they are of another type.
    ''' </summary>
    Public Overloads Function GetIntegrationItemSettings() As ExchFromToImportItemSettings
        Return CType(MyBase.GetIntegrationItemSettings, ExchFromToImportItemSettings)
    End Function


    Protected Overrides Function GetConnectionModule() As Database.ConnectionModule
        Return Database.ConnectionModule.Transactions
    End Function

    Protected Overrides Function LoadSourceFromExchequer() As Long

        Dim Prefix1 As Double
        Dim ErrString As String
        Dim TempS As String
        Dim ProdRef As String
        Dim ExtDesc As String = ""
        Dim ThisRow As Integer = 0

        Dim BOMKitCode As Integer

        Dim LineTotal As Double
        Dim ExchQty As Double

        Dim FullyDeliv As Boolean = False
        Dim newRow As Integer

        Dim POProdQty As Integer, PODelQty As Integer, OFSQty As Integer, newQty As Integer

        Dim LineTax As Double, InvValue1 As Double
        Dim BaseValueGross As Double
        Dim Value1 As Double

        Dim QtyDecimals As Integer
        Dim PriceDecimals As Integer

        Dim newQtyType As String = ""
        Dim OurCurrSymbol As String = ""

        Dim newPrice As Integer, newQtyDiv As Integer

        ' Created before the Try, so the Finally block can dispose it even if the first toolkit
        ' call fails.
        Dim converter As StockConverter = New StockConverter(ExchequerToolkit, LOG_SECTION, AppObject)
        Dim poObj As Enterprise04.ITransaction5 = Nothing

        Try

            ' Sales decimal places from system setup, stored unchanged on every row as
            ' pricedecimals.
            PriceDecimals = ExchequerToolkit.SystemSetup.ssSalesDecimals

            poObj = CType(ExchequerToolkit.Transaction, Enterprise04.ITransaction5)

            SourceReport.Reset()

            poObj.Index = TTransactionIndex.thIdxRunNo

            Dim passNo As Integer

            ' Pass 0 seeks the last record at or below run -50 and steps back with GetPrevious.
            ' Pass 1 seeks the first record at or above run 0 and steps forward with GetNext. Each
            ' pass stops as soon as the run number differs from its own. Both seek keys combine
            ' the run number with "P".
            For passNo = 0 To 1

                Dim runNo As Integer

                If passNo = 0 Then
                    runNo = -50
                    ' ErrString first carries the toolkit return code, where 0 means a record was
                    ' found; the error branch later reuses it for the error text.
                    ErrString = poObj.GetLessThanOrEqual(poObj.BuildRunNoIndex(runNo, "P"))
                Else
                    runNo = 0
                    ErrString = poObj.GetGreaterThanOrEqual(poObj.BuildRunNoIndex(runNo, "P"))
                End If

                If ErrString = 0 Then
                    Do While ErrString = 0 And poObj.thRunNo = runNo
                        'do checks

                        If ScheduleItem IsNot Nothing AndAlso ScheduleItem.StopRequested Then
                            Return -1
                        End If

                        GetSourceAppObject.GetLogger.WriteLine("Transaction: " & poObj.thOurRef, LOG_SECTION)

                        ' Only POR, PDN and PIN transactions whose trimmed our-reference lies in
                        ' the From/To range produce rows; every other record visited is still
                        ' counted for progress.
                        If (poObj.thDocType = TDocTypes.dtPOR _
                                Or poObj.thDocType = TDocTypes.dtPDN _
                                Or poObj.thDocType = TDocTypes.dtPIN) _
                                And GetIntegrationItemSettings.IsValueInRange(poObj.thOurRef.Trim) Then

                            GetSourceAppObject.GetLogger.WriteLine("Transaction In Range: " & poObj.thOurRef, LOG_SECTION)

                            Dim lineCnt As Integer
                            ' Lines are indexed from 1 to thLineCount. A line with tlBOMKitLink 0
                            ' is a main line that may start a row. A non-zero link marks a kit
                            ' line whose description goes onto the row of the main line before it.
                            For lineCnt = 1 To poObj.thLines.thLineCount
                                GetSourceAppObject.GetLogger.WriteLine("Transaction Line for Product: " & poObj.thLines.thLine(lineCnt).tlStockCode, LOG_SECTION)

                                If poObj.thLines.thLine(lineCnt).tlBOMKitLink = 0 Then
                                    ' Delivered plus written off at or above the ordered quantity
                                    ' counts as fully delivered and gives no row, e.g. ordered 10,
                                    ' delivered 7, written off 3. FullyDeliv is kept for the kit
                                    ' lines that follow.
                                    If (poObj.thLines.thLine(lineCnt).tlQtyDel + poObj.thLines.thLine(lineCnt).tlQtyWOFF) >= poObj.thLines.thLine(lineCnt).tlQty Then
                                        FullyDeliv = True
                                    Else
                                        FullyDeliv = False
                                        ' Always 0 in this branch, so the first kit line after
                                        ' this row starts a fresh extended description.
                                        BOMKitCode = poObj.thLines.thLine(lineCnt).tlBOMKitLink
                                        newRow = SourceReport.InsertRow

                                        QtyDecimals = ExchequerToolkit.SystemSetup.ssQtyDecimals

                                        TempS = poObj.thOurRef
                                        SourceReport.SetItem(newRow, "inv_document", TempS)
                                        SourceReport.SetItem(newRow, "inv_line", CStr(poObj.thLines.thLine(lineCnt).tlLineNo))
                                        TempS = poObj.thOurRef
                                        SourceReport.SetItem(newRow, "inv_orderno", TempS)

                                        ProdRef = Trim(poObj.thLines.thLine(lineCnt).tlStockCode)
                                        SourceReport.SetItem(newRow, "prodref", ProdRef)
                                        'Our Description
                                        TempS = poObj.thLines.thLine(lineCnt).tlDescr
                                        SourceReport.SetItem(newRow, "inv_productdesc", TempS)

                                        ' The quantity still expected is ordered minus written
                                        ' off; e.g. ordered 10 with 2 written off gives 8.
                                        ExchQty = poObj.thLines.thLine(lineCnt).tlQty - poObj.thLines.thLine(lineCnt).tlQtyWOFF

                                        ' newQtyType, QtyDecimals and newQtyDiv are read after
                                        ' this call. The delivered-quantity conversion further
                                        ' down reuses the same variables, and its values are the
                                        ' ones stored in qtytype, qtydecimals and qtyfactor.
                                        converter.Qty_ExchToWeldaVan(ProdRef, ExchQty, newQty, newQtyType, QtyDecimals, newQtyDiv)

                                        POProdQty = newQty

                                        If newQtyType = "D" Then
                                            Prefix1 = 0.1 ^ QtyDecimals
                                        Else
                                            Prefix1 = POProdQty / newQtyDiv
                                        End If

                                        ' The line's net value is converted for this product into
                                        ' the Integer newPrice stored as inv_price.
                                        converter.Price_ExchToWeldaVan(ProdRef, poObj.thLines.thLine(lineCnt).tlNetValue, newPrice, OurCurrSymbol)

                                        SourceReport.SetItem(newRow, "inv_price", newPrice)

                                        SourceReport.SetItem(newRow, "pricedecimals", PriceDecimals)

                                        'Location - default to *NOTSET* if empty
                                        TempS = poObj.thLines.thLine(lineCnt).tlLocation
                                        If String.IsNullOrWhiteSpace(TempS) Then
                                            TempS = "*NOTSET*"
                                        End If
                                        SourceReport.SetItem(newRow, "warehousecode", TempS)

                                        ExchQty = poObj.thLines.thLine(lineCnt).tlQtyDel

                                        converter.Qty_ExchToWeldaVan(ProdRef, ExchQty, PODelQty, newQtyType, QtyDecimals, newQtyDiv)

                                        SourceReport.SetItem(newRow, "qtytype", newQtyType)
                                        SourceReport.SetItem(newRow, "qtydecimals", QtyDecimals)
                                        SourceReport.SetItem(newRow, "qtyfactor", newQtyDiv)

                                        ' POR rows carry the outstanding quantity: e.g. 8 expected
                                        ' less 3 delivered gives inv_orderqty 5, with nothing
                                        ' delivered or invoiced. PDN rows count the full quantity
                                        ' as delivered, with transactiontype "D". PIN rows count
                                        ' it as delivered and invoiced, with "U". POR rows get no
                                        ' transactiontype.
                                        If poObj.thDocType = TDocTypes.dtPOR Then
                                            SourceReport.SetItem(newRow, "qtydelivered", 0)
                                            SourceReport.SetItem(newRow, "inv_invoiceqty", 0)
                                            OFSQty = POProdQty - PODelQty
                                            SourceReport.SetItem(newRow, "inv_orderqty", OFSQty)
                                        End If
                                        If poObj.thDocType = TDocTypes.dtPDN Then
                                            SourceReport.SetItem(newRow, "qtydelivered", POProdQty)
                                            SourceReport.SetItem(newRow, "inv_invoiceqty", 0)
                                            SourceReport.SetItem(newRow, "inv_orderqty", POProdQty)
                                            SourceReport.SetItem(newRow, "transactiontype", "D")
                                        End If
                                        If poObj.thDocType = TDocTypes.dtPIN Then
                                            SourceReport.SetItem(newRow, "qtydelivered", POProdQty)
                                            SourceReport.SetItem(newRow, "inv_invoiceqty", POProdQty)
                                            SourceReport.SetItem(newRow, "inv_orderqty", POProdQty)
                                            SourceReport.SetItem(newRow, "transactiontype", "U")
                                        End If

                                        SourceReport.SetItem(newRow, "glcode", CInt(poObj.thLines.thLine(lineCnt).tlGLCode))
                                        SourceReport.SetItem(newRow, "departmentcode", poObj.thLines.thLine(lineCnt).tlDepartment)

                                        ' Both currency decimal columns are fixed at 2, matching
                                        ' the money columns below, which are stored in hundredths.
                                        SourceReport.SetItem(newRow, "currdecimals", 2)
                                        SourceReport.SetItem(newRow, "basecurrdecimals", 2)

                                        LineTotal = poObj.thLines.thLine(lineCnt).entLineTotal(False, 0)

                                        poObj.thLines.thLine(lineCnt).CalcVATAmount()
                                        LineTax = poObj.thLines.thLine(lineCnt).tlVATAmount

                                        ' For a POR, the total and VAT are scaled to the
                                        ' outstanding share: a line total of 80 over 8 units with
                                        ' 5 outstanding becomes 50.
                                        If poObj.thDocType = TDocTypes.dtPOR Then
                                            LineTotal = LineTotal / POProdQty * OFSQty
                                            LineTax = LineTax / POProdQty * OFSQty
                                        End If

                                        ' Money columns are stored as whole hundredths rounded
                                        ' away from zero, e.g. 12.125 becomes 1213.
                                        SourceReport.SetItem(newRow, "inv_linevalue", Math.Round((LineTotal * 100), 0, MidpointRounding.AwayFromZero))
                                        InvValue1 = LineTotal + LineTax
                                        SourceReport.SetItem(newRow, "valuegross", Math.Round((InvValue1 * 100), 0, MidpointRounding.AwayFromZero))

                                        ' Base values convert the net and gross amounts using the
                                        ' line's currency and its company and daily rates.
                                        Value1 = ExchequerToolkit.Functions.entConvertAmountWithRates(LineTotal, True, poObj.thLines.thLine(lineCnt).tlCurrency, poObj.thLines.thLine(lineCnt).tlCompanyRate, poObj.thLines.thLine(lineCnt).tlDailyRate)

                                        SourceReport.SetItem(newRow, "basevalue", Math.Round((Value1 * 100), 0, MidpointRounding.AwayFromZero))
                                        BaseValueGross = ExchequerToolkit.Functions.entConvertAmountWithRates(InvValue1, True, poObj.thLines.thLine(lineCnt).tlCurrency, poObj.thLines.thLine(lineCnt).tlCompanyRate, poObj.thLines.thLine(lineCnt).tlDailyRate)

                                        SourceReport.SetItem(newRow, "basevaluegross", Math.Round((BaseValueGross * 100), 0, MidpointRounding.AwayFromZero))

                                        ' A non-empty line date is used; otherwise the due date is
                                        ' read from ExchequerToolkit.Transaction.
                                        If poObj.thLines.thLine(lineCnt).tlLineDate > "" Then
                                            TempS = ExchequerToolkit.Functions.entFormatDate(poObj.thLines.thLine(lineCnt).tlLineDate, "yyyy-mm-dd")
                                        Else
                                            TempS = ExchequerToolkit.Functions.entFormatDate(ExchequerToolkit.Transaction.thDueDate, "yyyy-mm-dd")
                                        End If
                                        SourceReport.SetItem(newRow, "inv_duedate", CDate(TempS))

                                        'Account
                                        TempS = poObj.thAcCode
                                        SourceReport.SetItem(newRow, "inv_account", TempS)

                                        'InvoiceTo
                                        TempS = poObj.thAcCodeI.acInvoiceTo
                                        ' A blank invoice-to account falls back to the
                                        ' transaction's own account code.
                                        If Trim(TempS) = "" Or TempS Is Nothing Then TempS = poObj.thAcCode
                                        SourceReport.SetItem(newRow, "inv_ledger", TempS)

                                        'invoice number
                                        SourceReport.SetItem(newRow, "invoiceno", "")

                                        TempS = ExchequerToolkit.SystemSetup.ssCurrency(poObj.thLines.thLine(lineCnt).tlCurrency).scSymbol
                                        ' A blank symbol, or one whose first character code is
                                        ' 156, is replaced with ChrW(163); any other symbol is
                                        ' stored as given.
                                        If Trim(TempS) = "" OrElse Asc(TempS) = 156 Then
                                            OurCurrSymbol = ChrW(163)
                                            SourceReport.SetItem(newRow, "currcode", OurCurrSymbol)
                                        Else
                                            SourceReport.SetItem(newRow, "currcode", TempS)
                                        End If

                                        TempS = poObj.thLongYourRef
                                        SourceReport.SetItem(newRow, "quoteref", TempS)
                                        SourceReport.SetItem(newRow, "deliveryref", "")


                                        ' Every row gets a null deliverydate and a blank
                                        ' deliveryref.
                                        SourceReport.SetItemNull(newRow, "deliverydate")

                                        SourceReport.SetItem(newRow, "analysis1", poObj.thLines.thLine(lineCnt).tlAnalysisCode)

                                        TempS = poObj.thLines.thLine(lineCnt).tlJobCode
                                        ' job_code is set, trimmed, only when the line's job code
                                        ' has text; otherwise the column keeps whatever InsertRow
                                        ' gave it.
                                        If TempS IsNot Nothing AndAlso Trim(TempS) <> String.Empty Then
                                            SourceReport.SetItem(newRow, "job_code", TempS.Trim)
                                        End If

                                        SourceReport.SetItem(newRow, "phuser1", poObj.thLines.thLine(lineCnt).tlUserField1)
                                        SourceReport.SetItem(newRow, "phuser2", poObj.thLines.thLine(lineCnt).tlUserField2)
                                        SourceReport.SetItem(newRow, "phuser3", poObj.thLines.thLine(lineCnt).tlUserField3)
                                        SourceReport.SetItem(newRow, "phuser4", poObj.thLines.thLine(lineCnt).tlUserField4)
                                    End If
                                Else

                                    ' Load long description
                                    If Not FullyDeliv Then
                                        ' Kit lines under a main line skipped as fully delivered
                                        ' add nothing. Consecutive lines with the same kit link
                                        ' are joined with new lines: two link-5 lines "Frame" and
                                        ' "Bolts" give "Frame", then "Frame" newline "Bolts". A
                                        ' different link restarts the text. The result goes to the
                                        ' most recently inserted row.
                                        If BOMKitCode = poObj.thLines.thLine(lineCnt).tlBOMKitLink Then
                                            ExtDesc = ExtDesc & vbNewLine & poObj.thLines.thLine(lineCnt).tlDescr
                                        Else
                                            ExtDesc = poObj.thLines.thLine(lineCnt).tlDescr
                                        End If
                                        BOMKitCode = poObj.thLines.thLine(lineCnt).tlBOMKitLink
                                        SourceReport.SetItem(newRow, "inv_extendeddesc", ExtDesc)
                                    End If
                                End If
                            Next lineCnt
                        End If

                        'update screen counter to reassure user
                        GC.Collect()

                        ' ThisRow counts every record visited in both passes, not the rows
                        ' inserted, and drives both progress events.
                        ThisRow = ThisRow + 1

                        OnSourceRetrieved("Loading " & ThisRow)

                        OnSourceRowRetrieved(ThisRow)

                        Dim lastKey As String = poObj.thOurRef


                        If passNo = 0 Then
                            ErrString = poObj.GetPrevious
                        Else
                            ErrString = poObj.GetNext
                        End If

                        ' Only in pass 0, landing on a record that is not POR, PDN or PIN is
                        ' reported as an index error. The position is then moved, on the
                        ' our-reference index, to the record just before lastKey. The run-number
                        ' index is restored afterwards for the next loop test.
                        If ErrString = 0 AndAlso passNo = 0 And Not (poObj.thDocType = TDocTypes.dtPOR Or poObj.thDocType = TDocTypes.dtPDN Or poObj.thDocType = TDocTypes.dtPIN) Then
                            Dim message As String = "There is an error in the Exchequer Index - contact your reseller about running a 'Special Function 1' routine to fix this problem." & vbNewLine & vbNewLine &
                                "The import encountered the error after return code " & ErrString & ". It will resume from the next record." & vbNewLine &
                                "Last record in loop " & lastKey & vbNewLine &
                                "Current record after error " & poObj.thOurRef & vbNewLine & vbNewLine &
                                "Current doctype after error " & poObj.thDocType

                            OnMessage(message)

                            poObj.Index = TTransactionIndex.thIdxOurRef
                            If passNo = 0 Then
                                ErrString = poObj.GetLessThan(poObj.BuildOurRefIndex(lastKey))
                            Else
                                ErrString = poObj.GetGreaterThan(poObj.BuildOurRefIndex(lastKey))
                            End If
                            poObj.Index = TTransactionIndex.thIdxRunNo
                        End If

                    Loop
                Else
                    ' Reached when a pass's first seek fails. End-of-file text (any case) in pass
                    ' 0 just moves on to pass 1. In pass 1 it returns -1 after a message, skipping
                    ' OnSourceEndRetrieved and ResetUpdateStatus even if pass 0 loaded rows. Any
                    ' other text is thrown as an ApplicationException.
                    ErrString = ExchequerToolkit.LastErrorString
                    If LCase(ErrString).Contains("end of file reached") Then

                        If passNo = 0 Then Continue For

                        OnMessage("No orders currently available in the Exchequer data.")
                        Return -1
                    Else
                        Throw New ApplicationException(ErrString)
                    End If
                End If
            Next

            ' Runs only after both passes end normally, with the total number of records visited.
            OnSourceEndRetrieved(ThisRow)

            SourceReport.ResetUpdateStatus()

        Finally
            ' The COM release and the converter's disposal run whether the load returned, stopped
            ' or threw.
            If poObj IsNot Nothing Then
                Runtime.InteropServices.Marshal.FinalReleaseComObject(poObj)
                poObj = Nothing
            End If


            If converter IsNot Nothing Then
                converter.Dispose()
                converter = Nothing
            End If

            GC.Collect()
        End Try

        ' 1 is returned only when both passes complete; stop requests and end-of-file exits return
        ' -1 from inside the Try.
        Return 1
    End Function


End Class
