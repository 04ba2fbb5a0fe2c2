' Reads posted purchase invoices from Exchequer through the toolkit and turns each invoice line
' into a row of a source report for import. LoadSourceFromExchequer walks the transaction index by
' our-reference from a start key and stops at the first record outside the configured document
' type or range. For every line it writes account, order, delivery, quantity, price, value, date
' and currency columns. Matched purchase orders come from the transaction's matching records, and
' GetIdFromLineDesc also pulls order, delivery-note and quote references out of free-text line
' descriptions. Kit component lines add no rows; they extend the description of the row written
' before them.
Imports Enterprise04
Imports WeldaVan.Database
Imports WeldaVan.Import
Imports WeldaVan.LogFile
Imports WeldaVan.DataWindow
Imports WeldaVan.CoreUI

''' <summary>
''' Import item for PIN documents. The settings object built here fixes the document prefix and type
''' that the load loop filters on, and one report layout serves both source and target.
''' </summary>
Public Class PurchaseInvoiceImportItem

    Inherits ExchequerImportItem

    Private Const LOG_SECTION As String = "purchaseinvoiceimportitem"

    Protected Const ls_IDType_SOR As String = "POR"

    Protected Const ls_IDType_SDN As String = "PDN"

    Protected Const ls_IDType_SQU As String = "PQU"

    Public Sub New(ByVal appObject As App)

        MyBase.New(appObject)

        ' The flags are combined with Or, so line item numbering and translation in both
        ' directions are all switched on together.
        Me.ImportProperties = ImportProperties.ManageLineItemNumber Or ImportProperties.UseSourceTargetTranslation Or ImportProperties.UseTargetSourceTranslation

        MyBase.PerformCataloguePriorityChecks = False

    End Sub

    Public Overrides Function GetNewSourceReport() As DataStore

        Return New DataStore("d_accimp_exch_purchaseinvoice", GetLibraryLocation, AppObject)

    End Function

    ''' <summary>
    ''' Builds a fresh report from the same layout as the source, so source and target rows share
    ''' one column set.
    ''' </summary>
    Public Overrides Function GetNewTargetReport() As DataStore

        Return GetNewSourceReport()

    End Function

    Public Overrides Function GetTitle() As String

        Return "Purchase Invoices"

    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings

        Return New TransactionsImportItemSettings("PIN", TDocTypes.dtPIN, AppObject)

    End Function

    ''' <summary>
    ''' DirectCast throws InvalidCastException if the base class holds a settings object of any
    ''' other type.
    ''' </summary>
    Public Function GetIntegrationItemSettings() As TransactionsImportItemSettings

        Return DirectCast(MyBase.GetIntegrationItemSettings, TransactionsImportItemSettings)

    End Function

    Protected Overrides Function GetConnectionModule() As ConnectionModule

        Return ConnectionModule.Purchase

    End Function

    ''' <summary>
    ''' Returns 1 when the loop ends or a stop is requested, and -1 when no transactions of the
    ''' prefix exist. For any other failure on the first read it throws with the toolkit's last
    ''' error text.
    ''' </summary>
    Protected Overrides Function LoadSourceFromExchequer() As Long

        Dim ll_rowParent As Long
        Dim li_BOMKitLink As Long
        Dim ll_qty As Long
        Dim ll_unitprice As Long
        Dim li_factor As Integer

        Dim ls As String
        Dim ls_searchdoc As String
        Dim ls_Currency As String
        Dim ls_Document As String
        Dim ls_ourref As String

        Dim ls_Notes As String = ""
        Dim ls_docpor As String = ""

        Dim ll_returncode As Long
        Dim ll_loop As Long
        Dim ll_index As Long

        Dim ld_qty As Double
        Dim ld_LineValue As Double
        Dim ld_rate As Double
        Dim basevaluegross As Double
        Dim ld_linevaluegross As Double
        Dim baseqty As Double

        Dim ll_counter As Integer = 0

        Dim li_qtydp As Integer

        Dim ll_dp As Long

        Dim ls_unitpricetype As String = ""
        Dim ls_qtytype As String = ""
        Dim ls_prodid As String = ""
        Dim ls_matchsor As String = ""
        Dim ls_matchdocs As String = ""

        Dim ll_findcount As Integer

        Dim ls_match As String = ""
        Dim ls_quoteno As String = ""
        Dim ls_salesorderno As String = ""
        Dim ls_DeliveryID As String
        Dim ls_deliveryref As String = ""
        Dim ls_QuoteNumber As String
        Dim ls_currentsor As String

        Dim li_counterstart As Integer = 0

        Dim ll_liner As Integer

        ' Created per load and disposed in the Finally block, so each call gets its own converter.
        Dim goStockConverter As StockConverter = New StockConverter(ExchequerToolkit, LOG_SECTION, AppObject)

        Dim ltrans_current As ITransaction5 = Nothing

        Try

            ' Sales decimal places are read once and written as the price decimals of every row.
            ll_dp = ExchequerToolkit.SystemSetup.ssSalesDecimals

            ltrans_current = ExchequerToolkit.Transaction

            ' The start key is the range's From value only when the range is inclusive and From
            ' begins with the document prefix. For example, From "pin000120" with prefix "PIN"
            ' starts at "pin000120". Otherwise the search starts at the first key carrying the
            ' prefix.
            If GetIntegrationItemSettings.RangeType = RangeType.IncludeRange AndAlso Left(GetIntegrationItemSettings.From, 3).ToUpper = GetIntegrationItemSettings.DocumentPrefix Then
                ls_searchdoc = GetIntegrationItemSettings.From

            Else
                ls_searchdoc = GetIntegrationItemSettings.DocumentPrefix

            End If

            With ltrans_current

                .Index = TTransactionIndex.thIdxOurRef

                ' A non-zero code here means no record at or after the key, and control then skips
                ' to the error handling after the With block.
                ll_returncode = .GetGreaterThanOrEqual(.BuildOurRefIndex(ls_searchdoc))

                ' The report is cleared before any row is added, so a load never mixes rows from
                ' an earlier run.
                SourceReport.Reset()

                If ll_returncode = 0 Then

                    ' Keys are read in ascending order, so the loop ends at the first record of
                    ' another document type or past the end of the range.
                    Do While ll_returncode = 0 And .thDocType = GetIntegrationItemSettings.DocumentType And GetIntegrationItemSettings.IsValueInRange(.thOurRef)

                        ' A stop request returns 1 straight away without raising the
                        ' end-of-retrieval event. The Finally block still releases the toolkit
                        ' objects.
                        If ScheduleItem IsNot Nothing Then

                            If ScheduleItem.StopRequested Then

                                Return 1

                            End If

                        End If

                        If .thRunNo > 0 AndAlso GetIntegrationItemSettings.IsValueInRange(.thOurRef.Trim()) Then ' Exclude draft transactions

                            ' Finding which SORs this PIN matched against!

                            CObj(.thMatching).masearchtype = 1

                            ' The first matched order goes into ls_matchsor. Every one, the
                            ' first too, is added to ls_matchdocs with a trailing comma, e.g.
                            ' "POR000002,POR000003,", which the lookup in GetIdFromLineDesc
                            ' depends on.
                            ll_findcount = .thMatching.GetFirst

                            ' GetFirst and GetNext return 0 while a matching record was found.
                            Do While ll_findcount = 0

                                ' Only matches of the SOR subtype whose pay reference starts with
                                ' "POR" are taken as orders.
                                If .thMatching.maType = TMatchingSubType.mtSOR And Left(.thMatching.maPayRef, 3) = ls_IDType_SOR Then

                                    If Len(ls_matchsor) = 0 Then
                                        ls_matchsor = .thMatching.maPayRef
                                    End If
                                    ls_matchdocs = ls_matchdocs + .thMatching.maPayRef + ","

                                End If

                                ll_findcount = .thMatching.GetNext

                            Loop

                            ls_currentsor = ls_matchsor

                            ' With no matched order, the invoice's own account code is used as the
                            ' row account.
                            If Len(ls_matchsor) = 0 Then

                                ls_docpor = .thAcCode

                            End If

                            ' Lines are numbered from 1. A line with BOM kit link 0 starts a new
                            ' report row; a non-zero link marks a kit component that is folded
                            ' into the current row.
                            For ll_loop = 1 To .thLines.thLineCount

                                If .thLines.thLine(ll_loop).tlBOMKitLink = 0 Then

                                    ' An order reference written in a description line counts only
                                    ' if it is one of the orders this invoice matched. Once found,
                                    ' it stays the current order for later lines until another is
                                    ' found.
                                    ls_quoteno = GetIdFromLineDesc(ltrans_current, ls_IDType_SOR, ls_matchdocs, True, ll_loop)
                                    If Len(ls_quoteno) > 0 Then
                                        ls_currentsor = ls_quoteno
                                    End If

                                    ' Always 0 here, so the next kit line starts its notes afresh
                                    ' instead of appending.
                                    li_BOMKitLink = .thLines.thLine(ll_loop).tlBOMKitLink

                                    ' InsertRow returns the new row number, which later kit lines
                                    ' and the back-fill loop below refer to.
                                    ll_rowParent = SourceReport.InsertRow

                                    li_qtydp = ExchequerToolkit.SystemSetup.ssQtyDecimals

                                    ' The order header is looked up only when the current order
                                    ' changes. SavePosition and RestorePosition keep the invoice
                                    ' as the toolkit's current record, so the line loop and the
                                    ' later GetNext continue from the invoice. If GetEqual fails,
                                    ' account and order number keep their previous values.
                                    If ls_match <> ls_currentsor Then

                                        .SavePosition()

                                        ll_index = .Position

                                        If .GetEqual(.BuildOurRefIndex(ls_currentsor)) = 0 Then

                                            ls_docpor = .thAcCode

                                            ls_salesorderno = .thOurRef

                                        End If

                                        .Position = ll_index

                                        .RestorePosition()

                                        ls_match = ls_currentsor

                                        ' Back-fills the rows just above that carried only a
                                        ' delivery or quote reference. For example, row 10 with
                                        ' li_counterstart 2 updates rows 9 and 8; with
                                        ' li_counterstart 0 the range is empty.
                                        For ll_liner = ll_rowParent - 1 To ll_rowParent - li_counterstart Step -1

                                            SourceReport.SetItem(ll_liner, "inv_account", ls_docpor)
                                            SourceReport.SetItem(ll_liner, "inv_orderno", ls_salesorderno)

                                        Next

                                    End If

                                    ' No matched-order check here: any PDN or PQU reference in a
                                    ' description line without a stock code is accepted.
                                    ls_DeliveryID = GetIdFromLineDesc(ltrans_current, ls_IDType_SDN, "", False, ll_loop)

                                    ls_QuoteNumber = GetIdFromLineDesc(ltrans_current, ls_IDType_SQU, "", False, ll_loop)

                                    ' if we can't find a SOR id, see if we can find a SDN ID...

                                    If (Len(ls_DeliveryID) > 0 Or Len(ls_QuoteNumber) > 0) And Len(ls_quoteno) = 0 Then

                                        ' Counts consecutive rows that name a delivery note or
                                        ' quote but no matched order, so the next order change can
                                        ' fill in their account and order number. Any other row
                                        ' resets the count.
                                        li_counterstart = li_counterstart + 1

                                    Else

                                        li_counterstart = 0

                                    End If

                                    ' The delivery reference carries forward to later lines until
                                    ' another line names a delivery note, and is cleared only
                                    ' between invoices.
                                    If Len(ls_DeliveryID) > 0 Then ls_deliveryref = ls_DeliveryID

                                    SourceReport.SetItem(ll_rowParent, "inv_account", ls_docpor)

                                    SourceReport.SetItem(ll_rowParent, "quoteref", "")

                                    SourceReport.SetItem(ll_rowParent, "inv_orderno", ls_salesorderno)

                                    SourceReport.SetItem(ll_rowParent, "deliveryref", ls_deliveryref)

                                    ' Both the document and invoice number columns hold the
                                    ' invoice's own reference.
                                    ls_Document = .thOurRef

                                    SourceReport.SetItem(ll_rowParent, "inv_document", ls_Document)

                                    SourceReport.SetItem(ll_rowParent, "inv_line", CStr(.thLines.thLine(ll_loop).tlLineNo))
                                    ls = .thOurRef

                                    SourceReport.SetItem(ll_rowParent, "invoiceno", ls)

                                    ls_prodid = Trim(.thLines.thLine(ll_loop).tlStockCode)

                                    SourceReport.SetItem(ll_rowParent, "prodref", ls_prodid)

                                    ls = .thLines.thLine(ll_loop).tlDescr

                                    SourceReport.SetItem(ll_rowParent, "inv_productdesc", ls)

                                    SourceReport.SetItem(ll_rowParent, "glcode", CStr(.thLines.thLine(ll_loop).tlGLCode))
                                    SourceReport.SetItem(ll_rowParent, "departmentcode", .thLines.thLine(ll_loop).tlDepartment)

                                    ' The converter turns the Exchequer quantity into an integer
                                    ' quantity with type, decimals and factor. That same integer
                                    ' is written as the ordered, delivered and invoiced quantity.
                                    ld_qty = .thLines.thLine(ll_loop).tlQty
                                    ' convert QTY into format the EdiWizard is expecting
                                    goStockConverter.Qty_ExchToWeldaVan(ls_prodid, ld_qty,
                                                               ll_qty, ls_qtytype, li_qtydp, li_factor)

                                    SourceReport.SetItem(ll_rowParent, "inv_orderqty", CStr(ll_qty))
                                    SourceReport.SetItem(ll_rowParent, "qtytype", ls_qtytype)
                                    SourceReport.SetItem(ll_rowParent, "qtydecimals", CStr(li_qtydp))
                                    SourceReport.SetItem(ll_rowParent, "qtyfactor", CStr(li_factor))
                                    SourceReport.SetItem(ll_rowParent, "qtydelivered", CStr(ll_qty))
                                    SourceReport.SetItem(ll_rowParent, "inv_invoiceqty", CStr(ll_qty))

                                    If ls_qtytype = "D" Then
                                        baseqty = ll_qty * (0.1 ^ li_qtydp)
                                    Else
                                        baseqty = ll_qty / li_factor
                                    End If

                                    ' convert Unit price into format the EdiWizard is expecting
                                    goStockConverter.Price_ExchToWeldaVan(ls_prodid, .thLines.thLine(ll_loop).tlNetValue,
                                                           ll_unitprice, ls_unitpricetype)

                                    ' The unit price is the integer produced by the converter from
                                    ' the line net value, paired with the sales decimal setting.
                                    SourceReport.SetItem(ll_rowParent, "inv_price", CStr(ll_unitprice))
                                    SourceReport.SetItem(ll_rowParent, "pricedecimals", CStr(ll_dp))

                                    ' Blank or whitespace locations become "*NOTSET*", so the
                                    ' warehouse column is never empty.
                                    ls = .thLines.thLine(ll_loop).tlLocation
                                    If String.IsNullOrWhiteSpace(ls) Then
                                        ls = "*NOTSET*"
                                    End If

                                    SourceReport.SetItem(ll_rowParent, "warehousecode", ls)

                                    ' Currency amounts below are stored as integers in hundredths,
                                    ' hence two decimals for both currencies.
                                    SourceReport.SetItem(ll_rowParent, "currdecimals", CStr(2))
                                    SourceReport.SetItem(ll_rowParent, "basecurrdecimals", CStr(2))

                                    ld_LineValue = .thLines.thLine(ll_loop).entLineTotal(True, 0)
                                    ' Rounding is away from zero: for example, 12.125 becomes
                                    ' 1212.5 and is stored as 1213.
                                    SourceReport.SetItem(ll_rowParent, "inv_linevalue", CStr(Math.Round(ld_LineValue * 100, 0, MidpointRounding.AwayFromZero)))


                                    ' VAT is recalculated on the line before tlVATAmount is read,
                                    ' so the gross value uses the figure for the current line
                                    ' values.
                                    .thLines.thLine(ll_loop).CalcVATAmount()

                                    ld_linevaluegross = ld_LineValue + .thLines.thLine(ll_loop).tlVATAmount

                                    SourceReport.SetItem(ll_rowParent, "valuegross", CStr(Math.Round(ld_linevaluegross * 100, 0, MidpointRounding.AwayFromZero)))

                                    ' Net and gross values are converted to base currency using
                                    ' the line's own currency and its company and daily rates,
                                    ' then stored in hundredths like the line values.
                                    ld_rate = ExchequerToolkit.Functions.entConvertAmountWithRates(ld_LineValue, True, .thLines.thLine(ll_loop).tlCurrency, .thLines.thLine(ll_loop).tlCompanyRate, .thLines.thLine(ll_loop).tlDailyRate)
                                    SourceReport.SetItem(ll_rowParent, "basevalue", CStr(Math.Round(ld_rate * 100, 0, MidpointRounding.AwayFromZero)))

                                    basevaluegross = ExchequerToolkit.Functions.entConvertAmountWithRates(ld_linevaluegross, True, .thLines.thLine(ll_loop).tlCurrency, .thLines.thLine(ll_loop).tlCompanyRate, .thLines.thLine(ll_loop).tlDailyRate)
                                    SourceReport.SetItem(ll_rowParent, "basevaluegross", CStr(Math.Round(basevaluegross * 100, 0, MidpointRounding.AwayFromZero)))

                                    ls = ExchequerToolkit.Functions.entFormatDate(.thTransDate, "yyyy-mm-dd")

                                    ' The date is formatted as yyyy-mm-dd, parsed with CDate and
                                    ' written with CStr, so the stored text follows the current
                                    ' culture's date format.
                                    SourceReport.SetItem(ll_rowParent, "inv_invoicedate", CStr(CDate(ls)))

                                    ' A non-empty line date gives the due date; otherwise the
                                    ' header due date is used.
                                    If .thLines.thLine(ll_loop).tlLineDate > "" Then
                                        ls = ExchequerToolkit.Functions.entFormatDate(.thLines.thLine(ll_loop).tlLineDate, "yyyy-mm-dd")
                                    Else
                                        ls = ExchequerToolkit.Functions.entFormatDate(ExchequerToolkit.Transaction.thDueDate, "yyyy-mm-dd")
                                    End If

                                    SourceReport.SetItem(ll_rowParent, "inv_duedate", CStr(CDate(ls)))

                                    ls = .thAcCode

                                    SourceReport.SetItem(ll_rowParent, "inv_ledger", ls)

                                    '* determine currency
                                    ls = ExchequerToolkit.SystemSetup.ssCurrency(.thLines.thLine(ll_loop).tlCurrency).scSymbol

                                    ' A blank symbol, or one whose first character has code 156,
                                    ' is replaced by "£".
                                    If Trim(ls) <> "" AndAlso Asc(ls) <> 156 Then

                                        ls_Currency = ls

                                    Else

                                        ls_Currency = "£"

                                    End If

                                    SourceReport.SetItem(ll_rowParent, "currcode", ls_Currency)

                                    ' Simple mapping from the transaction tlLineDate field into the
                                    ' delivery date of the line.
                                    ls = ExchequerToolkit.Functions.entFormatDate(.thLines.thLine(ll_loop).tlLineDate, "yyyy-mm-dd")
                                    ' The delivery date is left unset when the line date does not
                                    ' format into a parseable date.
                                    If IsDate(ls) Then

                                        SourceReport.SetItem(ll_rowParent, "deliverydate", CStr(CDate(ls)))

                                    End If

                                    SourceReport.SetItem(ll_rowParent, "analysis1", .thLines.thLine(ll_loop).tlAnalysisCode)

                                    ' The job code is written trimmed, and only when it holds
                                    ' non-blank text.
                                    ls = .thLines.thLine(ll_loop).tlJobCode
                                    If ls IsNot Nothing Then
                                        If Trim(ls) <> String.Empty Then
                                            SourceReport.SetItem(ll_rowParent, "job_code", ls.Trim())
                                        End If
                                    End If

                                    SourceReport.SetItem(ll_rowParent, "phuser1", .thLines.thLine(ll_loop).tlUserField1)
                                    SourceReport.SetItem(ll_rowParent, "phuser2", .thLines.thLine(ll_loop).tlUserField2)
                                    SourceReport.SetItem(ll_rowParent, "phuser3", .thLines.thLine(ll_loop).tlUserField3)
                                    SourceReport.SetItem(ll_rowParent, "phuser4", .thLines.thLine(ll_loop).tlUserField4)

                                Else

                                    ' Consecutive kit lines with the same link are joined with
                                    ' line breaks, and a new link restarts the notes. For example,
                                    ' "Bolt" then "Nut" under one link write "Bolt" and then
                                    ' "Bolt", newline, "Nut" to the same parent row.
                                    If li_BOMKitLink = .thLines.thLine(ll_loop).tlBOMKitLink Then

                                        ls_Notes = ls_Notes & vbNewLine & .thLines.thLine(ll_loop).tlDescr

                                    Else

                                        ls_Notes = .thLines.thLine(ll_loop).tlDescr

                                    End If

                                    li_BOMKitLink = .thLines.thLine(ll_loop).tlBOMKitLink

                                    SourceReport.SetItem(ll_rowParent, "inv_extendeddesc", ls_Notes)

                                End If

                            Next

                            ' Clears the per-invoice matching, order and delivery state so the
                            ' next invoice is not tied to this invoice's orders.
                            ls_matchsor = ""
                            ls_matchdocs = ""
                            ls_match = ""
                            ls_quoteno = ""
                            ls_currentsor = ""
                            ls_salesorderno = ""
                            ls_DeliveryID = ""
                            ls_deliveryref = ""
                            ls_QuoteNumber = ""
                            li_counterstart = 0
                        End If

                        ' Could be a big import so call the Garbage Collection to free up space
                        GC.Collect()

                        ' Counts every record read in range, including the drafts skipped above,
                        ' and reports it as progress.
                        ll_counter = ll_counter + 1

                        OnSourceRetrieved("Loading " & ll_counter)

                        OnSourceRowRetrieved(ll_counter)
                        ls_ourref = .thOurRef

                        ' The previous reference is kept first so the ordering check below can
                        ' compare keys.
                        ll_returncode = .GetNext

                        ' Check whether the Toolkit GetNext returned a record whose key value is
                        ' less than the last key, in which case the Exchequer Records Index
                        ' needs to be reorganised - advise
                        If ll_returncode = 0 AndAlso .thOurRef < ls_ourref Then
                            ls = "There is an error in the Exchequer Index - contact your reseller about running a 'Special Function 1' routine to fix this problem." & vbNewLine & vbNewLine

                            ls &= "The import encountered the error after return code " & ll_returncode & ". It will resume from the next record." & vbNewLine &
                                 "Last record in loop " & ls_ourref & vbNewLine &
                                 "Current record after error " & .thOurRef & vbNewLine &
                                 "Current doctype after error " & CStr(.thDocType)

                            ' The warning is reported and the load goes on rather than stopping.
                            OnMessage(ls)

                            ' Reset the Tool Pointer (thus ignoring the Exchequer
                            ' Transaction Index)
                            .Index = 0
                            ' The search key is built from the last processed reference, so
                            ' reading resumes at the first key after it.
                            ll_returncode = .GetGreaterThan(.BuildOurRefIndex(ls_ourref))

                        End If

                    Loop

                    ' Reached only after the loop ends normally. Row modification flags are then
                    ' cleared on the loaded report.
                    OnSourceEndRetrieved(ll_counter)

                    SourceReport.ResetUpdateStatus()

                    Return 1

                End If ' if success

            End With

            ' Reached only when the first read found no record.
            ls = ExchequerToolkit.LastErrorString

            ' Check if "end of file reached" is in the last error string before reporting an error
            If LCase(ls).Contains("end of file reached") Then
                ' An end-of-file error, matched case-insensitively, means no transaction exists at
                ' or after the start key. It is reported as a message rather than raised.
                OnMessage("No " & GetIntegrationItemSettings.DocumentPrefix & " transactions currently available in the Exchequer data.")
            Else
                Throw New ApplicationException(ls)
            End If
            Return -1

        Finally

            ' The toolkit transaction is a COM object. FinalReleaseComObject drops the runtime's
            ' references to it whether the load succeeded, stopped or threw.
            If ltrans_current IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(ltrans_current)
                ltrans_current = Nothing
            End If

            If goStockConverter IsNot Nothing Then
                goStockConverter.Dispose()
                goStockConverter = Nothing
            End If

            GC.Collect()

        End Try

    End Function

    ''' <summary>
    ''' Returns the first reference to the identifier in a line description. It returns "" when the
    ''' line has a stock code, when the identifier is absent, or when checking is on and the
    ''' reference is not in the allowed list.
    ''' </summary>
    Public Function GetIdFromLineDesc(ao_trans As ITransaction5, as_idident As String, as_existingidnumbers As String, ab_checkexistingids As Boolean, al_lineNo As Integer)

        ' Function Purpose : Gets the Id Number Associated to the Id Identifier from the
        '                    Description
        ' Parameters : ITransaction5 ao_trans           - Transaction holding the line
        '              String     as_idident          - Identifier to Search For
        '              String     as_existingidnumbers - Comma separated list of IDs that matched
        '                                                up on this PIN
        '              Boolean    ab_checkexistingids   - Flag if we only acknowledge ID's found that
        '                                       refer to a document that matched up on this PIN
        '              Integer    al_lineNo           - Line to check
        ' Returns    : String                     - Id Number

        Dim li_pos As Integer
        Dim ls_desc As String
        Dim ls_chr As String
        Dim ls_id As String

        ' Only text lines without a stock code are searched.
        If Len(ao_trans.thLines.thLine(al_lineNo).tlStockCode) = 0 Then

            ls_desc = ao_trans.thLines.thLine(al_lineNo).tlDescr
            If ls_desc Is Nothing Then
                ls_desc = ""
            End If

            ' The description is upper-cased before searching, so the identifier must be passed in
            ' upper case, as the class constants are.
            li_pos = ls_desc.ToUpper.IndexOf(as_idident)
            If li_pos >= 0 Then

                ls_id = ""
                ' IndexOf is 0-based and Mid is 1-based, so adding the identifier length and one
                ' lands on the first character after it. For example, in "Ref POR000012 x" IndexOf
                ' gives 4 and Mid starts at 8, the first "0".
                li_pos = li_pos + Len(as_idident) + 1

                ' Digits are collected until the first non-digit, and Mid past the end returns an
                ' empty string, which also ends the loop. If no digit follows the identifier, the
                ' result is the identifier alone.
                Do
                    ls_chr = Mid(ls_desc, li_pos, 1)
                    If IsNumeric(ls_chr) Then
                        ls_id = ls_id + ls_chr
                    End If
                    li_pos = li_pos + 1
                Loop While IsNumeric(ls_chr)

                ls_id = as_idident + ls_id

                If ab_checkexistingids Then

                    ' The comparison ignores case, and the trailing comma stops a shorter
                    ' reference matching the start of a longer one: "POR00001," does not match
                    ' "POR000012,".
                    If as_existingidnumbers.ToLower.IndexOf(ls_id.ToLower + ",") >= 0 Then
                        Return ls_id
                    End If

                Else
                    Return ls_id
                End If

            End If

        End If

        Return ""

    End Function
End Class
