' Copies customer accounts from the Exchequer toolkit into the sledger table for one operating
' company. It first upserts new or modified ledgers through a factory. It then reads every
' customer into the source report and compares it with the target report of existing rows. Both
' sides are matched on a computed customsort key. Target rows that the base class would delete are
' only flagged closed. When the run finishes, every sledger row is given a companion sledger_xtra
' row if it lacks one.
Option Explicit On

Imports WeldaVan.Import
Imports WeldaVan.DataWindow
Imports WeldaVan.CoreObjects
Imports WeldaVan.Database
Imports System.Windows.Forms
Imports System.Data.SqlTypes

Public Class SalesLedgerImportItem
    Inherits ExchequerImportItem

    ''' <summary>
    ''' Logger section name used when each account is loaded, so these lines can be filtered in the
    ''' log.
    ''' </summary>
    Public Const LOG_SECTION As String = "salesledgerimportitem"

    ''' <summary>
    ''' Held only to build the SalesLedgerFactory used in CreateAndUpdateSalesLedgers.
    ''' </summary>
    Dim _integrationExtension As IntegrationExtension

    Public Sub New(ByVal appObject As WeldaVan.App, ByVal integrationExtension As IntegrationExtension)
        MyBase.New(appObject)
        _integrationExtension = integrationExtension
        Me.PerformCataloguePriorityChecks = False
        ' Deletes is enabled so the base class offers target-only rows to CanDeleteRow, which
        ' closes them instead of removing them.
        MyBase.ImportProperties = ImportProperties.Updates Or
                            ImportProperties.Inserts Or
                            ImportProperties.Deletes Or
                            ImportProperties.ReportGrowth
        ' Source and target rows are paired on customsort alone. Both reports must therefore fill
        ' that column for each row.
        MyBase.SetTargetPrimaryKeys(New String() {"customsort"})
    End Sub

    ''' <summary>
    ''' Neither side comes back ordered by customsort, so the base class has to sort both before
    ''' pairing rows.
    ''' </summary>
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

        ' Source columns start with a 32-space customsort placeholder. LoadSourceFromExchequer
        ' overwrites it with a hash for each row.
        Return GetDataStoreFactory().GetUpdateableReport("sledger", GetSourceColumns)

    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Dim dataStore As WeldaVan.DataWindow.DataStore =
            GetDataStoreFactory().GetUpdateableReport("sledger", GetTargetColumns, Nothing, Nothing, "customsort")
        ' Target rows are limited to the current operating company. Single quotes are doubled so a
        ' name such as O'Neil stays inside the SQL literal.
        dataStore.AddSelectCriteria("opco = '" & Replace(Me.OperatingCompany, "'", "''") & "'")

        ' With a From/To range, only existing ledgers inside the same bounds are loaded. Target
        ' rows outside it are then never compared or closed.
        If Me.GetIntegrationItemSettings.RangeType = RangeType.FromTo Then
            dataStore.AddSelectCriteria("sledgerid >= '" & Replace(Me.GetIntegrationItemSettings.From, "'", "''") & "' and " & "sledgerid <= '" & Replace(Me.GetIntegrationItemSettings.To, "'", "''") & "'")
        End If

        'Updates to sledger_xtra seemed to be overwriting the
        'default values on fields populated by Exchequer. 
        'As a temporary measure, these columns have been selected as NOT
        'preserving their default values.
        dataStore.GetControlObject(Of DWColumnEdit)("sledger_invoiceto").NilIsNull = True

        ' Listed because a customer with an empty currency code
        ' caused problems further on
        dataStore.GetControlObject(Of DWColumnEdit)("sledger_currencycode").NilIsNull = True

        ' Pairs with the SetItemNull calls in LoadSourceFromExchequer, which turn a blank location
        ' or invoice-to code into null rather than an empty string.
        dataStore.GetControlObject(Of DWColumnEdit)("sledger_defaultwarehouse").NilIsNull = True

        Return dataStore
    End Function

    ''' <summary>
    ''' Column list shared by both reports, so the same fields are compared on each side.
    ''' </summary>
    Private Function GetColumns() As List(Of String)
        Dim _columns As New List(Of String)
        _columns.AddRange(New String() {"sledgerid",
                                        "name",
                                        "address1",
                                        "address2",
                                        "address3",
                                        "address4",
                                        "address5",
                                        "country",
                                        "countrycode",
                                        "postcode",
                                        "telephone",
                                        "fax",
                                        "email",
                                        "onstop",
                                        "balance",
                                        "creditlimit",
                                        "lastinvoice",
                                        "lastreceipt",
                                        "currencycode",
                                        "pricelist",
                                        "discountgroup",
                                        "taxcode",
                                        "vatregcode",
                                        "defaultwarehouse",
                                        "settlementdiscount1",
                                        "settlementdays1",
                                        "compoundoveralldiscount",
                                        "closed",
                                        "invoiceto",
                                        "overalldiscount",
                                        "tempaccount",
                                        "departmentcode",
                                        "costcentercode",
                                        "exch_glcode"})

        Return _columns
    End Function

    Private Function GetSourceColumns() As List(Of String)
        Dim columnList As New List(Of String)
        columnList.AddRange(GetColumns)
        ' Placeholder only, so the report has a customsort column to hold the hash set during
        ' loading.
        columnList.Add("(space(32)) as customsort")
        Return columnList
    End Function

    Private Function GetTargetColumns() As List(Of String)
        Dim columnList As New List(Of String) From {"opco"}
        columnList.AddRange(GetColumns)
        ' Target rows get their key computed in SQL from opco and sledgerid. Source rows get
        ' theirs from HashString(OperatingCompany & sledgerid).
        columnList.Add("(hash(string(opco, sledgerid))) as customsort")
        Return columnList
    End Function

    ''' <summary>
    ''' Always returns False, so no sledger row is physically deleted. When the base class would
    ''' allow a deletion and the row is still open, it is marked closed = 1 by a direct update. A
    ''' row already closed is left untouched.
    ''' </summary>
    Protected Overrides Function CanDeleteRow(ai_targetRow As Integer) As Boolean
        If MyBase.CanDeleteRow(ai_targetRow) Then
            If MyBase.TargetReport.GetItem(ai_targetRow, "sledger_closed") = "0" Then
                Dim sledgerid As String = MyBase.TargetReport.GetItem(ai_targetRow, "sledger_sledgerid")
                Dim sql As String = "Update dba.sledger set closed = 1 where opco = ? and sledgerid = ?"
                Me.GetTargetAppObject.GetConnectionFactory.GetConnectionManager.ExecuteNonQuery(sql, Me.OperatingCompany, sledgerid)
            End If
        End If
        Return False
    End Function

    Public Overrides Function GetTitle() As String

        Return "Sales Ledgers"

    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New ExchFromToImportItemSettings(MyBase.AppObject)
    End Function

    ''' <summary>
    ''' The cast holds because GetNewIntegrationItemSettings creates an
    ''' ExchFromToImportItemSettings.
    ''' </summary>
    Public Function GetIntegrationItemSettings() As ExchFromToImportItemSettings
        Return CType(MyBase.GetIntegrationItemSettings, ExchFromToImportItemSettings)
    End Function

    Protected Overrides Function GetConnectionModule() As ConnectionModule
        Return ConnectionModule.CUSTOMER_SEARCH
    End Function

    ''' <summary>
    ''' Loads every customer within the configured range into SourceReport, one row per account, in
    ''' account-code order. It returns -1 when no customers exist and 1 if a stop is requested.
    ''' Otherwise it returns the id of the last inserted row, which stays 0 when no account falls in
    ''' range.
    ''' </summary>
    Protected Overrides Function LoadSourceFromExchequer() As Long

        ' New or modified ledgers are pushed first, so the comparison that follows works against
        ' the updated state.
        CreateAndUpdateSalesLedgers()

        Dim customer As Enterprise04.IAccount = Nothing
        Dim status As Integer

        Dim curYear As Integer
        Dim curPeriod As Integer
        Dim as_sledgerid As String
        Dim err As String
        Dim address As Enterprise04.IAddress = Nothing
        Dim rowcount As Integer = 0
        Dim rowid As Integer
        Dim as_amount As String
        Dim al_amount As Integer
        Dim as_hash As String

        Try

            customer = ExchequerToolkit.Customer
            ' Index on account code so GetFirst/GetNext walk customers in code order.
            customer.Index = Enterprise04.TAccountIndex.acIdxCode

            curYear = ExchequerToolkit.SystemSetup.ssCurrentYear
            curPeriod = ExchequerToolkit.SystemSetup.ssCurrentPeriod

            status = customer.GetFirst

            SourceReport.Reset()

            With SourceReport

                ' A non-zero status from GetFirst is either an empty customer file, reported as a
                ' message, or any other error, which is thrown.
                If status <> 0 Then

                    If status <> 0 Then

                        err = ExchequerToolkit.LastErrorString

                        If LCase(err).Contains("end of file reached") Then
                            OnMessage("No sales ledgers found in the Exchequer data.")
                        Else
                            Throw New System.ApplicationException(err)
                        End If

                        ' Reached only for the empty-file case, since every other error was thrown
                        ' above.
                        Return -1

                    End If

                End If

                While status = 0

                    ' Trimmed so padded toolkit codes match range checks, log lines and the hash
                    ' key.
                    as_sledgerid = customer.acCode.Trim()
                    AppObject.GetLogger().WriteLine("Loading sales ledger: " & as_sledgerid, LOG_SECTION)

                    ' Only incorporate the row if it is within the  bounds
                    ' of what has been requested to be imported.

                    If Me.GetIntegrationItemSettings.IsValueInRange(as_sledgerid) Then

                        ' Checked only for accounts in range. A stop leaves the rows loaded so far
                        ' in SourceReport and returns 1.
                        If Not ScheduleItem Is Nothing AndAlso
                            ScheduleItem.StopRequested Then
                            Return 1
                        End If

                        ' A row id below 1 is treated as a failed insert and aborts the whole
                        ' load.
                        rowid = SourceReport.InsertRow(0)
                        If rowid < 1 Then
                            Throw New System.ApplicationException("Error while inserting rows.")
                        End If

                        .SetItemString(rowid, "sledger_sledgerid", as_sledgerid)
                        .SetItemString(rowid, "sledger_name", customer.acCompany)


                        'Exchequer returns nil strings for a blank acCompany
                        'value. Set it to the account code instead.

                        If .IsItemNull(rowid, "sledger_name") OrElse
                            Trim(SourceReport.GetItem(rowid, "sledger_name")) = "" Then
                            .SetItemString(rowid, "sledger_name", as_sledgerid)
                        End If

                        address = customer.acAddress
                        .SetItemString(rowid, "sledger_address1", address.Street1)
                        .SetItemString(rowid, "sledger_address2", address.Street2)
                        .SetItemString(rowid, "sledger_address3", address.Town)
                        .SetItemString(rowid, "sledger_address4", address.County)

                        'In Exchequer 2004 the country is stored as the postcode.

                        If ExchequerImportItem.GetExchVersion(ExchequerToolkit) >= 800 Then
                            .SetItemString(rowid, "sledger_country", CObj(address)?.Country?.cdName)
                            .SetItemString(rowid, "sledger_countrycode", CObj(address)?.Country?.cdCode2)
                            .SetItemString(rowid, "sledger_address5", address.PostCode)
                        Else
                            .SetItemString(rowid, "sledger_country", address.PostCode)
                        End If

                        ' The account-level postcode fills sledger_postcode whichever branch ran
                        ' above.
                        .SetItemString(rowid, "sledger_postcode", customer.acPostCode)
                        .SetItemString(rowid, "sledger_telephone", customer.acPhone)
                        .SetItemString(rowid, "sledger_fax", customer.acFax)
                        .SetItemString(rowid, "sledger_email", customer.acEmailAddr)

                        ' The acLocation field is extracted in Exchequer 2004
                        ' from the fixed length customer.Address.LineFld.
                        ' This screws things up in the case where a customer
                        ' has, say, two 'lines' of address, since the last line
                        ' doesn't contain any values and the Store.GetLineAsString()
                        ' method of the toolkit therefore fails.

                        'For these cases, revert back to treating the acLocation
                        ' field as any other on the account object.

                        If String.IsNullOrWhiteSpace(customer.acLocation) Then   'The old version of the field returns an empty string).
                            .SetItemNull(rowid, "sledger_defaultwarehouse")
                        Else
                            .SetItemString(rowid, "sledger_defaultwarehouse", customer.acLocation)
                        End If

                        If String.IsNullOrWhiteSpace(customer.acInvoiceTo) Then
                            .SetItemNull(rowid, "sledger_invoiceto")
                        Else
                            .SetItemString(rowid, "sledger_invoiceto", customer.acInvoiceTo)
                        End If

                        ' Must build the same key that GetTargetColumns computes in SQL, or source
                        ' and target rows will never pair.
                        as_hash = HashString(OperatingCompany & as_sledgerid)
                        .SetItemSqlString(rowid, "customsort", as_hash)

                        ' Status below 2 means open and not on stop, 2 sets on stop only, and 3
                        ' sets both flags. Any other value leaves both columns unset.
                        If customer.acAccStatus < 2 Then
                            .SetItemDouble(rowid, "sledger_onstop", 0)
                            .SetItemDouble(rowid, "sledger_closed", 0)
                        ElseIf customer.acAccStatus = 2 Then
                            .SetItemDouble(rowid, "sledger_onstop", 1)
                            .SetItemDouble(rowid, "sledger_closed", 0)
                        ElseIf customer.acAccStatus = 3 Then
                            .SetItemDouble(rowid, "sledger_onstop", 1)
                            .SetItemDouble(rowid, "sledger_closed", 1)
                        End If


                        ' The history period and year must be set before acBalance is read,
                        ' because the balance returned depends on them.
                        customer.acHistory.acPeriod = 100 + curPeriod
                        customer.acHistory.acYear = 0
                        ' Stored in hundredths: a balance of 12.34 becomes 1234.
                        al_amount = CInt(customer.acHistory.acBalance * 100)

                        .SetItemDecimal(rowid, "sledger_balance", CDec(al_amount))

                        SourceReport.SetItemNull(rowid, "sledger_lastinvoice")
                        SourceReport.SetItemNull(rowid, "sledger_lastreceipt")

                        ' The symbol comes from the system currency table entry indexed by the
                        ' account's currency number, not from a code on the account itself.
                        as_amount = ExchequerToolkit.SystemSetup.ssCurrency(customer.acCurrency).scSymbol


                        ' A blank symbol, or one whose first character code is 156, is stored as
                        ' the pound sign.
                        If Trim(as_amount) = "" OrElse Asc(as_amount) = 156 Then
                            as_amount = "£"
                        End If

                        .SetItemString(rowid, "sledger_currencycode", as_amount)
                        .SetItemDouble(rowid, "sledger_creditlimit", customer.acCreditLimit)
                        .SetItemDouble(rowid, "sledger_compoundoveralldiscount", -1)

                        ' A band containing "%" is a percentage discount. acDiscount is scaled by
                        ' 100 (0.05 becomes 5) and no price list is set. Any other band is used as
                        ' the price list, and a blank band becomes "A".
                        If customer.acDiscountBand.Contains("%") Then
                            .SetItemNull(rowid, "sledger_pricelist")
                            .SetItemDouble(rowid, "sledger_overalldiscount", customer.acDiscount * 100)
                        Else
                            .SetItemDouble(rowid, "sledger_overalldiscount", customer.acDiscount)
                            .SetItemString(rowid, "sledger_pricelist", customer.acDiscountBand)
                            If Trim(.GetItem(rowid, "sledger_pricelist")) = "" Then
                                .SetItemString(rowid, "sledger_pricelist", "A")
                            End If

                        End If

                        'Prior to introducing the version 5, this value was integer, though now the group code has
                        'become a string. Temporarily setting it blank.
                        .SetItemString(rowid, "sledger_discountgroup", "")

                        ' A code other than E, Z, A or D leaves sledger_taxcode unset. A blank
                        ' code still passes, because every string contains the empty string.
                        as_amount = customer.acVATCode
                        If "EZAD".Contains(as_amount) Then
                            .SetItemString(rowid, "sledger_taxcode", as_amount)
                        End If

                        .SetItemString(rowid, "sledger_vatregcode", customer.acVATRegNo)

                        .SetItemDouble(rowid, "sledger_settlementdiscount1", customer.acDefSettleDisc)
                        .SetItemDouble(rowid, "sledger_settlementdays1", CDbl(customer.acDefSettleDays))

                        .SetItem(rowid, "sledger_departmentcode", customer.acDepartment)
                        .SetItem(rowid, "sledger_costcentercode", customer.acCostCentre)
                        .SetItem(rowid, "sledger_exch_glcode", customer.acSalesGL)

                        ' The running count drives the progress messages. It counts only accounts
                        ' that passed the range check.
                        rowcount += 1
                        MyBase.OnSourceRetrieved("Loading " & rowcount.ToString)
                        MyBase.OnSourceRowRetrieved(rowcount)

                    End If

                    ' Advances for every account, including those outside the range, so the loop
                    ' ends only when the toolkit returns a non-zero status.
                    status = customer.GetNext

                End While

                MyBase.OnSourceEndRetrieved(rowcount)

                ' Clears the insert flags left by building rows in memory, so the loaded rows
                ' start unmodified before comparison.
                SourceReport.ResetUpdateStatus()

            End With

            Return rowid

        Finally

            ' Releases the toolkit COM objects even when loading throws. The collection that
            ' follows frees any remaining runtime-callable wrappers.
            If Not customer Is Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(customer)
                customer = Nothing
            End If

            If Not address Is Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(address)
                address = Nothing
            End If

            GC.Collect()

        End Try

    End Function

    ''' <summary>
    ''' Runs the factory's upserts before the source is read. Its Message and IntegrationError
    ''' events are forwarded through OnMessage and OnError.
    ''' </summary>
    Private Sub CreateAndUpdateSalesLedgers()
        Using salesLedgerFactory As New SalesLedgerFactory(_integrationExtension)
            AddHandler salesLedgerFactory.Message,
                Sub(sender As Object, e As MessageEventArgs)
                    OnMessage(e.Message)
                End Sub
            AddHandler salesLedgerFactory.IntegrationError,
                Sub(sender As Object, e As ErrorEventArgs)
                    OnError(e.ErrorObject)
                End Sub

            ' Each ledger is upserted in its own Try, so one failure is reported through OnError
            ' and the rest still run. SetEntity tags the schedule with the ledger being worked on.
            For Each item In salesLedgerFactory.GetListOfNewOrModifiedLedgers(Me.OperatingCompany)
                Try
                    If Not ScheduleItem Is Nothing Then
                        ScheduleItem.SetEntity("SalesLedger", item.SalesLedgerId)
                    End If
                    salesLedgerFactory.UpsertSalesLedger(Me.OperatingCompany, item.SalesLedgerId)
                Catch ex As Exception
                    OnError(ex)
                End Try
            Next

        End Using
    End Sub

    ''' <summary>
    ''' After the base class finishes, adds a sledger_xtra row holding opco and sledgerid for each
    ''' sledger row. ON EXISTING SKIP leaves rows that already exist, so repeated runs add only the
    ''' missing ones. The affected-row count is reported as a message.
    ''' </summary>
    Protected Overrides Sub OnFinished(ByVal e As System.EventArgs)
        MyBase.OnFinished(e)
        Dim sql As String = "INSERT INTO dba.sledger_xtra ON EXISTING SKIP WITH AUTO NAME SELECT opco, sledgerid FROM dba.sledger;"
        Dim totalAffected = Me.AppObject.GetConnectionFactory.GetConnectionManager.ExecuteNonQuery(sql, New Object() {})
        OnMessage(String.Format("Processed: {0} rows in {1}.", totalAffected.ToString, "sledger_xtra"))
    End Sub

End Class
