' Copies Exchequer job-costing analysis codes into a source DataStore over
' zaccounts.exch_jc_analysis, and compares it with a target DataStore over the same table that is
' filtered to the current operating company. LoadSourceFromExchequer walks the toolkit's analysis
' records in code order and writes one source row per record. It then raises the end-retrieved
' event and clears the rows' update flags. The shared HandleJobError and HandleJobException turn
' an empty job ledger or an unlicensed job-costing module into a message and a -1 result.
' JobImportItem and JobTypesImportItem use these two helpers as well.
Imports WeldaVan.DataWindow
Imports Enterprise04
Imports WeldaVan.Database

Public Class JobAnalysesImportItem
    Inherits ExchequerImportItem

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetTitle() As String
        Return "Job Analyses"
    End Function

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        ' Source and target use the same column list, because both GetSourceColumns and
        ' GetTargetColumns copy GetColumns.
        Return CType(GetSourceDataStoreFactory(), DataStoreFactory).GetUpdateableReport("zaccounts.exch_jc_analysis", GetSourceColumns)
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Dim ds As WeldaVan.DataWindow.DataStore = CType(GetTargetDataStoreFactory(), DataStoreFactory).GetUpdateableReport("zaccounts.exch_jc_analysis", GetTargetColumns())
        ' Single quotes are doubled so the operating company stays inside the SQL literal, e.g.
        ' O'Neil becomes 'O''Neil'.
        ds.AddSelectCriteria(String.Format("opco = '{0}'", Replace(OperatingCompany, "'", "''")))
        Return ds
    End Function

    Protected Overrides Function GetConnectionModule() As ConnectionModule
        Return ConnectionModule.Job
    End Function

    ''' <summary>
    ''' Returns the number of the last inserted row. After Reset this equals the rows loaded. It is
    ''' 0 if a stop was requested before the first row, and -1 when a handler turns the failure into
    ''' a message.
    ''' </summary>
    Protected Overrides Function LoadSourceFromExchequer() As Long
        Dim IRow As Integer
        Dim stResult As Integer
        Dim rowCount As Integer
        Dim myAnalCode As String
        Dim myAnalDesc As String
        Dim IJA As IJobAnalysis3 = Nothing

        Try
            IJA = ExchequerToolkit.JobCosting.JobAnalysis
            IRow = 0
            ExchequerToolkit.SystemSetup.Refresh()
            SourceReport.Reset()
            ' Indexing by code makes GetFirst and GetNext return records in code order.
            IJA.Index = TJobAnalysisIndex.anIdxCode

            ' A nonzero status from GetFirst means no row was read, and the toolkit's last error
            ' text decides what happens in HandleJobError.
            stResult = IJA.GetFirst
            rowCount = 0
            If stResult = 0 Then
                ' Any nonzero GetNext status ends the loop, as does a stop request from the
                ' schedule item. With no schedule item, it runs to the end of the data.
                Do While (stResult = 0) AndAlso (ScheduleItem Is Nothing OrElse ScheduleItem.StopRequested = False)
                    IRow = SourceReport.InsertRow()
                    If IRow < 1 Then
                        Throw New ApplicationException("Error while inserting rows.")
                    End If

                    myAnalCode = Trim(IJA.anCode)
                    SourceReport.SetItem(IRow, "exch_jc_analysis_code", myAnalCode)
                    myAnalDesc = Trim(IJA.anDescription)


                    ' A blank description falls back to the code, so a code LAB with no
                    ' description is stored as LAB twice.
                    If myAnalDesc = "" Then myAnalDesc = myAnalCode

                    SourceReport.SetItem(IRow, "exch_jc_analysis_description", myAnalDesc)
                    SourceReport.SetItem(IRow, "exch_jc_analysis_type", CType(IJA.anType, String))
                    SourceReport.SetItem(IRow, "exch_jc_analysis_line_type", CType(IJA.anLineType, String))

                    ' Ledger numbers of 0 or below are stored as null rather than as the text "0".
                    If IJA.anPandLGL > 0 Then
                        SourceReport.SetItem(IRow, "exch_jc_analysis_pnl_ledger_code", CType(IJA.anPandLGL, String))
                    Else
                        SourceReport.SetItemNull(IRow, "exch_jc_analysis_pnl_ledger_code")
                    End If

                    If IJA.anWIPGL > 0 Then
                        SourceReport.SetItem(IRow, "exch_jc_analysis_wip_ledger_code", CType(IJA.anWIPGL, String))
                    Else
                        SourceReport.SetItemNull(IRow, "exch_jc_analysis_wip_ledger_code")
                    End If

                    rowCount += 1
                    stResult = IJA.GetNext()
                Loop
                OnSourceEndRetrieved(Me, New Sybase.DataWindow.EndRetrieveEventArgs(rowCount))
            Else
                Return HandleJobError(Me, ExchequerToolkit.LastErrorString)
            End If
            ' Clearing update status makes the freshly loaded rows count as unchanged retrieved
            ' data rather than pending inserts.
            SourceReport.ResetUpdateStatus()
            Return IRow
        Catch ex As Exception
            Return HandleJobException(Me, ex)
        Finally
            ' Releasing the COM wrapper in Finally frees the toolkit object on success, on the
            ' early return and on exceptions alike.
            If Not IJA Is Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(IJA)
            End If
            GC.Collect()
        End Try
    End Function

    ''' <summary>
    ''' Matches case-insensitively: any error text containing "end of file reached" becomes a
    ''' message and -1, and any other text is thrown as an ApplicationException.
    ''' </summary>
    Public Shared Function HandleJobError(ByRef ImportItem As ExchequerImportItem, ByVal ErrorMsg As String) As Long
        If LCase(ErrorMsg).Contains("end of file reached") Then
            ImportItem.OnMessage("No records found in the Exchequer data for job analysis codes.")
            Return -1
        Else
            Throw New ApplicationException(ErrorMsg)
        End If
    End Function

    ''' <summary>
    ''' An ApplicationException thrown by HandleJobError or by a failed InsertRow inside the load's
    ''' Try also lands here. It is rethrown with the same message unless it is the job-costing
    ''' licence error, which becomes a message and -1.
    ''' </summary>
    Public Shared Function HandleJobException(ByRef ImportItem As ExchequerImportItem, ex As Exception) As Long
        If LCase(ex.Message).Contains("this installation of exchequer is not licenced for job costing") Then
            ImportItem.OnMessage(ex.Message)
            Return -1
        Else
            Throw New ApplicationException(ex.Message)
        End If
    End Function

    Private Shared Function GetSourceColumns() As System.Collections.Generic.List(Of String)
        Dim columns As New System.Collections.Generic.List(Of String)
        columns.AddRange(GetColumns)
        Return columns
    End Function

    Private Shared Function GetTargetColumns() As System.Collections.Generic.List(Of String)
        Dim columns As New System.Collections.Generic.List(Of String)
        columns.AddRange(GetColumns)
        Return columns
    End Function

    ''' <summary>
    ''' Each call builds a new list, so callers can append to it without affecting other reports.
    ''' </summary>
    Private Shared Function GetColumns() As System.Collections.Generic.List(Of String)
        Dim columns As New System.Collections.Generic.List(Of String)
        columns.AddRange(
            New String() {
                "opco_code", "code", "description", "type",
                "line_type", "pnl_ledger_code", "wip_ledger_code",
                "cataloguecode"
            }
        )
        Return columns
    End Function
End Class
