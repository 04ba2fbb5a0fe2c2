' Imports Exchequer jobs into zaccounts.exch_jc_job. Before the standard source-to-target run,
' Start pushes locally held jobs to Exchequer through JobFactory, with the toolkit connected
' around both steps. Rows are matched on customsort. The source sets it in .NET from the operating
' company plus the trimmed, upper-cased job code, and the target computes it in SQL from opco_code
' and upper(trim(code)). An optional custom From/To code range limits both sides. It filters the
' target in SQL and bounds the source with a keyed start and an in-range check that ends the walk.
Imports WeldaVan.DataWindow
Imports WeldaVan.Database
Imports WeldaVan.Import
Imports Enterprise04

Public Class JobImportItem
    Inherits ExchequerImportItem

    ''' <summary>
    ''' Log section handed to the currency and date converters used while loading jobs.
    ''' </summary>
    Friend Const LOG_SECTION As String = "jobimportitem"

    Public Sub New(appObject As App)
        MyBase.New(appObject)

        ' Rows are paired on the hashed customsort key rather than on the raw job code.
        SetTargetPrimaryKeys("customsort")
    End Sub

    ''' <summary>
    ''' Returns True. The target report is requested with customsort as its last argument, and
    ''' source rows carry the same key.
    ''' </summary>
    Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function GetTitle() As String
        Return "Jobs"
    End Function

    ''' <summary>
    ''' The connection is opened before the offline sync and the base import. CloseToolkit in
    ''' Finally runs even if either of them throws.
    ''' </summary>
    Public Overrides Sub Start()
        ConnectExchequerTransaction()
        Try
            SyncOfflineJobs()
            MyBase.Start()
        Finally
            CloseToolkit()
        End Try
    End Sub

    ''' <summary>
    ''' Reads local jobs for this operating company, excluding the SYSTEM catalogue, and creates or
    ''' updates each one through JobFactory.
    ''' </summary>
    Private Sub SyncOfflineJobs()
        OnSourceRetrieved("Checking for offline jobs...")

        Dim facJob As New JobFactory(AppObject)

        Dim ds As DataStore
        ds = facJob.GetNewJobDataStore()
        ds.AddSelectCriteria($"opco_code = '{Replace(OperatingCompany, "'", "''")}'")
        ds.AddSelectCriteria("cataloguecode <> 'SYSTEM'")
        ds.Retrieve()

        Dim lngCount As Integer = ds.RowCount
        ' DataStore rows are 1-based. With no rows, the loop body never runs.
        For i As Integer = 1 To lngCount
            Try
                OnSourceRetrieved($"Creating offline job {ds.GetItem(i, "exch_jc_job_code")}...")
                facJob.CreateOrUpdateJob(ds, i)
            Catch ex As Exception
                ' A failure on one job is reported and the loop moves on to the next row, so one
                ' bad job does not stop the sync or the import.
                OnError(ex)
            End Try
        Next
    End Sub

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        ' The source column list carries a 32-space customsort placeholder that
        ' LoadSourceFromExchequer fills for each row.
        Return CType(GetSourceDataStoreFactory(), Import.DataStoreFactory).GetUpdateableReport("zaccounts.exch_jc_job", GetSourceColumns)
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Dim ds As WeldaVan.DataWindow.DataStore = CType(GetTargetDataStoreFactory(), Import.DataStoreFactory).GetUpdateableReport("zaccounts.exch_jc_job", GetTargetColumns, Nothing, Nothing, "customsort")

        ' The custom range is inclusive at both ends and compared as strings, e.g. From A100 and
        ' To A199 give code >= 'A100' and code <= 'A199'.
        If GetIntegrationItemSettings.RangeType = Import.RangeType.Custom Then
            Dim strSelectCriteria As String = String.Format("code >= '{0}' and code <= '{1}'", Replace(GetIntegrationItemSettings.From, "'", "''"), Replace(GetIntegrationItemSettings.To, "'", "''"))
            ds.AddSelectCriteria(strSelectCriteria)
        End If

        Return ds
    End Function

    Protected Overrides Function GetConnectionModule() As ConnectionModule
        Return ConnectionModule.Default
    End Function

    ''' <summary>
    ''' Supplies the From/To settings type. GetIntegrationItemSettings casts the base settings back
    ''' to that type to reach RangeType, From, To and IsValueInRange.
    ''' </summary>
    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New ExchFromToImportItemSettings(AppObject)
    End Function

    Function GetIntegrationItemSettings() As ExchFromToImportItemSettings
        Return DirectCast(MyBase.GetIntegrationItemSettings(), ExchFromToImportItemSettings)
    End Function

    ''' <summary>
    ''' Returns the number of the last inserted row, which equals the rows loaded after Reset, or -1
    ''' when a shared handler turns the failure into a message.
    ''' </summary>
    Protected Overrides Function LoadSourceFromExchequer() As Long

        Dim lngDestinationRow As Integer
        Dim stResult As Integer
        Dim lngRowCount As Integer = 0

        Dim IJC As IJob7 = Nothing
        Dim CurrConverter As New CurrencyConverter(ExchequerToolkit, Me, LOG_SECTION)

        Try
            IJC = ExchequerToolkit.JobCosting.Job
            lngDestinationRow = 0
            ExchequerToolkit.SystemSetup.Refresh()
            SourceReport.Reset()
            IJC.Index = TJobIndex.jrIdxCode

            ' With a custom range, reading starts at the first job whose code is at or after From
            ' on the code index. Otherwise it starts at the first job.
            If GetIntegrationItemSettings.RangeType = RangeType.Custom Then
                stResult = IJC.GetGreaterThanOrEqual(IJC.BuildCodeIndex(GetIntegrationItemSettings.From))
            Else
                stResult = IJC.GetFirst()
            End If

            Dim DC As New DateConverter(ExchequerToolkit, Me, LOG_SECTION, AppObject)

            If stResult = 0 Then

                Dim report As WeldaVan.DataWindow.DataStore = SourceReport
                Do While (stResult = 0) AndAlso (ScheduleItem Is Nothing OrElse ScheduleItem.StopRequested = False)
                    With report

                        ' Trimming and upper-casing mirror the target's upper(trim(code)), so "
                        ' j001 " becomes J001 on both sides.
                        Dim strJobCode As String = IJC.jrCode.Trim.ToUpperInvariant

                        ' Jobs arrive in code order, so the first code that IsValueInRange rejects
                        ' ends the whole walk rather than being skipped.
                        If GetIntegrationItemSettings.IsValueInRange(strJobCode) = False Then
                            Exit Do
                        End If

                        lngDestinationRow = SourceReport.InsertRow()
                        If lngDestinationRow < 1 Then
                            Throw New ApplicationException("Error while inserting rows.")
                        End If

                        ' The key is HashString over operating company followed by job code, set
                        ' beside the target's hash(string(opco_code, upper(trim(code)))).
                        .SetItem(lngDestinationRow, "customsort", ImportItem.HashString(OperatingCompany & strJobCode))
                        .SetItem(lngDestinationRow, "exch_jc_job_code", strJobCode)
                        If Trim(IJC.jrDesc) <> "" Then
                            .SetItem(lngDestinationRow, "exch_jc_job_description", IJC.jrDesc.Trim())
                        Else
                            .SetItem(lngDestinationRow, "exch_jc_job_description", strJobCode)
                        End If
                        ' The helper stores a null only for a Nothing value. An empty string is
                        ' stored as an empty string.
                        SetItemTrimmedOrNull(report, lngDestinationRow, "exch_jc_job_parent_code", IJC.jrParent)
                        SetItemTrimmedOrNull(report, lngDestinationRow, "exch_jc_job_alt_code", IJC.jrAltCode)
                        SetItemTrimmedOrNull(report, lngDestinationRow, "exch_jc_job_contact", IJC.jrContact)
                        SetItemTrimmedOrNull(report, lngDestinationRow, "exch_jc_job_manager", IJC.jrManager)
                        ' The completed flag is stored as the text "1" or "0".
                        .SetItem(lngDestinationRow, "exch_jc_job_completed", If(IJC.jrCompleted, "1", "0"))
                        ' A date is written only when the converter returns one. Otherwise the
                        ' column keeps whatever InsertRow gave it.
                        Dim startDate = DC.GetDateOrNull(IJC.jrStartDate)
                        If startDate IsNot Nothing Then
                            .SetItemDateTime(lngDestinationRow, "exch_jc_job_start_date", startDate.Value)
                        End If
                        Dim endDate = DC.GetDateOrNull(IJC.jrEndDate)
                        If endDate IsNot Nothing Then
                            .SetItemDateTime(lngDestinationRow, "exch_jc_job_end_date", endDate.Value)
                        End If
                        Dim revisedEndDate = DC.GetDateOrNull(IJC.jrRevisedEndDate)
                        If revisedEndDate IsNot Nothing Then
                            .SetItemDateTime(lngDestinationRow, "exch_jc_job_revised_end_date", revisedEndDate.Value)
                        End If
                        .SetItem(lngDestinationRow, "exch_jc_job_type", CType(IJC.jrType, String))
                        SetItemTrimmedOrNull(report, lngDestinationRow, "exch_jc_job_type_code", IJC.jrJobType)
                        .SetItem(lngDestinationRow, "exch_jc_job_charge_type", CType(IJC.jrChargeType, String))
                        SetItemTrimmedOrNull(report, lngDestinationRow, "exch_jc_job_sor_number", IJC.jrSORNumber)
                        ' The price is scaled to hundredths and converted to Integer, so 19.99 is
                        ' stored as 1999. Prices above about 21,474,836.47 overflow, and the
                        ' exception ends the load through the Catch.
                        .SetItem(lngDestinationRow, "exch_jc_job_quoted_price", CStr(CType(IJC.jrQuotePrice * (10 ^ 2), Integer)))
                        Dim quoteCurrCode = CurrConverter.Exch_currencyNo_to_ps_currencyCode(IJC.jrQuotePriceCurr)
                        .SetItem(lngDestinationRow, "exch_jc_job_quotedcurr", quoteCurrCode)
                        ' The decimals column is fixed at 2, matching the scaling by 10 ^ 2 above.
                        .SetItem(lngDestinationRow, "exch_jc_job_quotedcurrdec", CStr(2))
                        SetItemTrimmedOrNull(report, lngDestinationRow, "exch_jc_job_qs_code", IJC.jrQSCode)
                        .SetItem(lngDestinationRow, "exch_jc_job_status", CType(IJC.jrStatus, String))
                        ' NOTE: IJC.jrCCDept not currently supported
                        Dim acCode = Trim(IJC.jrAcCode).ToUpperInvariant
                        ' A blank account code leaves both ledger columns unset. A code found as a
                        ' customer goes to the sales ledger column, and any other code, including
                        ' one found nowhere, goes to the purchase ledger column.
                        If acCode <> "" Then
                            If ExchequerToolkit.Customer.GetEqual(ExchequerToolkit.Customer.BuildCodeIndex(acCode)) = 0 Then
                                .SetItem(lngDestinationRow, "exch_jc_job_sledger_code", acCode)
                            Else
                                .SetItem(lngDestinationRow, "exch_jc_job_pledger_code", acCode)
                            End If
                        End If

                        ' User fields are copied as returned, without the trimming applied to the
                        ' other text fields.
                        .SetItem(lngDestinationRow, "exch_jc_job_udf1", IJC.jrUserField1)
                        .SetItem(lngDestinationRow, "exch_jc_job_udf2", IJC.jrUserField2)
                        .SetItem(lngDestinationRow, "exch_jc_job_udf3", IJC.jrUserField3)
                        .SetItem(lngDestinationRow, "exch_jc_job_udf4", IJC.jrUserField4)
                        .SetItem(lngDestinationRow, "exch_jc_job_udf5", IJC.jrUserField5)
                        .SetItem(lngDestinationRow, "exch_jc_job_udf6", IJC.jrUserField6)
                        .SetItem(lngDestinationRow, "exch_jc_job_udf7", IJC.jrUserField7)
                        .SetItem(lngDestinationRow, "exch_jc_job_udf8", IJC.jrUserField8)
                        .SetItem(lngDestinationRow, "exch_jc_job_udf9", IJC.jrUserField9)
                        .SetItem(lngDestinationRow, "exch_jc_job_udf10", IJC.jrUserField10)
                        GC.Collect()

                        lngRowCount += 1
                        ' Progress text and the row-count event are raised for every row, not only
                        ' at the end.
                        OnSourceRetrieved("Loading " & lngRowCount.ToString)
                        OnSourceRowRetrieved(lngRowCount)
                        stResult = IJC.GetNext()
                    End With
                Loop
                OnSourceEndRetrieved(Me, New Sybase.DataWindow.EndRetrieveEventArgs(lngRowCount))
            Else
                Return JobAnalysesImportItem.HandleJobError(Me, ExchequerToolkit.LastErrorString)
            End If
            SourceReport.ResetUpdateStatus()
            Return lngDestinationRow
        Catch ex As Exception
            Return JobAnalysesImportItem.HandleJobException(Me, ex)
        Finally
            If Not IJC Is Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(IJC)
            End If
            GC.Collect()
        End Try
    End Function

    ''' <summary>
    ''' Writes a trimmed string, or null when the toolkit value is Nothing.
    ''' </summary>
    Private Shared Sub SetItemTrimmedOrNull(ds As Sybase.DataWindow.DataStore,
                                            row As Integer,
                                            column As String,
                                            value As String)
        If value IsNot Nothing Then
            ds.SetItemString(row, column, value.Trim())
        Else
            ds.SetItemNull(row, column)
        End If
    End Sub

    Private Shared Function GetSourceColumns() As System.Collections.Generic.List(Of String)
        Dim columns As New System.Collections.Generic.List(Of String)
        columns.AddRange(GetColumns)
        columns.Add("(space(32)) as customsort")
        Return columns
    End Function

    ''' <summary>
    ''' opco_code is put first on the target only, and customsort is computed there in SQL instead
    ''' of using the source's placeholder.
    ''' </summary>
    Private Shared Function GetTargetColumns() As System.Collections.Generic.List(Of String)
        Dim columns As New System.Collections.Generic.List(Of String) From {"opco_code"}
        columns.AddRange(GetColumns)
        columns.Add("(hash(string(opco_code, upper(trim(code))))) as customsort")
        Return columns
    End Function

    ''' <summary>
    ''' Shared by source and target. Columns such as cost_centre and statusflag are in the list but
    ''' receive no value in LoadSourceFromExchequer.
    ''' </summary>
    Private Shared Function GetColumns() As System.Collections.Generic.List(Of String)
        Dim columns As New System.Collections.Generic.List(Of String)
        columns.AddRange(
            New String() {
                "code", "description", "parent_code", "alt_code", "contact", "manager", "completed",
                "start_date", "end_date", "revised_end_date", "type_code", "type",
                "charge_type", "sor_number", "quoted_price", "quotedcurr", "qs_code", "status",
                "cost_centre", "sledger_code", "pledger_code",
                "udf1", "udf2", "udf3", "udf4", "udf5", "udf6", "udf7", "udf8", "udf9", "udf10",
                "cataloguecode", "statusflag", "quotedcurrdec"
            }
        )
        Return columns
    End Function
End Class
