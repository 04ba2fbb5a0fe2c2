''' <summary>
''' Reads Exchequer purchase credit transactions into a report datastore, one row per stock line.
''' The constructor and the settings override supply the "PCR" prefix and document type.
''' LoadSourceFromExchequer uses these to seek the transaction index and to decide when to stop. For
''' each transaction it writes line quantities, prices, negated values in hundredths, dates,
''' currency and the supplier found through payment matching. BOM component lines are folded into
''' the extended description of the stock row before them. JournalCreditImportItem only changes the
''' title and the settings it hands to its SalesCreditImportItem base.
''' </summary>
Public Class PurchaseCreditImportItem
    Inherits WeldaVan.Integration.Exchequer.ExchequerImportItem

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
        ' The import properties are bit flags combined with Or, so this item reports update,
        ' filter and new-datasource support together.
        Me.ImportProperties = Import.ImportProperties.SupportsUpdate Or Import.ImportProperties.SupportsFilters Or Import.ImportProperties.NewDatasources
        PerformCataloguePriorityChecks = False
    End Sub

    ''' <summary>
    ''' Passed to StockConverter so that its log entries are grouped under this section.
    ''' </summary>
    Const LOG_SECTION As String = "purchasecreditimportitem"

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore

        ' Each call builds a fresh datastore from the same definition, so the source and target
        ' reports never share an instance.
        Return New DataWindow.DataStore("d_accimp_exch_purchasecredit", ExchequerImportItem.GetLibraryLocation, Me.AppObject)

    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore

        ' The target uses the same layout as the source, but it is a separate object created by a
        ' second call.
        Return Me.GetNewSourceReport()

    End Function

    Public Overrides Function GetTitle() As String

        Return "Purchase Credits"

    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        ' "PCR" is the prefix that LoadSourceFromExchequer seeks from and compares the From value
        ' with, and dtPCR is the document type that ends its read loop.
        Return New TransactionsImportItemSettings("PCR", Enterprise04.TDocTypes.dtPCR, Me.AppObject)
    End Function

    Public Overloads Function GetIntegrationItemSettings() As TransactionsImportItemSettings
        ' The cast succeeds only while GetNewIntegrationItemSettings returns a
        ' TransactionsImportItemSettings; any other settings type makes this throw
        ' InvalidCastException.
        Return CType(MyBase.GetIntegrationItemSettings, TransactionsImportItemSettings)
    End Function

    Protected Overrides Function GetConnectionModule() As Database.ConnectionModule
        Return Database.ConnectionModule.Transaction
    End Function

    ''' <summary>
    ''' Returns 1 when the read loop finishes or a stop is requested, and -1 when no transaction
    ''' exists at or after the start key; any other toolkit error is thrown as an
    ''' ApplicationException.
    ''' </summary>
    Protected Overrides Function LoadSourceFromExchequer() As Long

        '' Will import data from transaction file and store information in datawindow

        Dim strLineNote As String = ""
        Dim iRow As Int32, intOldStockLink As Integer = 0, s As String, strCurrSym As String
        Dim iResult As Int32, iCount As Int32, strInvRef As String
        Dim ivqty As Integer
        Dim dblNetValue As Double, dblGrossBaseValue As Double, dblGrossValue As Double
        Dim iTotalAll As Integer = 0
        Dim strPriceType As String = ""
        Dim strQtyType As String = "", iTemp As Integer = 0, strProduct As String = ""

        Dim crTrans As Enterprise04.ITransaction5 = Nothing

        ' Owned by this call and disposed in the Finally block, so it lives no longer than one
        ' load.
        Dim StockConverter As New StockConverter(Me.ExchequerToolkit, LOG_SECTION, Me.AppObject)

        Try
            ' Get the Stock Code decimal point values from the System Setup
            Dim iNumDec As Integer = Me.ExchequerToolkit.SystemSetup.ssSalesDecimals

            ' The extra cast gives access to the ITransaction5 members used below; the Finally
            ' block fully releases this COM reference.
            crTrans = CType(Me.ExchequerToolkit.Transaction, Enterprise04.ITransaction5)

            Dim sStartOurRef As String

            ' With From "PCR000120" and prefix "PCR", the seek starts at that reference. With From
            ' "000120", or a non-range setting, it starts at "PCR", the first key with that
            ' prefix. Only From is upper-cased, so the prefix must already be upper case to match.
            If Me.GetIntegrationItemSettings.RangeType = Import.RangeType.Range AndAlso Left(Me.GetIntegrationItemSettings.From, 3).ToUpper = Me.GetIntegrationItemSettings.DocumentPrefix Then
                sStartOurRef = Me.GetIntegrationItemSettings.From

            Else
                sStartOurRef = Me.GetIntegrationItemSettings.DocumentPrefix

            End If

            ' Index 0 is selected before every seek made with a BuildOurRefIndex key, here and
            ' again at the resume step below.
            crTrans.Index = 0

            ' Zero means the cursor now sits on the first transaction whose reference is at or
            ' after the start key. The loop below depends on index order to stop once the document
            ' type or the range no longer matches.
            iResult = crTrans.GetGreaterThanOrEqual(crTrans.BuildOurRefIndex(sStartOurRef))

            ' Reset our report datastore
            Me.SourceReport.Reset()

            ' Zero = No Error
            If iResult = 0 Then

                ' Loop while still records to read
                While iResult = 0 And (crTrans.thDocType = Me.GetIntegrationItemSettings.DocumentType) And Me.GetIntegrationItemSettings.IsValueInRange(crTrans.thOurRef.Trim())

                    ' Checked once per transaction. Returning here skips OnSourceEndRetrieved and
                    ' ResetUpdateStatus, so rows already inserted stay in the datastore.
                    If Not Me.ScheduleItem Is Nothing AndAlso Me.ScheduleItem.StopRequested Then
                        Return 1
                    End If

                    ' If there has been one or more runs then only do once
                    If crTrans.thRunNo > 0 AndAlso Me.GetIntegrationItemSettings.IsValueInRange(crTrans.thOurRef.Trim()) Then

                        ' loop through lines
                        For iCount = 1 To crTrans.thLines.thLineCount

                            ' if not BOM component stock detail record 
                            If crTrans.thLines.thLine(iCount).tlBOMKitLink = 0 Then
                                ' set current stock link
                                intOldStockLink = crTrans.thLines.thLine(iCount).tlBOMKitLink
                                '' loading stock line invoice detail
                                iRow = Me.SourceReport.InsertRow

                                '' in the lines
                                Dim iDec As Integer = Me.ExchequerToolkit.SystemSetup.ssQtyDecimals

                                ' inv_document keeps the reference exactly as read, while
                                ' invoiceno below is trimmed and given a trailing hyphen, e.g.
                                ' "PCR000120 " becomes "PCR000120-".
                                s = crTrans.thOurRef
                                Me.SourceReport.SetItem(iRow, "inv_document", s)
                                Me.SourceReport.SetItem(iRow, "inv_line", CType(crTrans.thLines.thLine(iCount).tlLineNo, String))

                                s = Trim(crTrans.thOurRef) + "-"
                                Me.SourceReport.SetItem(iRow, "invoiceno", s)

                                s = crTrans.thYourRef
                                Me.SourceReport.SetItem(iRow, "inv_orderno", s)

                                ' The trimmed stock code is also the key passed to both
                                ' StockConverter calls for this line.
                                strProduct = Trim(crTrans.thLines.thLine(iCount).tlStockCode)
                                Me.SourceReport.SetItem(iRow, "prodref", strProduct)
                                s = crTrans.thLines.thLine(iCount).tlDescr
                                Me.SourceReport.SetItem(iRow, "inv_productdesc", s)

                                s = crTrans.thLines.thLine(iCount).tlLocation
                                ' A blank or whitespace-only location is written as "*NOTSET*", so
                                ' warehousecode is never empty.
                                If String.IsNullOrWhiteSpace(s) Then s = "*NOTSET*"
                                Me.SourceReport.SetItem(iRow, "warehousecode", s)

                                Dim qty As Double = crTrans.thLines.thLine(iCount).tlQty

                                ' Exchequer stored the qty as Units/Days/Outers. They need to be multiplied by the tlQtyMul value.
                                ' This value is stored as a factor. If the factor is 1 then the units need to be divided by
                                ' 100000 to get the Exchequer actual value.
                                StockConverter.Qty_ExchToWeldaVan(strProduct, qty, ivqty, strQtyType, iDec, iTemp)
                                ' ivqty, strQtyType, iDec and iTemp are read back after
                                ' Qty_ExchToWeldaVan. The same ivqty goes into the ordered,
                                ' delivered and invoiced quantity columns.
                                Me.SourceReport.SetItem(iRow, "inv_orderqty", CType(ivqty, String))
                                Me.SourceReport.SetItem(iRow, "qtytype", strQtyType)
                                Me.SourceReport.SetItem(iRow, "qtydecimals", CType(iDec, String))
                                Me.SourceReport.SetItem(iRow, "qtyfactor", CType(iTemp, String))

                                ' Import the qty delivered field
                                Me.SourceReport.SetItem(iRow, "qtydelivered", CType(ivqty, String))

                                ' Import the qty invoiced field
                                Me.SourceReport.SetItem(iRow, "inv_invoiceqty", CType(ivqty, String))

                                ' For type "D", ivqty 1250 with iDec 2 gives 12.5. Otherwise ivqty
                                ' is divided by the factor. A factor of zero gives an infinite or
                                ' NaN Double, and converting that to Decimal raises
                                ' OverflowException.
                                Dim dQty As Decimal
                                If strQtyType = "D" Then
                                    dQty = ivqty * (0.1 ^ iDec)
                                Else
                                    dQty = ivqty / iTemp
                                End If

                                Dim iPrice As Integer
                                ' The net line value is converted to an integer price; the row
                                ' stores it negated.
                                StockConverter.Price_ExchToWeldaVan(strProduct, CType(crTrans.thLines.thLine(iCount).tlNetValue, Decimal), iPrice, strPriceType)

                                ' Set price (Sage stores negative price for credits)
                                Me.SourceReport.SetItem(iRow, "inv_price", CType(iPrice * -1, String))
                                ' Price decimals come from the sales-decimals setting read before
                                ' the loop, not from the quantity decimals.
                                Me.SourceReport.SetItem(iRow, "pricedecimals", CType(iNumDec, String))

                                ' Both currency decimal counts are fixed at 2, matching the factor
                                ' of 100 applied to every value column below.
                                Me.SourceReport.SetItem(iRow, "currdecimals", CType(2, String))
                                Me.SourceReport.SetItem(iRow, "basecurrdecimals", CType(2, String))

                                ' Work out line value (without vat and discount applied)
                                dblNetValue = crTrans.thLines.thLine(iCount).entLineTotal(True, 0.0) * -1
                                ' The line total is negated and stored in hundredths, rounded away
                                ' from zero: a total of 0.125 becomes -0.125, then -12.5, then
                                ' -13.
                                Me.SourceReport.SetItem(iRow, "inv_linevalue", CType(Math.Round(dblNetValue * 100, 0, MidpointRounding.AwayFromZero), String))

                                Me.SourceReport.SetItem(iRow, "glcode", CType(crTrans.thLines.thLine(iCount).tlGLCode, String))
                                Me.SourceReport.SetItem(iRow, "departmentcode", crTrans.thLines.thLine(iCount).tlDepartment)

                                ' Work out line total (value + vat)
                                crTrans.thLines.thLine(iCount).CalcVATAmount()
                                ' CalcVATAmount must run before tlVATAmount is read. Net -100 with
                                ' VAT 20 gives a gross of -120, since both parts are negated.
                                dblGrossValue = (dblNetValue + crTrans.thLines.thLine(iCount).tlVATAmount * -1)
                                Me.SourceReport.SetItem(iRow, "valuegross", CType(Math.Round(dblGrossValue * 100, 0, MidpointRounding.AwayFromZero), String))

                                ' Convert line value to base
                                dblGrossBaseValue = Me.ExchequerToolkit.Functions.entConvertAmountWithRates(dblNetValue, True, crTrans.thLines.thLine(iCount).tlCurrency, crTrans.thLines.thLine(iCount).tlCompanyRate, crTrans.thLines.thLine(iCount).tlDailyRate)

                                ' basevalue holds the negated net value converted to base currency
                                ' with the line's own company and daily rates.
                                Me.SourceReport.SetItem(iRow, "basevalue", CType(Math.Round(dblGrossBaseValue * 100, 0, MidpointRounding.AwayFromZero), String))

                                ' Work out base line total
                                Dim dblBaseLineTot As Double = Me.ExchequerToolkit.Functions.entConvertAmountWithRates(dblGrossValue, True, crTrans.thLines.thLine(iCount).tlCurrency, crTrans.thLines.thLine(iCount).tlCompanyRate, crTrans.thLines.thLine(iCount).tlDailyRate)
                                ' The gross value is converted with the same rates, so basevalue
                                ' and basevaluegross share one conversion basis.
                                Me.SourceReport.SetItem(iRow, "basevaluegross", CType(Math.Round(dblBaseLineTot * 100, 0, MidpointRounding.AwayFromZero), String))

                                ' The formatted date goes through CDate, so a result that does not
                                ' parse throws InvalidCastException and ends the load.
                                s = Me.ExchequerToolkit.Functions.entFormatDate(crTrans.thTransDate, "yyyy-mm-dd")
                                Me.SourceReport.SetItem(iRow, "inv_invoicedate", CType(CDate(s), String))
                                ' A non-empty line date wins; otherwise the due date is read from
                                ' the toolkit's Transaction object.
                                If crTrans.thLines.thLine(iCount).tlLineDate > "" Then
                                    s = Me.ExchequerToolkit.Functions.entFormatDate(crTrans.thLines.thLine(iCount).tlLineDate, "yyyy-mm-dd")
                                Else
                                    s = Me.ExchequerToolkit.Functions.entFormatDate(Me.ExchequerToolkit.Transaction.thDueDate, "yyyy-mm-dd")
                                End If
                                Me.SourceReport.SetItem(iRow, "inv_duedate", CType(CDate(s), String))

                                ' The credit's own account is the default when no matching payment
                                ' with a "POR" reference is found below.
                                strInvRef = crTrans.thAcCode

                                ' New code to get Supplier by following the matching
                                ' down to the Payment file, if one exists. If more than one Payment exists then
                                ' we simply take the first one
                                crTrans.SavePosition()
                                ' Both the saved position and Position are restored after
                                ' matching, because GetEqual moves the cursor to another document.
                                ' Without this, the remaining lines and GetNext would work on that
                                ' document.
                                Dim iPosn As Integer = crTrans.Position
                                Dim iMatchResult As Integer = crTrans.thMatching.GetFirst()
                                Dim bMatchFound As Boolean = False
                                ' Stops at the first matching entry that is a payment match with a
                                ' "POR" reference; every other entry is skipped with GetNext until
                                ' a non-zero result.
                                While iMatchResult = 0 And Not bMatchFound
                                    If crTrans.thMatching.maType = Enterprise04.TMatchingSubType.mstMatchPayment And Left(crTrans.thMatching.maPayRef, 3) = "POR" Then
                                        crTrans.GetEqual(crTrans.BuildOurRefIndex(crTrans.thMatching.maPayRef))
                                        strInvRef = crTrans.thAcCode
                                        bMatchFound = True
                                    Else
                                        iMatchResult = crTrans.thMatching.GetNext()
                                    End If
                                End While
                                crTrans.Position = iPosn
                                crTrans.RestorePosition()

                                ' inv_account may hold the matched document's account, while
                                ' inv_ledger below always holds the credit's own account.
                                Me.SourceReport.SetItem(iRow, "inv_account", strInvRef)

                                s = crTrans.thAcCode
                                Me.SourceReport.SetItem(iRow, "inv_ledger", s)

                                ' The symbol is looked up by the line's currency number in the
                                ' system setup table.
                                s = Me.ExchequerToolkit.SystemSetup.ssCurrency(crTrans.thLines.thLine(iCount).tlCurrency).scSymbol

                                ' Protection against stupid currency symbol values
                                If Trim(s) = "" OrElse Asc(s) = &H9C Then
                                    ' Reached when the symbol is blank or its first character has
                                    ' the code checked above. Trim runs first and OrElse
                                    ' short-circuits, so Asc is never called on an empty string.
                                    strCurrSym = "£"
                                    Me.SourceReport.SetItem(iRow, "currcode", strCurrSym)
                                Else
                                    Me.SourceReport.SetItem(iRow, "currcode", s)
                                End If

                                ' Credits carry no quote or delivery reference, so both are set to
                                ' empty strings.
                                Me.SourceReport.SetItem(iRow, "quoteref", "")
                                Me.SourceReport.SetItem(iRow, "deliveryref", "")

                                ' Unlike inv_duedate, there is no fallback here; deliverydate is
                                ' left unset when the line date does not parse.
                                s = Me.ExchequerToolkit.Functions.entFormatDate(crTrans.thLines.thLine(iCount).tlLineDate, "yyyy-mm-dd")
                                If IsDate(s) Then
                                    Me.SourceReport.SetItem(iRow, "deliverydate", CType(CDate(s), String))
                                End If

                                Me.SourceReport.SetItem(iRow, "analysis1", crTrans.thLines.thLine(iCount).tlAnalysisCode)

                                ' Import Job Code
                                s = crTrans.thLines.thLine(iCount).tlJobCode

                                ' Job code is written only when it is non-null and non-blank,
                                ' leaving the column untouched otherwise.
                                If Not s Is Nothing AndAlso Trim(s) <> String.Empty Then
                                    Me.SourceReport.SetItem(iRow, "job_code", s.Trim())
                                End If

                            Else
                                ' must be BOM extended description therefore update extended description
                                If intOldStockLink = crTrans.thLines.thLine(iCount).tlBOMKitLink Then
                                    ' Consecutive component lines with the same kit link are
                                    ' joined with CRLF. For stock, BOM(7) "A", BOM(7) "B", the
                                    ' note is "A", then "A" CRLF "B". A new link starts the note
                                    ' again.
                                    strLineNote = strLineNote + vbCrLf + crTrans.thLines.thLine(iCount).tlDescr
                                Else
                                    strLineNote = crTrans.thLines.thLine(iCount).tlDescr
                                End If
                                intOldStockLink = crTrans.thLines.thLine(iCount).tlBOMKitLink

                                ' iRow still points at the last stock row, so each component line
                                ' rewrites that row's extended description with the longer note.
                                Me.SourceReport.SetItem(iRow, "inv_extendeddesc", strLineNote)
                            End If
                        Next
                    End If
                    ' Runs once per transaction, including those whose lines were skipped.
                    GC.Collect()

                    ' Counts every transaction visited, even those with run number 0 that add no
                    ' rows.
                    iTotalAll = iTotalAll + 1

                    Me.OnSourceRetrieved("Loading " + CStr(iTotalAll))
                    Me.OnSourceRowRetrieved(iTotalAll)

                    ' Kept so the next reference can be compared with it and used as the resume
                    ' key.
                    Dim sCheckOurRef As String = crTrans.thOurRef

                    iResult = crTrans.GetNext()

                    ' Diagnostic code used to track down a rare problem.
                    ' Unfortunately the trigger of this situation only happened once typically but with many thousands of records each day.
                    If iResult = 0 AndAlso crTrans.thOurRef < sCheckOurRef Then

                        ' Raised when GetNext returns a reference lower than the previous one,
                        ' which breaks the ascending order the loop relies on.
                        Dim sMessage As String = "There is an error in the Exchequer Index - contact your reseller about running a 'Special Function 1' routine to fix this problem." + vbNewLine + vbNewLine _
                         + "The import encountered the error after return code " + CStr(iResult) + ". It will resume from the next record." + vbNewLine _
                         + "Last record in loop " + sCheckOurRef + vbNewLine _
                         + "Current record after error " + crTrans.thOurRef + vbNewLine _
                         + "Current doctype after error " + CStr(crTrans.thDocType)

                        ' Only reported; the load continues rather than failing.
                        Me.OnMessage(sMessage)

                        ' Try to resume
                        crTrans.Index = 0
                        ' GetGreaterThan skips past the last good reference. If it returns
                        ' non-zero, the While condition ends the loop normally.
                        iResult = crTrans.GetGreaterThan(crTrans.BuildOurRefIndex(sCheckOurRef))

                    End If

                End While

                ' Reached only after a normal loop exit, with the total number of transactions
                ' visited.
                Me.OnSourceEndRetrieved(iTotalAll)

                ' Reset the status of the rows
                Me.SourceReport.ResetUpdateStatus()

                ' Row statuses are cleared first, so the loaded rows are not treated as pending
                ' changes.
                Return 1
            Else
                ' Only reached when the first seek failed; "end of file reached" means nothing
                ' exists at or after the start key.
                s = Me.ExchequerToolkit.LastErrorString

                If s.Contains("end of file reached") Then
                    Me.OnMessage("No " + Me.GetIntegrationItemSettings.DocumentPrefix + " transactions currently available in the Exchequer Data.")

                Else
                    Throw New ApplicationException(s)

                End If
                ' Reached only for the end-of-file case, because every other error is thrown
                ' above.
                Return -1

            End If

        Finally

            ' Runs on every exit path, including the stop request and thrown errors, so the COM
            ' transaction object is always released.
            If crTrans IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(crTrans)
                crTrans = Nothing
            End If

            If StockConverter IsNot Nothing Then
                StockConverter.Dispose()
                StockConverter = Nothing
            End If

            ' Forces a collection after the release, once the COM reference and converter have
            ' been dropped.
            GC.Collect()
        End Try

    End Function

End Class

''' <summary>
''' Keeps everything from SalesCreditImportItem and changes only its title and the prefix and
''' document type given to its settings.
''' </summary>
Public Class JournalCreditImportItem
    Inherits SalesCreditImportItem

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetTitle() As String

        Return "Journal Credit"

    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        ' Supplies the "SJC" prefix and dtSJC document type in place of the base settings.
        Return New TransactionsImportItemSettings("SJC", Enterprise04.TDocTypes.dtSJC, Me.AppObject)
    End Function

End Class
