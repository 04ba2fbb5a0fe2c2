' Imports Exchequer job types, code and name, into zaccounts.exch_jc_job_type for the current
' operating company. LoadSourceFromExchequer walks the toolkit's job types in code order and
' writes one source row each, keyed by a hash of operating company and trimmed code. The target
' report computes the matching key in SQL, and both sides are paired on that key. Empty-ledger and
' licence failures go through the shared handlers on JobAnalysesImportItem.
Imports WeldaVan.DataWindow
Imports WeldaVan.Database
Imports Enterprise04

Public Class JobTypesImportItem
    Inherits ExchequerImportItem

    Public Sub New(appObject As App)
        MyBase.New(appObject)

        ' Rows are paired on the hashed customsort key rather than on the type code.
        SetTargetPrimaryKeys("customsort")
    End Sub

    Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function GetTitle() As String
        Return "Job Types"
    End Function

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        Return CType(GetSourceDataStoreFactory(), DataStoreFactory).GetUpdateableReport("zaccounts.exch_jc_job_type", GetSourceColumns)
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Dim ds As WeldaVan.DataWindow.DataStore = CType(GetTargetDataStoreFactory(), DataStoreFactory).GetUpdateableReport("zaccounts.exch_jc_job_type", GetTargetColumns, Nothing, Nothing, "customsort")
        ' Quotes in the operating company are doubled so the filter stays a single SQL literal.
        ds.AddSelectCriteria(String.Format("opco = '{0}'", Replace(OperatingCompany, "'", "''")))
        Return ds
    End Function

    Protected Overrides Function GetConnectionModule() As ConnectionModule
        Return ConnectionModule.Default
    End Function

    ''' <summary>
    ''' Returns the last inserted row number, which equals the types loaded after Reset, or -1 from
    ''' the shared handlers.
    ''' </summary>
    Protected Overrides Function LoadSourceFromExchequer() As Long
        Dim IRow As Integer
        Dim stResult As Integer
        Dim rowCount As Integer = 0

        Dim IJT As IJobType2 = Nothing

        Try
            IJT = ExchequerToolkit.JobCosting.JobType
            IRow = 0
            ExchequerToolkit.SystemSetup.Refresh()
            SourceReport.Reset()
            IJT.Index = TJobTypeIndex.jtIdxCode

            stResult = IJT.GetFirst
            If stResult = 0 Then
                Do While (stResult = 0) AndAlso (ScheduleItem Is Nothing OrElse ScheduleItem.StopRequested = False)
                    IRow = SourceReport.InsertRow()
                    If IRow < 1 Then
                        Throw New ApplicationException("Error while inserting rows.")
                    End If

                    Dim stCode As String = Trim(IJT.jtCode)
                    ' The code is trimmed but not upper-cased here, which matches the target
                    ' expression hash(string(opco_code, code)) that also leaves case alone.
                    SourceReport.SetItem(IRow, "customsort", HashString(OperatingCompany & stCode))
                    SourceReport.SetItem(IRow, "exch_jc_job_type_code", stCode)
                    Dim myJTName As String = Trim(IJT.jtName)


                    ' A blank name falls back to the code, so code INST with no name is stored as
                    ' INST.
                    If myJTName = "" Then myJTName = stCode

                    SourceReport.SetItem(IRow, "exch_jc_job_type_description", myJTName)

                    rowCount += 1
                    stResult = IJT.GetNext()
                Loop
                OnSourceEndRetrieved(Me, New Sybase.DataWindow.EndRetrieveEventArgs(rowCount))
            Else
                ' A nonzero GetFirst status goes to the shared handler. End of file becomes a
                ' message and -1, and any other error is thrown.
                Return JobAnalysesImportItem.HandleJobError(Me, ExchequerToolkit.LastErrorString)
            End If
            SourceReport.ResetUpdateStatus()
            Return IRow
        Catch ex As Exception
            Return JobAnalysesImportItem.HandleJobException(Me, ex)
        Finally
            ' The COM wrapper is released in every outcome, including the early return above.
            If Not IJT Is Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(IJT)
            End If
            GC.Collect()
        End Try
    End Function

    Private Shared Function GetSourceColumns() As System.Collections.Generic.List(Of String)
        Dim columns As New System.Collections.Generic.List(Of String)
        columns.AddRange(GetColumns)
        columns.Add("(space(32)) as customsort")
        Return columns
    End Function

    Private Shared Function GetTargetColumns() As System.Collections.Generic.List(Of String)
        Dim columns As New System.Collections.Generic.List(Of String) From {"opco_code"}
        columns.AddRange(GetColumns)
        ' The target computes customsort from the stored opco_code and code, to pair with the
        ' source's HashString of operating company plus trimmed code.
        columns.Add("(hash(string(opco_code, code))) as customsort")
        Return columns
    End Function

    Private Shared Function GetColumns() As System.Collections.Generic.List(Of String)
        Dim columns As New System.Collections.Generic.List(Of String)
        columns.AddRange(
            New String() {
                "code", "description", "cataloguecode"
            }
        )
        Return columns
    End Function
End Class
