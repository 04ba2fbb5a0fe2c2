' Hosts the results viewer for a basic report search and relays its events to the owning search.
' When the control loads, SetReport binds the report held by BasicReportSearchType to rvResults
' and, unless the search is a quick search, asks the parent to run the search straight away.
' Retrieval end and retrieval failure both end in Parent.SearchFinished, with the failure path
' recording the exception first. A change of focused row passes that row's drill-down value on as
' the selected record.
Imports WeldaVan
Imports WeldaVan.UI.DataWindow
Imports Sybase.DataWindow

Namespace CRM.Search.Controls
Public Class BasicReportSearchTypeControl
    Inherits SearchTypeControl

    Dim _loaded As Boolean

#Region " Base Class Implementations "
    Public Sub New()
        MyBase.New()
        InitializeComponent()

        rvResults.DataWindowControl.BorderStyle = DataWindowBorderStyle.None
        rvResults.CompatibilityName = "dw_list"
        rvResults.DataWindowControl.SetRetrieveOffload(True)
    End Sub

    Public Function GetSearchType() As BasicReportSearchType
        Return MyBase.GetSearchType
    End Function

    Public Overrides Sub Initialise()
        MyBase.Initialise()
    End Sub

    Public Overrides Sub Cleanup()
    End Sub

    Public Overrides Function GetCurrentRow() As Integer
        Return rvResults.CurrentRow
    End Function

    Public Overrides Sub SelectRow(row As Integer, selected As Boolean)
        rvResults.SelectRow(row, selected)
    End Sub

    Public Overrides Sub PerformSelectAll()
        ' Row 0 addresses every row in a DataWindow, so this selects all rows; PerformSelectNone
        ' uses the same form to clear them.
        rvResults.SelectRow(0, True)
    End Sub

    Public Overrides Sub PerformSelectNone()
        rvResults.SelectRow(0, False)
    End Sub

    Public Overrides Function DrillDown() As Integer
        ' Rows are 1-based, so a current row of 0 or less means no row is focused; the method then
        ' returns -1, and it returns 1 once a drill-down has run.
        If GetCurrentRow() > 0 Then
            If GetMultiSelect() Then
                ' With multi-select on, every selected row is drilled into together rather than
                ' only the focused one.
                rvResults.DataWindowControl.DrillDownService.DoDrillDown(rvResults.DataWindowControl.GetSelectedRows.Select(Function(r) CInt(r)).ToArray)
            Else
                rvResults.DataWindowControl.DrillDownService.DoDrillDown(GetCurrentRow)
            End If

            Return 1
        Else
            Return -1
        End If

    End Function

    Public Overrides Function GetMultiSelect() As Boolean
        Return rvResults.DataWindowControl.allowselectmultiplerows
    End Function

    Public Overrides Sub SetMultiSelect(enabled As Boolean)
        rvResults.DataWindowControl.allowselectmultiplerows = enabled
    End Sub

#End Region

#Region " Form Related Stuff "
    'When form has loaded
    Private Sub BasicReportSearchTypeControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Set before SetReport, which does nothing until this flag is True.
            _loaded = True
            SetReport()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
#End Region

    Friend Overrides Sub PrepareForSearchOffload()
        MyBase.PrepareForSearchOffload()

        rvResults.DataWindowControl.ShareDataOff()
    End Sub

    Public Function GetResultsReportViewer() As UI.DataWindow.ReportViewer
        Return rvResults
    End Function

    Private Sub SetReport()
        If _loaded Then
            OnArgumentsLoaded()

            rvResults.SetDataStore(GetSearchType.GetReport, False)

            ' For a normal search, this starts retrieval as soon as the form loads, without
            ' waiting for user input.
            If Not GetSearchType.GetCustomSearch.QuickSearch Then 'If quick search performed search is called by searchControl.vb
                GetSearchType.Parent.PerformSearch()
            End If
        End If
    End Sub

    Private Sub rvResults_EndRetrieve(sender As Object, e As Sybase.DataWindow.EndRetrieveEventArgs) Handles rvResults.EndRetrieve
        Try
            GetSearchType.Parent.SearchFinished()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub rvResults_FailedRetrieve(sender As Object, e As IO.ErrorEventArgs) Handles rvResults.FailedRetrieve
        ' The error is recorded before SearchFinished so that the parent already holds it when the
        ' search is reported done.
        GetSearchType.Parent.SetErrorLoading(e.GetException())
        GetSearchType.Parent.SearchFinished()
    End Sub

    Private Sub rvResults_RowFocusChanged(sender As Object, e As Sybase.DataWindow.RowFocusChangedEventArgs) Handles rvResults.RowFocusChanged
        Try
            GetParent.OnSelectedRecordChanged(sender, New SelectedRecordChangedEventArgs With {.SelectedRecord = rvResults.DrillDownService.GetDrillDownValue(rvResults.CurrentRow)})
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
End Class
End Namespace
