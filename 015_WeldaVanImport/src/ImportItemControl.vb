' A user control that shows an import item's progress in two report viewers (source and target)
' and two row-count labels. SetIntegrationItem must be given an ImportItem, which it stores in a
' WithEvents field so that the item's events reach the handlers below. Each handler first moves
' itself onto the UI thread, then updates the viewer or label for its side. The viewers are bound
' to the item's reports, scrolled and later unbound only when the output verbosity is Verbose,
' while the labels are updated at any verbosity.
Imports WeldaVan.Database
Imports WeldaVan.Integration
Imports WeldaVan.DataWindow
Imports WeldaVan.UI

Public Class ImportItemControl
    Inherits IntegrationItemControl
    ''' <summary>
    ''' Assigning this WithEvents field attaches every Handles clause below to the item, and
    ''' assigning another item moves them to that item.
    ''' </summary>
    Private WithEvents io_importItem As ImportItem
    Private ib_hasLoaded As Boolean = False

    ''' <summary>
    ''' Any item that is not an ImportItem is rejected before the base stores it, so after a
    ''' successful call the base item and io_importItem are the same object.
    ''' </summary>
    Public Overrides Sub SetIntegrationItem(ao_importItem As WeldaVan.Integration.BatchIntegrationItem)
        'Verify type
        If Not TypeOf ao_importItem Is ImportItem Then
            Throw New InvalidOperationException("The integration item must be of type 'ImportItem' to use the ImportItemControl")
        End If

        MyBase.SetIntegrationItem(ao_importItem)
        io_importItem = CType(ao_importItem, ImportItem)
    End Sub

    ''' <summary>
    ''' Does nothing until the Load handler has set ib_hasLoaded, and outside the designer it turns
    ''' off styling on both viewers.
    ''' </summary>
    Private Sub LoadImportControl()
        If ib_hasLoaded Then

            If DesignMode Then

            Else

                rvSource.StylesEnabled = False
                rvTarget.StylesEnabled = False
            End If

        End If
    End Sub

    Private Sub io_importItem_CleanupStarting(sender As Object, e As EventArgs) Handles io_importItem.CleanupStarting
        ' Events may be raised on a worker thread, so the handler re-invokes itself on the UI
        ' thread through Invoke, which waits for it to finish, and then returns.
        If Me.InvokeRequired Then
            Dim d As New EventHandler(Of EventArgs)(AddressOf io_importItem_CleanupStarting)
            Me.Invoke(d, New Object() {sender, e})
            Return
        End If

        Dim li_verbosity As Integration.OutputVerbosity
        li_verbosity = GetOutputVerbosity()

        ' The viewers are bound to the reports only in Verbose mode, so they are only detached
        ' here in that mode, and each is detached before its control is reset and cleared.
        If li_verbosity = Integration.OutputVerbosity.Verbose Then
            rvSource.SetDataStore(Nothing, False)
            rvTarget.SetDataStore(Nothing, False)
            rvSource.DataWindowControl.Reset()
            rvTarget.DataWindowControl.Reset()
            rvSource.DataWindowControl.Clear()
            rvTarget.DataWindowControl.Clear()
        End If
    End Sub

	Private Sub io_importItem_SourceReportInitialised(ByVal sender As Object, ByVal e As System.EventArgs) Handles io_importItem.SourceReportInitialised
		Try
			If Me.InvokeRequired Then
				Dim d As New EventHandler(Of EventArgs)(AddressOf io_importItem_SourceReportInitialised)
				Me.Invoke(d, New Object() {sender, e})

			Else
				If GetOutputVerbosity() = Integration.OutputVerbosity.Verbose Then
					' Binds the source viewer to the item's report so its rows show while the
					' import runs.
					rvSource.SetDataStore(io_importItem.SourceReport, True)
				End If

			End If

		Catch ex As Exception
			UI.ErrorHandler.ExceptionManager.HandleError(ex)

		End Try
	End Sub

    Private Sub io_importItem_SourceRetrieved(ByVal sender As Object, ByVal e As StatusChangedEventArgs) Handles io_importItem.SourceRetrieved
        Try
            If Me.InvokeRequired Then
                Dim d As New EventHandler(Of StatusChangedEventArgs)(AddressOf io_importItem_SourceRetrieved)
                Me.Invoke(d, New Object() {sender, e})

            Else
                ' The label takes the item's status text, and DoEvents handles pending messages so
                ' the label repaints during a long retrieval.
                lblSourceRows.Text = e.StatusText
                Application.DoEvents()
            End If

        Catch ex As Exception
            ' When there is an inner exception, it is passed to the handler first and then the
            ' exception that wraps it.
            If ex.InnerException IsNot Nothing Then
                UI.ErrorHandler.ExceptionManager.HandleError(ex.InnerException)
            End If
            UI.ErrorHandler.ExceptionManager.HandleError(ex)

        End Try
    End Sub

    Private Sub io_importItem_SourceRowFocusChanged(sender As Object, e As WeldaVan.DataWindow.RowFocusChangedEventArgs) Handles io_importItem.SourceRowFocusChanged
        Try
            If Me.InvokeRequired Then
                Dim d As New EventHandler(Of RowFocusChangedEventArgs)(AddressOf io_importItem_SourceRowFocusChanged)
                Me.Invoke(d, New Object() {sender, e})
            Else
                ' With row 3 of 40, the viewer scrolls to row 3 when Verbose and the label reads
                ' "3/40", while a row of 0 or an empty report leaves the label as it was.
                If e.RowNumber > 0 And io_importItem.SourceReport.RowCount > 0 Then
                    If GetOutputVerbosity() = Integration.OutputVerbosity.Verbose Then
                        Me.rvSource.DataWindowControl.ScrollToRow(e.RowNumber)
                    End If
                    Me.lblSourceRows.Text = e.RowNumber & "/" & io_importItem.SourceReport.RowCount
                End If

            End If
        Catch ex As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub io_importItem_TargetReportInitialised(ByVal sender As Object, ByVal e As System.EventArgs) Handles io_importItem.TargetReportInitialised
        Try
            If Me.InvokeRequired Then
                Dim d As New EventHandler(Of EventArgs)(AddressOf io_importItem_TargetReportInitialised)
                Me.Invoke(d, New Object() {sender, e})

            Else
                If GetOutputVerbosity() = Integration.OutputVerbosity.Verbose Then
                    ' Binds the target viewer in the same way as the source one, again only in
                    ' Verbose mode.
                    rvTarget.SetDataStore(io_importItem.TargetReport, True)
                End If
            End If

        Catch ex As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(ex)

        End Try
    End Sub

    Private Sub io_importItem_TargetRetrieved(ByVal sender As Object, ByVal e As WeldaVan.Integration.StatusChangedEventArgs) Handles io_importItem.TargetRetrieved
        Try
            If Me.InvokeRequired Then
                Dim d As New EventHandler(Of StatusChangedEventArgs)(AddressOf io_importItem_TargetRetrieved)
                Me.Invoke(d, New Object() {sender, e})

            Else
                ' The label shows the target status, and DoEvents lets it repaint before retrieval
                ' goes on.
                lblTargetRows.Text = e.StatusText
                System.Windows.Forms.Application.DoEvents()
            End If

        Catch ex As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(ex)

        End Try
    End Sub

    Private Sub io_importItem_TargetRowFocusChanged(sender As Object, e As WeldaVan.DataWindow.RowFocusChangedEventArgs) Handles io_importItem.TargetRowFocusChanged
        Try
            If Me.InvokeRequired Then
                Dim d As New EventHandler(Of RowFocusChangedEventArgs)(AddressOf io_importItem_TargetRowFocusChanged)
                Me.Invoke(d, New Object() {sender, e})
            Else
                ' Works as on the source side, so row 7 of 12 shows "7/12".
                If e.RowNumber > 0 And io_importItem.TargetReport.RowCount > 0 Then
                    If GetOutputVerbosity() = Integration.OutputVerbosity.Verbose Then
                        Me.rvTarget.DataWindowControl.ScrollToRow(e.RowNumber)
                    End If
                    Me.lblTargetRows.Text = e.RowNumber & "/" & io_importItem.TargetReport.RowCount
                End If
            End If
        Catch ex As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub ImportItemControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Once this flag is set, LoadImportControl will apply the viewer settings.
            ib_hasLoaded = True

        Catch ex As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
End Class
