' Control that shows the progress of a ProcessListItem. SetIntegrationItem must be given a
' ProcessListItem, which is stored in a WithEvents field so the handlers below receive its events.
' Each handler may be raised off the UI thread, so it first re-invokes itself on the control's
' thread before touching rvSource or lblSourceRows, and passes any exception to the shared error
' handler. The source grid is bound and cleared only at maximum output verbosity, while the row
' label follows retrieval, row focus and completion.
Imports WeldaVan.Integration
Imports WeldaVan.UI
Imports WeldaVan.UI.DataWindow

Public Class ProcessListItemControl : Inherits WeldaVan.Integration.IntegrationItemControl

#Region "FIELDS"
    Private WithEvents io_processListItem As ProcessListItem
    Private ib_hasLoaded As Boolean = False
#End Region

#Region "METHODS"

    Public Overrides Sub SetIntegrationItem(ByVal ao_processListItem As WeldaVan.Integration.BatchIntegrationItem)
        ' TypeOf on Nothing is False, so a Nothing item throws here too, before the base class
        ' stores anything.
        If Not TypeOf ao_processListItem Is ProcessListItem Then
            Throw New InvalidOperationException("The integration item must be of type 'ImportItem' to use the ImportItemControl")
        End If
        MyBase.SetIntegrationItem(ao_processListItem)
        ' Assigning the WithEvents field attaches the handlers to this item and detaches them from
        ' any item held before.
        io_processListItem = DirectCast(ao_processListItem, ProcessListItem)
    End Sub
#End Region

#Region "EVENT HANDLERS"

    Private Sub io_processListItem_CleanupStarting(ByVal sender As Object, ByVal e As System.EventArgs) Handles io_processListItem.CleanupStarting
        Try
            ' Invoke runs this same handler synchronously on the UI thread with the same
            ' arguments; the Return keeps the body from also running on the calling thread.
            If InvokeRequired Then
                Dim ld_cleanup As EventHandler(Of EventArgs) = AddressOf io_processListItem_CleanupStarting
                Invoke(ld_cleanup, sender, e)
                Return
            End If
            If GetOutputVerbosity() = OutputVerbosity.MaximumOutput Then
                ' Unbinds the viewer, then resets and clears the DataWindow, matching the
                ' verbosity level at which SourceReportInitialised binds it.
                rvSource.SetDataStore(Nothing, True)
                rvSource.DataWindowControl.Reset()
                rvSource.DataWindowControl.Clear()
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub io_processListItem_ProcessingListFinished(ByVal sender As Object, ByVal e As System.EventArgs) Handles io_processListItem.ProcessingListFinished
        Try
            If InvokeRequired Then
                Dim ld_finished As EventHandler(Of EventArgs) = AddressOf io_processListItem_ProcessingListFinished
                Invoke(ld_finished, sender, e)
                Return
            End If
            lblSourceRows.Text = "Finished"
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub io_processListItem_SourceReportInitialised(ByVal sender As Object, ByVal e As System.EventArgs) Handles io_processListItem.SourceReportInitialised
        Try
            If InvokeRequired Then
                Dim ld_init As EventHandler(Of EventArgs) = AddressOf io_processListItem_SourceReportInitialised
                Invoke(ld_init, sender, e)
                Return
            End If

            If GetOutputVerbosity() = Integration.OutputVerbosity.MaximumOutput Then
                ' The grid shows the item's SourceReport only at maximum output, so lower
                ' verbosity settings leave it unbound.
                rvSource.SetDataStore(io_processListItem.SourceReport, True)
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub io_processListItem_SourceRetrieved(ByVal sender As Object, ByVal e As WeldaVan.Integration.StatusChangedEventArgs) Handles io_processListItem.SourceRetrieved
        Try
            If InvokeRequired Then
                Dim ld_retrieved As EventHandler(Of StatusChangedEventArgs) = AddressOf io_processListItem_SourceRetrieved
                Invoke(ld_retrieved, sender, e)
                Return
            End If
            lblSourceRows.Text = e.StatusText
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub io_processListItem_SourceRowFocusChanged(ByVal sender As Object, ByVal e As WeldaVan.DataWindow.RowFocusChangedEventArgs) Handles io_processListItem.SourceRowFocusChanged
        Try
            If InvokeRequired Then
                Dim ld_focusChanged As EventHandler(Of WeldaVan.DataWindow.RowFocusChangedEventArgs) = AddressOf io_processListItem_SourceRowFocusChanged
                Invoke(ld_focusChanged, sender, e)
                Return
            End If
            ' And evaluates both sides, so SourceReport must be set even when RowNumber is 0; row
            ' 5 of a non-empty report shows "Processing...5".
            If e.RowNumber > 0 And io_processListItem.SourceReport.RowCount > 0 Then
                lblSourceRows.Text = "Processing..." & e.RowNumber
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub ProcessListItemControl_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            ' Set once the control's Load event has fired.
            ib_hasLoaded = True
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
#End Region

End Class
