' Loads supplier accounts through the Exchequer toolkit into a source DataStore and compares them
' by customsort with the pledger rows of the current operating company. Source rows get customsort
' from HashString of the uppercased account code. The target query computes
' hash(upper(pledgerid)), so matching relies on both hashes giving the same value for the same id.
' Accounts outside the configured range are skipped on load, and the target is limited to that
' range when the range type is Range. When the base allows a target row to be removed,
' CanDeleteRow marks that pledger closed with an update.
Imports Enterprise04

Public Class PurchaseLedgerImportItem
    Inherits ExchequerImportItem

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
        MyBase.PerformCataloguePriorityChecks = False
        MyBase.ImportProperties = WeldaVan.Import.ImportProperties.AllowInsertEdit Or WeldaVan.Import.ImportProperties.AllowClear
        MyBase.SetTargetPrimaryKeys("customsort")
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
        Return Me.GetSourceDataStoreFactory.GetUpdateableReport("pledger", GetSourceColumns())
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Dim lo_ds As WeldaVan.DataWindow.DataStore
        lo_ds = Me.GetTargetDataStoreFactory.GetUpdateableReport("pledger", GetTargetColumns(), Nothing, Nothing, "customsort")
        ' Single quotes are doubled before being placed in the criteria, so an opco of AB'C
        ' becomes 'AB''C'.
        lo_ds.AddSelectCriteria("opco = '" & Replace(Me.OperatingCompany, "'", "''") & "'")
        ' The id bounds apply only for the Range type and compare strings inclusively. Otherwise
        ' the target covers every pledger of the operating company.
        If Me.GetIntegrationItemSettings.RangeType = WeldaVan.Import.RangeType.Range Then
            lo_ds.AddSelectCriteria("pledgerid >= '" & Replace(Me.GetIntegrationItemSettings.From, "'", "''") & "' and pledgerid <= '" & Replace(Me.GetIntegrationItemSettings.To, "'", "''") & "'")
        End If
        Return lo_ds
    End Function

    Private Function GetSourceColumns() As System.Collections.Generic.List(Of String)
        Return GetColumns()
    End Function

    Private Function GetTargetColumns() As System.Collections.Generic.List(Of String)
        Dim lo_columns As System.Collections.Generic.List(Of String)
        ' GetColumns builds a new list on each call, so adding opco here leaves the source column
        ' list unchanged.
        lo_columns = GetColumns()
        lo_columns.Add("opco")
        Return lo_columns
    End Function

    Private Function GetColumns() As System.Collections.Generic.List(Of String)
        Dim lo_columns As New System.Collections.Generic.List(Of String)
        lo_columns.AddRange(New String() {"pledgerid", "name", "address1", "address2", "address3", "address4", "country", "postcode", "telephone", "fax", "email", "balance", "lastinvoice", "currencycode", "closed", "(hash(upper(pledgerid))) as customsort"})
        Return lo_columns
    End Function

    Public Overrides Function GetTitle() As String
        Return "Purchase Ledger"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New ExchFromToImportItemSettings(Me.AppObject)
    End Function

    Public Function GetIntegrationItemSettings() As ExchFromToImportItemSettings
        Return CType(MyBase.GetIntegrationItemSettings(), ExchFromToImportItemSettings)
    End Function

    Protected Overrides Function GetConnectionModule() As WeldaVan.Database.ConnectionModule
        Return WeldaVan.Database.ConnectionModule.CommonData
    End Function

    Protected Overrides Function CanDeleteRow(ByVal ai_targetRow As Integer) As Boolean

        ' The pledger is considered only when the base check passes. A row already holding closed
        ' "1" is left alone; otherwise a parameterised update sets closed to 1 for this operating
        ' company and id, and the record stays in the table.
        If MyBase.CanDeleteRow(ai_targetRow) Then

            Dim ls_id As String
            Dim ls_closed As String
            ls_closed = Me.TargetReport.GetItem(ai_targetRow, "pledger_closed")

            If ls_closed <> "1" Then
                ls_id = Me.TargetReport.GetItem(ai_targetRow, "pledger_pledgerid")
                Dim ls_sql As String
                ls_sql = "update dba.pledger set closed = 1 where opco = ? and pledgerid = ?"
                Me.AppObject.GetConnectionFactory.GetConnectionManager.ExecuteNonQuery(ls_sql, New Object() {Me.OperatingCompany, ls_id})
            End If

        End If

    End Function

    Protected Overrides Function LoadSourceFromExchequer() As Long

        Dim ls_error As String
        Dim ll_returncode As Integer
        Dim ll_row As Integer
        Dim ll_count As Integer
        ll_count = 0

        Dim lo_pledger As Enterprise04.IAccount = Nothing
        Dim ll_periodused As Integer
        Dim ls_accountcode As String
        Dim ls_hashkey As String

        Try

            lo_pledger = ExchequerToolkit.Supplier
            ll_row = 0
            lo_pledger.Index = Enterprise04.TAccountIndex.accIdxCode
            Dim ll_yearused As Integer
            ll_yearused = ExchequerToolkit.SystemSetup.ssCurrentYear
            ll_periodused = ExchequerToolkit.SystemSetup.ssCurrentPeriod
            ' An empty supplier file shows a message and returns -1, and any other first-read
            ' error is thrown. The source has already been reset in both cases.
            ll_returncode = lo_pledger.GetFirst()
            Me.SourceReport.Reset()
            If ll_returncode <> 0 Then
                ls_error = ExchequerToolkit.LastErrorString
                If LCase(ls_error).Contains("end of file reached") Then
                    OnMessage("No purchase ledgers found in the Exchequer data.")
                Else
                    Throw New System.ApplicationException(ls_error)
                End If
                Return -1
            End If

            While ll_returncode = 0

                ls_accountcode = lo_pledger.acCode.Trim

                ' The range test comes before the stop check, so a stop request is noticed only on
                ' an in-range account.
                If Me.GetIntegrationItemSettings.IsValueInRange(ls_accountcode) Then

                    If Not Me.ScheduleItem Is Nothing AndAlso Me.ScheduleItem.StopRequested Then
                        Return 1
                    End If

                    ll_row = Me.SourceReport.InsertRow()
                    ' A row number below 1 is treated as a failed insert and aborts the load.
                    If ll_row < 1 Then Throw New System.ApplicationException("Error while inserting rows.")

                    ls_hashkey = WeldaVan.Import.ImportItem.HashString(UCase(ls_accountcode))
                    Me.SourceReport.SetItem(ll_row, "customsort", ls_hashkey)

                    Me.SourceReport.SetItem(ll_row, "pledger_pledgerid", ls_accountcode)

                    Me.SourceReport.SetItem(ll_row, "pledger_name", lo_pledger.acCompany)
                    ' A null or blank company name falls back to the untrimmed account code.
                    If Me.SourceReport.IsItemNull(ll_row, "pledger_name") OrElse Trim(Me.SourceReport.GetItem(ll_row, "pledger_name")) = "" Then
                        Me.SourceReport.SetItem(ll_row, "pledger_name", lo_pledger.acCode)
                    End If

                    Me.SourceReport.SetItem(ll_row, "pledger_address1", lo_pledger.acAddress.Street1)
                    Me.SourceReport.SetItem(ll_row, "pledger_address2", lo_pledger.acAddress.Street2)
                    Me.SourceReport.SetItem(ll_row, "pledger_address3", lo_pledger.acAddress.Town)
                    Me.SourceReport.SetItem(ll_row, "pledger_address4", lo_pledger.acAddress.County)
                    Me.SourceReport.SetItem(ll_row, "pledger_country", lo_pledger.acAddress.PostCode)

                    Me.SourceReport.SetItem(ll_row, "pledger_postcode", lo_pledger.acPostCode)
                    Me.SourceReport.SetItem(ll_row, "pledger_telephone", lo_pledger.acPhone)
                    Me.SourceReport.SetItem(ll_row, "pledger_fax", lo_pledger.acFax)
                    Me.SourceReport.SetItem(ll_row, "pledger_email", lo_pledger.acEmailAddr)

                    If lo_pledger.acAccStatus = Enterprise04.TAccountStatus.accClosed Then
                        Me.SourceReport.SetItem(ll_row, "pledger_closed", 1)
                    Else
                        Me.SourceReport.SetItem(ll_row, "pledger_closed", 0)
                    End If

                    ' The history object is pointed at period 100 plus the current period, with
                    ' year 0, before its balance is read. With current period 7 that is period
                    ' 107.
                    lo_pledger.acHistory.acPeriod = 100 + ll_periodused
                    lo_pledger.acHistory.acYear = 0
                    ' The balance is negated and scaled by 100, with halves rounded away from
                    ' zero: 12.345 gives -1234.5, stored as -1235, and -20.00 gives 2000.
                    Me.SourceReport.SetItem(ll_row, "pledger_balance", System.Math.Round(lo_pledger.acHistory.acBalance * -100, MidpointRounding.AwayFromZero))

                    Me.SourceReport.SetItemNull(ll_row, "pledger_lastinvoice")

                    Dim ls_currency As String
                    ls_currency = ExchequerToolkit.SystemSetup.ssCurrency(lo_pledger.acCurrency).scSymbol
                    ' A blank symbol, or one whose first character code is 156, is replaced by
                    ' "£".
                    If Trim(ls_currency) = "" OrElse Asc(ls_currency) = 156 Then ls_currency = "£"
                    Me.SourceReport.SetItem(ll_row, "pledger_currencycode", ls_currency)

                    ll_count += 1
                    MyBase.OnSourceRetrieved("Loading " & ll_count)
                    MyBase.OnSourceRowRetrieved(ll_count)

                End If

                ' GetNext runs for every account, in range or not, and the loop ends at the first
                ' non-zero code.
                ll_returncode = lo_pledger.GetNext()
            End While

            MyBase.OnSourceEndRetrieved(ll_count)
            Me.SourceReport.ResetUpdateStatus()

        Finally
            If Not lo_pledger Is Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lo_pledger)
                lo_pledger = Nothing
            End If
            GC.Collect()
        End Try

        ' Returns the row number from the last InsertRow, or 0 when no account was in range.
        Return ll_row

    End Function

End Class
