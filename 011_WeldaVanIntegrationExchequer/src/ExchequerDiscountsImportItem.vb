' Loads discount data from the accounting toolkit into a source report, so the shared import can
' match it against the target report by customsort and then add, update or delete rows.
' LoadSourceFromExchequer runs two passes in order. The first walks every stock record and turns
' its quantity breaks into one all-customer row per product. The second walks every customer and
' turns each of its discount lines into an account-specific row. Both passes write the same report
' columns, build the key by hashing the company, a type letter and two padded codes, return -1
' when their first record cannot be read, and release their toolkit COM objects and converters in
' a Finally block.
Imports System

Imports Enterprise04

Imports WeldaVan.Database
Imports WeldaVan.Core
Imports WeldaVan.Windows
Imports WeldaVan.Windows.Forms
Imports WeldaVan.DataWindow
Imports WeldaVan.Integration
Imports WeldaVan.Import

Public Class ExchequerDiscountsImportItem
    Inherits ExchequerImportItem

#Region "constants"
    ''' <summary>
    ''' Section name passed to the stock and date converters that each pass creates.
    ''' </summary>
    Const LOG_SECTION As String = "discountmatriximportitem"
#End Region

#Region "constructor"
    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
        ' Lets the shared import add new keys, change matched rows and remove target rows that are
        ' absent from the source, with UpdateExisting combined in.
        MyBase.ImportProperties = ImportProperties.UpdateExisting Or ImportProperties.AllowUpdate Or ImportProperties.AllowAdd Or ImportProperties.AllowDelete
        ' customsort is the only key, so both passes must give every row a distinct hash; two rows
        ' built from the same company, type letter and codes would share a key.
        MyBase.SetTargetPrimaryKeys(New String() {"customsort"})
    End Sub
#End Region

#Region "read only properties"
    ''' <summary>
    ''' Rows are inserted in toolkit iteration order, but the key is a hash, so the source order
    ''' does not follow customsort.
    ''' </summary>
    Protected Overrides ReadOnly Property SourceAlreadySorted() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The target is declared as already ordered on its key.
    ''' </summary>
    Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
        Get
            Return True
        End Get
    End Property
#End Region

#Region "functions"
    ''' <summary>
    ''' Source and target use the same report definition, so the columns written by the passes below
    ''' line up with the target columns.
    ''' </summary>
    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        Return New WeldaVan.DataWindow.DataStore("d_accimp_exch_discmatrix", ExchequerImportItem.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Return New WeldaVan.DataWindow.DataStore("d_accimp_exch_discmatrix", ExchequerImportItem.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetTitle() As String
        Return "Discounts"
    End Function

    Protected Overrides Function GetConnectionModule() As WeldaVan.Database.ConnectionModule
        Return ConnectionModule.FIRST
    End Function

    ''' <summary>
    ''' A negative result from either pass is returned at once, and a failing group pass skips the
    ''' customer pass. Otherwise the two results are summed, announced through OnSourceEndRetrieved
    ''' and returned. RetrieveGroupDiscounts also returns -1 when the stock file is empty, so an
    ''' empty stock file ends the load without reading any customers.
    ''' </summary>
    Protected Overrides Function LoadSourceFromExchequer() As Long
        Dim ll_newitems As Long = 0
        Dim ll_added As Long = 0

        ' Load Group Discounts
        ll_newitems = RetrieveGroupDiscounts(ll_added)
        If ll_newitems < 0 Then
            Return ll_newitems
        Else
            ll_added = ll_added + ll_newitems
        End If

        ' The customer pass gets the group result as its starting progress count, so row numbers
        ' sent through OnSourceRowRetrieved carry on from the group pass.
        ll_newitems = RetrieveCustomerSpecialDiscounts(ll_added)
        If ll_newitems < 0 Then
            Return ll_newitems
        Else
            ll_added = ll_added + ll_newitems
        End If

        ' Announces the combined result to listeners before it is returned.
        OnSourceEndRetrieved(ll_added)

        LoadSourceFromExchequer = ll_added
    End Function
#End Region

#Region "private functions"
    ''' <summary>
    ''' Walks every customer in code order and each of that customer's discount lines, writing type
    ''' S rows keyed on stock code and account code. Returns -1 when the first customer cannot be
    ''' read; otherwise returns the number of report rows inserted, where rows reused for a repeated
    ''' stock code are not counted again.
    ''' </summary>
    Private Function RetrieveCustomerSpecialDiscounts(ByVal al_count As Long) As Long
        Dim ls_message As String
        Dim ll_qtyfrom(9) As Long
        Dim ldec_adqtybrkdiscount(9) As Decimal
        Dim ldec_qbQuantityFrom As Decimal
        Dim l_rc As Long
        Dim l_adrc As Long
        Dim ldec_rowhandle As Decimal
        Dim ll_rowsadded As Long = 0
        Dim ldec_index As Decimal
        Dim ldec_adtype As Decimal
        Dim ldec_qbtype As Decimal
        Dim ldec_count As Decimal
        Dim ll_bandlinecount As Long
        Dim ll_bandcount As Long
        Dim ls_adstockcode As String
        Dim ls_accountcode As String
        Dim ls_currentadstockcode As String
        Dim lb_hasqtybreaks As Boolean
        Dim lb_hasbands As Boolean
        Dim ls_customsort As String
        Dim lb_useclassic As Boolean
        Dim lb_allowline As Boolean
        Dim GoSystem4 As Enterprise04.IStock5 = Nothing
        Dim GoCustCISS4 As Enterprise04.IAccount3 = Nothing
        Dim GoCustDiscISS4 As Enterprise04.IAccountDiscount2 = Nothing
        Dim iStockConvert As StockConverter = New StockConverter(Me.ExchequerToolkit, LOG_SECTION, MyBase.AppObject)
        Dim iDateConverter As DateConverter = New DateConverter(Me.ExchequerToolkit, Me, LOG_SECTION, MyBase.AppObject)

        Try

            ' Progress counter that starts from al_count; unlike ll_rowsadded, it also counts
            ' writes that reuse an existing row.
            ll_bandlinecount = al_count

            ' When GetExchVersion reports 66 or more, effective dates decide which discount lines
            ' are kept; below that, every line is allowed.
            If GetExchVersion(Me.ExchequerToolkit) >= 66 Then
                lb_useclassic = True
            Else
                lb_useclassic = False
            End If

            '******************************************************************
            ' Get first Special Discount record which is based on the Customer 
            ' area of the Exchequer System
            '******************************************************************

            ldec_rowhandle = 0

            ' Setup is refreshed once before the pass, and the converter's automatic refresh is
            ' switched off for the rest of it.
            ExchequerToolkit.SystemSetup.Refresh()
            iStockConvert.AutoRefreshSystemSetup = False

            '*** Need to drill down into the Accounts record
            GoCustCISS4 = Me.ExchequerToolkit.Customer
            GoCustCISS4.Index = TAccountIndex.acIdxCode
            l_rc = GoCustCISS4.GetFirst()
            ' A failing first read ends the pass with -1. An error whose text contains end of file
            ' reached is shown as a message instead of an error, but the result is still -1.
            If l_rc <> 0 Then

                'Issue with Customer file in Exchequer
                ls_message = ExchequerToolkit.LastErrorString

                If LCase(ls_message).Contains("end of file reached") Then
                    OnMessage("No customer discounts found in the Exchequer data.")
                Else
                    OnError(New System.InvalidOperationException(ls_message))
                End If

                RetrieveCustomerSpecialDiscounts = -1
                Exit Function

            End If

            '*** Loop Around Customers
            Do While l_rc = 0

                ' A stop request ends the customer loop; after the Finally block the function
                ' still returns the rows added so far.
                If Not MyBase.ScheduleItem Is Nothing Then
                    If MyBase.ScheduleItem.StopRequested Then
                        RetrieveCustomerSpecialDiscounts = 1
                        Exit Do
                    End If
                End If

                ls_accountcode = Trim(GoCustCISS4.acCode)
                OnSourceRetrieved("Loading Customer" & ls_accountcode & " - " & ll_bandlinecount)
                ' Reset for each customer, so stock-code merging and the duplicate check below
                ' never span two accounts.
                ls_currentadstockcode = ""

                ' Deleted accounts are skipped together with all of their discount lines.
                If Not GoCustCISS4.acAccStatus = TAccountStatus.asDeleted Then
                    GoCustDiscISS4 = GoCustCISS4.acDiscounts
                    ldec_count = GoCustDiscISS4.GetFirst()
                    ' **** Loop round different Discount Lines
                    Do While ldec_count = 0

                        lb_hasbands = False
                        lb_hasqtybreaks = False
                        ' Fetched for each line and used for the stock type filter, the
                        ' description column and the missing-stock check.
                        GoSystem4 = GoCustDiscISS4.adStockCodeI
                        ls_adstockcode = Trim(GoCustDiscISS4.adStockCode)
                        ' When effective dates are used, a line is kept only if
                        ' IsDateInEffectiveRange accepts its from and to dates. Otherwise, a line
                        ' whose stock code equals the last code written for this customer is
                        ' dropped, so an undated repeat cannot overwrite that row.
                        If lb_useclassic Then
                            If GoCustDiscISS4.adUseEffectiveDates Then
                                If iDateConverter.IsDateInEffectiveRange(GoCustDiscISS4.adDateEffectiveFrom, GoCustDiscISS4.adDateEffectiveTo, Me, ls_adstockcode, ls_accountcode) Then
                                    lb_allowline = True
                                Else
                                    lb_allowline = False
                                End If
                            ElseIf ls_adstockcode = ls_currentadstockcode Then
                                lb_allowline = False
                            Else
                                lb_allowline = True
                            End If
                        Else   'allow all other versions
                            lb_allowline = True
                        End If

                        ' adStockCodeI is Nothing when the line's code has no stock record; such a
                        ' line is reported and skipped.
                        If GoSystem4 Is Nothing Then
                            Me.OnMessage("Discount lines exist for the customer """ & ls_accountcode & """ with the stock code """ & Trim(ls_adstockcode) & """. " & vbCrLf & "However, this product/category does not exist in the Exchequer Database." & vbCrLf & "It has not been imported - you may wish to delete this invalid line from exchequer.")
                        Else

                            ' Only stock types 1 to 3 are imported; lines of other types, and
                            ' lines that are not allowed, write nothing.
                            If lb_allowline And (GoSystem4.stType > 0 And GoSystem4.stType < 4) Then

                                ' The band arrays are cleared for every line, so a line with fewer
                                ' breaks does not inherit values from the previous line.
                                For ldec_index = 0 To 9D
                                    ldec_adqtybrkdiscount(ldec_index) = 0
                                    ll_qtyfrom(ldec_index) = 0
                                Next

                                ldec_adtype = GoCustDiscISS4.adType
                                ' A type 1 line counts only when its flat percentage is above
                                ' zero.
                                If CStr(ldec_adtype) = "1" Then
                                    If GoCustDiscISS4.adDiscPercent > 0.0 Then
                                        lb_hasbands = True
                                    End If
                                ElseIf CStr(ldec_adtype) = "4" Then

                                    ' Quantity Break
                                    If lb_hasbands = False And CStr(GoCustDiscISS4.adType) = "4" Then
                                        ' First scan of the breaks. It sets lb_hasqtybreaks as
                                        ' soon as any break exists, and it only checks whether one
                                        ' of the first ten breaks has a positive percentage.
                                        l_adrc = GoCustDiscISS4.adQtyBreaks.GetFirst()
                                        If l_adrc = 0 Then
                                            lb_hasqtybreaks = True
                                            ll_bandcount = 0
                                            Do While l_adrc = 0 And ll_bandcount < 10
                                                ll_bandcount = ll_bandcount + 1

                                                If GoCustDiscISS4.adQtyBreaks.qbDiscPercent > 0.0 Then
                                                    lb_hasbands = True
                                                    Exit Do
                                                End If
                                                l_adrc = GoCustDiscISS4.adQtyBreaks.GetNext()
                                            Loop
                                        End If
                                    End If
                                End If

                                ' Lines with no positive percentage anywhere write no row.
                                If lb_hasbands Then
                                    ' Load Quantity Breaks
                                    If CStr(ldec_adtype) = "4" Then

                                        ' Second scan copies up to ten breaks into the arrays in
                                        ' their order. Every break keeps its start quantity, but
                                        ' only breaks with qbType 1 and a positive percentage keep
                                        ' a discount; the others hold 0.
                                        l_adrc = GoCustDiscISS4.adQtyBreaks.GetFirst()
                                        If l_adrc = 0 Then
                                            lb_hasqtybreaks = True
                                            ll_bandcount = 0
                                            Do While l_adrc = 0 And ll_bandcount < 10
                                                ll_bandcount = ll_bandcount + 1
                                                ldec_qbQuantityFrom = GoCustDiscISS4.adQtyBreaks.qbQuantityFrom
                                                ll_qtyfrom(ll_bandcount - 1) = ldec_qbQuantityFrom
                                                ldec_adqtybrkdiscount(ll_bandcount - 1) = 0

                                                ldec_qbtype = GoCustDiscISS4.adQtyBreaks.qbType

                                                If CStr(ldec_qbtype) = "1" Then
                                                    If GoCustDiscISS4.adQtyBreaks.qbDiscPercent > 0.0 Then
                                                        ' Rounded to two places away from zero, so 7.125
                                                        ' becomes 7.13.
                                                        ldec_adqtybrkdiscount(ll_bandcount - 1) = Math.Round(GoCustDiscISS4.adQtyBreaks.qbDiscPercent, 2, MidpointRounding.AwayFromZero)
                                                    End If
                                                End If

                                                l_adrc = GoCustDiscISS4.adQtyBreaks.GetNext()

                                                ' When ten bands are filled and another break still
                                                ' follows, the rest is reported and not imported.
                                                If ll_bandcount = 10 And l_adrc = 0 Then
                                                    Me.OnMessage("More than 10 quantity break lines exist for stock code """ & Trim(GoCustDiscISS4.adStockCode) & """. " & vbCrLf & "A maximum of 10 have be imported.")
                                                    Exit Do
                                                End If

                                            Loop
                                        End If

                                    End If

                                    ls_customsort = Trim$(GoCustDiscISS4.adStockCode)
                                    ' Consecutive lines with the same stock code share one row:
                                    ' the handle is kept, and later SetItem calls overwrite its
                                    ' fields, so the last qualifying line wins for each field it
                                    ' writes.
                                    If ls_customsort = ls_currentadstockcode Then
                                        ldec_rowhandle = ldec_rowhandle
                                    Else
                                        ldec_rowhandle = SourceReport.InsertRow()
                                        ' Only newly inserted rows count toward the return value.
                                        If ldec_rowhandle >= 1 Then ll_rowsadded = ll_rowsadded + 1
                                    End If
                                    ' Recorded after the write, so the next line's merge check and
                                    ' its classic duplicate check compare against this code.
                                    ls_currentadstockcode = Trim$(GoCustDiscISS4.adStockCode)

                                    If ldec_rowhandle < 1 Then
                                        OnError(New InvalidOperationException("Error while inserting rows."))
                                    Else

                                        SourceReport.SetItem(CInt(ldec_rowhandle), "opco", Me.OperatingCompany)
                                        SourceReport.SetItem(CInt(ldec_rowhandle), "discountmatrix", Trim(GoCustDiscISS4.adStockCode))
                                        SourceReport.SetItem(CInt(ldec_rowhandle), "discountgroup", Trim(GoCustCISS4.acCode))
                                        ' The description comes from the first stDesc entry of the
                                        ' linked stock record.
                                        SourceReport.SetItem(CInt(ldec_rowhandle), "discountdesc", GoSystem4.stDesc(1))
                                        ' Flat percentage for type 1 lines; it is replaced by 0
                                        ' below when quantity breaks were loaded.
                                        SourceReport.SetItem(CInt(ldec_rowhandle), "discount", GoCustDiscISS4.adDiscPercent)
                                        SourceReport.SetItem(CInt(ldec_rowhandle), "discounttype", "S")
                                        ' Key built from the company, the type letter S, the stock
                                        ' code and the account code, each code padded to 20
                                        ' characters, then hashed. For example, stock ABC and
                                        ' account C01 contribute ABC plus 17 spaces, followed by
                                        ' C01 plus 17 spaces.
                                        ls_customsort = HashString(Me.OperatingCompany & "S" & ls_adstockcode.Trim().PadRight(20) & GoCustCISS4.acCode.Trim().PadRight(20))
                                        SourceReport.SetItem(CInt(ldec_rowhandle), "customsort", ls_customsort)

                                        ' Rows with breaks carry the ten start quantities and
                                        ' percentages in quantity1 to quantity10 and qtydiscount1
                                        ' to qtydiscount10, with unused slots holding 0.
                                        If lb_hasqtybreaks Then
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "discount", 0)
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "quantity1", ll_qtyfrom(0))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "qtydiscount1", ldec_adqtybrkdiscount(0))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "quantity2", ll_qtyfrom(1))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "qtydiscount2", ldec_adqtybrkdiscount(1))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "quantity3", ll_qtyfrom(2))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "qtydiscount3", ldec_adqtybrkdiscount(2))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "quantity4", ll_qtyfrom(3))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "qtydiscount4", ldec_adqtybrkdiscount(3))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "quantity5", ll_qtyfrom(4))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "qtydiscount5", ldec_adqtybrkdiscount(4))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "quantity6", ll_qtyfrom(5))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "qtydiscount6", ldec_adqtybrkdiscount(5))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "quantity7", ll_qtyfrom(6))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "qtydiscount7", ldec_adqtybrkdiscount(6))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "quantity8", ll_qtyfrom(7))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "qtydiscount8", ldec_adqtybrkdiscount(7))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "quantity9", ll_qtyfrom(8))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "qtydiscount9", ldec_adqtybrkdiscount(8))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "quantity10", ll_qtyfrom(9))
                                            SourceReport.SetItem(CInt(ldec_rowhandle), "qtydiscount10", ldec_adqtybrkdiscount(9))

                                        End If

                                        ll_bandlinecount = ll_bandlinecount + 1

                                        OnSourceRowRetrieved(CInt(ll_bandlinecount))
                                    End If
                                End If
                            End If
                        End If

                        ldec_count = GoCustDiscISS4.GetNext()
                    Loop
                End If

                ' Forces a collection after each customer, while the customer walk continues.
                GC.Collect()
                l_rc = GoCustCISS4.GetNext

            Loop

        Finally
            ' Releases the COM wrappers and disposes the converters however the pass ends:
            ' normally, by a stop request, by the early -1 return or by an exception.
            If Not GoSystem4 Is Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(GoSystem4)
                GoSystem4 = Nothing
            End If

            If Not GoCustCISS4 Is Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(GoCustCISS4)
                GoCustCISS4 = Nothing
            End If

            If Not GoCustDiscISS4 Is Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(GoCustDiscISS4)
                GoCustDiscISS4 = Nothing
            End If

            If Not iStockConvert Is Nothing Then
                iStockConvert.Dispose()
                iStockConvert = Nothing
            End If

            If Not iDateConverter Is Nothing Then
                iDateConverter.Dispose()
                iDateConverter = Nothing
            End If

            GC.Collect()
        End Try
        '*** Return Number of Lines Added
        RetrieveCustomerSpecialDiscounts = ll_rowsadded
    End Function

    ''' <summary>
    ''' Walks every stock record in code order. For stock types 1 to 3 whose allowed quantity breaks
    ''' include a type 1 break with a positive percentage, it writes one type A row with discount
    ''' group * holding up to ten bands. Returns -1 when the first stock record cannot be read;
    ''' otherwise returns ll_newrow, the handle of the last row inserted, or 0 when no row was
    ''' inserted.
    ''' </summary>
    Private Function RetrieveGroupDiscounts(ByVal al_count As Long) As Long
        Dim ls_message As String
        Dim ll_qtyfrom(9) As Long
        Dim ldec_qbQuantityFrom As Decimal
        Dim ldec_adqtybrkdiscount(9) As Decimal
        Dim ll_newrow As Long
        Dim l_rc As Long
        Dim l_adrc As Long
        Dim ldec_type As Decimal
        Dim li_counter As Long
        Dim ll_bandlinecount As Long
        Dim ll_bandcount As Long
        Dim ls_adstockcode As String
        Dim lb_hasbands As Boolean
        Dim lb_hasdiscount As Boolean
        Dim ls_customsort As String
        Dim lb_useclassic As Boolean
        Dim lb_allowline As Boolean
        Dim iStockConvert As StockConverter = New StockConverter(Me.ExchequerToolkit, LOG_SECTION, MyBase.AppObject)
        Dim iDateConverter As DateConverter = New DateConverter(Me.ExchequerToolkit, Me, LOG_SECTION, MyBase.AppObject)
        Dim GoSystem4 As Enterprise04.IStock5 = Nothing
        Dim lb_lastbandhasdates As Boolean

        Try
            ' Progress counter that starts from al_count and rises once for each product written.
            ll_bandlinecount = al_count

            If GetExchVersion(Me.ExchequerToolkit) >= 66 Then
                lb_useclassic = True
            Else
                lb_useclassic = False
            End If

            ll_newrow = 0

            ExchequerToolkit.SystemSetup.Refresh()
            iStockConvert.AutoRefreshSystemSetup = False

            GoSystem4 = Me.ExchequerToolkit.Stock
            GoSystem4.Index = TStockIndex.stIdxCode
            l_rc = GoSystem4.GetFirst()
            ' A failing first read ends the pass with -1, reporting end of file as a message and
            ' any other error through OnError.
            If l_rc = 0 Then

                Do While l_rc = 0

                    ls_adstockcode = Trim(GoSystem4.stCode)
                    OnSourceRetrieved("Loading Product: " & ls_adstockcode & " - " & ll_bandlinecount)

                    ' Products of any other stock type are skipped entirely.
                    If GoSystem4.stType > 0 And GoSystem4.stType < 4 Then

                        lb_hasbands = False
                        lb_hasdiscount = False

                        l_adrc = GoSystem4.stQtyBreaks.GetFirst()
                        ll_bandcount = 0

                        If l_adrc = 0 Then
                            ' Classic pre-scan: lb_lastbandhasdates becomes True at the first
                            ' dated break that is in range, and after that every undated break of
                            ' this product is excluded. Example: an undated break from 10 and a
                            ' dated, in-range break from 50 leave only the 50 band.
                            If lb_useclassic Then
                                lb_lastbandhasdates = False
                                Do While l_adrc = 0

                                    If GoSystem4.stQtyBreaks.qbUseEffectiveDates Then
                                        If iDateConverter.IsDateInEffectiveRange(GoSystem4.stQtyBreaks.qbDateEffectiveFrom, GoSystem4.stQtyBreaks.qbDateEffectiveTo, Me, ls_adstockcode, "") Then
                                            lb_lastbandhasdates = True
                                            Exit Do
                                        End If
                                    End If

                                    l_adrc = GoSystem4.stQtyBreaks.GetNext()
                                Loop
                            End If

                            ' Detection pass: restarts the breaks and stops at the first allowed
                            ' break of qbType 1 with a positive percentage. lb_hasbands on its own
                            ' is not enough to write a row.
                            l_adrc = GoSystem4.stQtyBreaks.GetFirst()

                            Do While l_adrc = 0

                                If lb_useclassic Then
                                    If GoSystem4.stQtyBreaks.qbUseEffectiveDates Then
                                        If iDateConverter.IsDateInEffectiveRange(GoSystem4.stQtyBreaks.qbDateEffectiveFrom, GoSystem4.stQtyBreaks.qbDateEffectiveTo, Me, ls_adstockcode, "") Then
                                            lb_allowline = True
                                        Else
                                            lb_allowline = False
                                        End If
                                    ElseIf lb_lastbandhasdates Then
                                        lb_allowline = False
                                    Else
                                        lb_allowline = True
                                    End If
                                Else
                                    lb_allowline = True
                                End If

                                If lb_allowline Then

                                    lb_hasbands = True
                                    ldec_type = GoSystem4.stQtyBreaks.qbType
                                    If CStr(ldec_type) = "1" Then
                                        If GoSystem4.stQtyBreaks.qbDiscPercent > 0.0 Then
                                            lb_hasdiscount = True
                                            Exit Do
                                        End If
                                    End If
                                End If

                                l_adrc = GoSystem4.stQtyBreaks.GetNext()

                            Loop

                        End If

                        ' Fill pass: rereads the breaks under the same allow rules, so breaks that
                        ' fail the date check are never stored.
                        If lb_hasbands And lb_hasdiscount Then

                            l_adrc = GoSystem4.stQtyBreaks.GetFirst()
                            ll_bandcount = 0

                            For li_counter = 0 To 9
                                ldec_adqtybrkdiscount(li_counter) = 0
                                ll_qtyfrom(li_counter) = 0
                            Next

                            ' ll_bandcount rises only for allowed breaks, so stored bands are
                            ' packed into the first slots; if the second of three breaks is
                            ' excluded, the third lands in slot 1.
                            Do While l_adrc = 0 And ll_bandcount < 10

                                If lb_useclassic Then
                                    If GoSystem4.stQtyBreaks.qbUseEffectiveDates Then
                                        If iDateConverter.IsDateInEffectiveRange(GoSystem4.stQtyBreaks.qbDateEffectiveFrom, GoSystem4.stQtyBreaks.qbDateEffectiveTo, Me, ls_adstockcode, "") Then
                                            lb_allowline = True
                                        Else
                                            lb_allowline = False
                                        End If
                                    ElseIf lb_lastbandhasdates Then
                                        lb_allowline = False
                                    Else
                                        lb_allowline = True
                                    End If
                                Else
                                    lb_allowline = True
                                End If

                                If lb_allowline Then

                                    ldec_qbQuantityFrom = GoSystem4.stQtyBreaks.qbQuantityFrom
                                    ll_qtyfrom(ll_bandcount) = ldec_qbQuantityFrom
                                    ldec_adqtybrkdiscount(ll_bandcount) = 0

                                    If CStr(GoSystem4.stQtyBreaks.qbType) = "1" Then
                                        ' Stock code break qty
                                        If GoSystem4.stQtyBreaks.qbDiscPercent > 0.0 Then
                                            ' Stored without rounding, unlike the customer pass.
                                            ldec_adqtybrkdiscount(ll_bandcount) = GoSystem4.stQtyBreaks.qbDiscPercent
                                        End If
                                    End If

                                    ll_bandcount = ll_bandcount + 1

                                End If

                                l_adrc = GoSystem4.stQtyBreaks.GetNext()

                                ' Stops after ten stored bands and reports when another break
                                ' still follows.
                                If ll_bandcount = 10 And l_adrc = 0 Then
                                    Me.OnMessage("More than 10 quantity break lines exist for stock code """ & Trim(ls_adstockcode) & vbCrLf & "A maximum of 10 have been imported.")
                                    Exit Do
                                End If
                            Loop

                            ' Each qualifying product gets a new row of its own, so no merging is
                            ' needed here.
                            ll_newrow = SourceReport.InsertRow()

                            If ll_newrow < 1 Then
                                OnError(New InvalidOperationException("Error while inserting rows."))
                            Else

                                SourceReport.SetItem(CInt(ll_newrow), "opco", Me.OperatingCompany)
                                SourceReport.SetItem(CInt(ll_newrow), "discountmatrix", Trim(ls_adstockcode))
                                ' Group * and type A set these rows apart from customer rows,
                                ' which carry an account code. The row-level discount is 0 because
                                ' the bands hold the percentages.
                                SourceReport.SetItem(CInt(ll_newrow), "discountgroup", "*")
                                SourceReport.SetItem(CInt(ll_newrow), "discountdesc", GoSystem4.stDesc(1))
                                SourceReport.SetItem(CInt(ll_newrow), "discount", 0)
                                SourceReport.SetItem(CInt(ll_newrow), "discounttype", "A")
                                ' Uses the letter A and * padded to 20 characters in place of an
                                ' account code, so the key cannot match a customer row for the
                                ' same stock code, which uses S.
                                ls_customsort = HashString(Me.OperatingCompany & "A" & ls_adstockcode.Trim().PadRight(20) & "*".PadRight(20))
                                SourceReport.SetItem(CInt(ll_newrow), "customsort", ls_customsort)

                                SourceReport.SetItem(CInt(ll_newrow), "quantity1", ll_qtyfrom(0))
                                SourceReport.SetItem(CInt(ll_newrow), "qtydiscount1", ldec_adqtybrkdiscount(0))
                                SourceReport.SetItem(CInt(ll_newrow), "quantity2", ll_qtyfrom(1))
                                SourceReport.SetItem(CInt(ll_newrow), "qtydiscount2", ldec_adqtybrkdiscount(1))
                                SourceReport.SetItem(CInt(ll_newrow), "quantity3", ll_qtyfrom(2))
                                SourceReport.SetItem(CInt(ll_newrow), "qtydiscount3", ldec_adqtybrkdiscount(2))
                                SourceReport.SetItem(CInt(ll_newrow), "quantity4", ll_qtyfrom(3))
                                SourceReport.SetItem(CInt(ll_newrow), "qtydiscount4", ldec_adqtybrkdiscount(3))
                                SourceReport.SetItem(CInt(ll_newrow), "quantity5", ll_qtyfrom(4))
                                SourceReport.SetItem(CInt(ll_newrow), "qtydiscount5", ldec_adqtybrkdiscount(4))
                                SourceReport.SetItem(CInt(ll_newrow), "quantity6", ll_qtyfrom(5))
                                SourceReport.SetItem(CInt(ll_newrow), "qtydiscount6", ldec_adqtybrkdiscount(5))
                                SourceReport.SetItem(CInt(ll_newrow), "quantity7", ll_qtyfrom(6))
                                SourceReport.SetItem(CInt(ll_newrow), "qtydiscount7", ldec_adqtybrkdiscount(6))
                                SourceReport.SetItem(CInt(ll_newrow), "quantity8", ll_qtyfrom(7))
                                SourceReport.SetItem(CInt(ll_newrow), "qtydiscount8", ldec_adqtybrkdiscount(7))
                                SourceReport.SetItem(CInt(ll_newrow), "quantity9", ll_qtyfrom(8))
                                SourceReport.SetItem(CInt(ll_newrow), "qtydiscount9", ldec_adqtybrkdiscount(8))
                                SourceReport.SetItem(CInt(ll_newrow), "quantity10", ll_qtyfrom(9))
                                SourceReport.SetItem(CInt(ll_newrow), "qtydiscount10", ldec_adqtybrkdiscount(9))

                            End If

                            ' The progress count rises even when the insert failed.
                            ll_bandlinecount = ll_bandlinecount + 1
                            OnSourceRetrieved("Loading " & ll_bandlinecount)
                            OnSourceRowRetrieved(CInt(ll_bandlinecount))

                        End If

                    End If

                    ' Forces a collection once per product.
                    GC.Collect()
                    l_rc = GoSystem4.GetNext

                Loop

            Else
                ls_message = ExchequerToolkit.LastErrorString

                If LCase(ls_message).Contains("end of file reached") Then
                    OnMessage("No group discounts found in the Exchequer data.")
                Else
                    OnError(New System.InvalidOperationException(ls_message))
                End If

                RetrieveGroupDiscounts = -1
                Exit Function

            End If

        Finally
            If Not iStockConvert Is Nothing Then
                iStockConvert.Dispose() ' dispose the stock converter
                iStockConvert = Nothing
            End If
            If Not iDateConverter Is Nothing Then
                iDateConverter.Dispose()
                iDateConverter = Nothing
            End If
            ' Release in Finally covers normal completion, the -1 return and exceptions.
            If Not GoSystem4 Is Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(GoSystem4)
                GoSystem4 = Nothing
            End If
            GC.Collect()
        End Try

        RetrieveGroupDiscounts = ll_newrow

    End Function

#End Region
End Class
