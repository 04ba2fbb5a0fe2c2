' Shows the progress of a product import on screen by listening to events from the import item
' this control hosts. When the form loads, the inherited integration item is captured in a
' WithEvents field, which attaches every Handles method below. Each handler checks InvokeRequired.
' When it is called off the UI thread, it calls itself again through Invoke, so the second pass
' updates lblStatus, lblCount or rvMain on the UI thread. Errors in any handler go to
' ExceptionManager instead of propagating back to the item that raised the event.
Imports WeldaVan.DataWindow
Imports WeldaVan.Database
Imports WeldaVan.Integration
Imports WeldaVan.UI
Imports WeldaVan.UI.ErrorHandler

Namespace Common
Public Class ProditemImportItemControl
    Inherits IntegrationItemControl

    ''' <summary>
    ''' Assigning this field is what subscribes the Handles methods. While it is Nothing, none of
    ''' them run, and assigning another item moves the subscriptions to that item.
    ''' </summary>
    Private WithEvents io_proditemImportItem As ProditemImportItem

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The base load runs first and its result is returned unchanged; only after that is the item
    ''' captured for event handling.
    ''' </summary>
    Protected Overrides Function FormLoadingEvent(ByVal sender As Object, ByVal e As EventArgs) As Long
        FormLoadingEvent = MyBase.FormLoadingEvent(sender, e)

        io_proditemImportItem = GetIntegrationItem()
    End Function

    ''' <summary>
    ''' Returns the inherited io_integrationItem typed as ProditemImportItem; the handlers also read
    ''' SourceReport through it.
    ''' </summary>
    Public Function GetIntegrationItem() As ProditemImportItem
        Return io_integrationItem
    End Function

    Private Sub io_proditemImportItem_ImportFinished(ByVal sender As Object, ByVal e As System.EventArgs) Handles io_proditemImportItem.ProcessingListFinished
        Try
            If Me.InvokeRequired Then
                ' Invoke blocks until the UI thread has run this same handler, which then finds
                ' InvokeRequired False and takes the Else branch.
                Me.Invoke(New EventHandler(Of EventArgs)(AddressOf io_proditemImportItem_ImportFinished), New Object() {sender, e})
            Else
                lblStatus.Text = "Ready..."
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub io_proditemImportItem_ImportStarting(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles io_proditemImportItem.ProcessingListStarting
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New EventHandler(Of System.ComponentModel.CancelEventArgs)(AddressOf io_proditemImportItem_ImportStarting), New Object() {sender, e})
            Else
                lblStatus.Text = "Loading..."
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub io_proditemImportItem_SourceReportInitialised(ByVal sender As Object, ByVal e As System.EventArgs) Handles io_proditemImportItem.SourceReportInitialised
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New EventHandler(AddressOf io_proditemImportItem_SourceReportInitialised), New Object() {sender, e})
            Else
                ' Binds the report viewer to the item's source report once the item signals that
                ' the report has been initialised.
                rvMain.SetDataStore(GetIntegrationItem().SourceReport, True)
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub io_proditemImportItem_SourceRetrieved(ByVal sender As Object, ByVal e As StatusChangedEventArgs) Handles io_proditemImportItem.SourceRetrieved
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New EventHandler(Of StatusChangedEventArgs)(AddressOf io_proditemImportItem_SourceRetrieved), New Object() {sender, e})
            Else
                lblStatus.Text = "Processing..."
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub io_proditemImportItem_SourceRowAdded(ByVal sender As Object, ByVal e As RowFocusChangedEventArgs) Handles io_proditemImportItem.SourceRowAdded
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New EventHandler(Of RowFocusChangedEventArgs)(AddressOf io_proditemImportItem_SourceRowAdded), New Object() {sender, e})
            Else
                ' lblCount is shared with StatusUpdate, so whichever event arrives last decides
                ' what it shows; this event puts the row number there.
                lblCount.Text = e.RowNumber
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub io_proditemImportItem_SourceRowAdding(ByVal sender As Object, ByVal e As EventArgs) Handles io_proditemImportItem.SourceRowAdding
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New EventHandler(Of EventArgs)(AddressOf io_proditemImportItem_SourceRowAdding), New Object() {sender, e})
            Else
                ' Turns off redrawing of rvMain each time a source row is about to be added.
                rvMain.SetRedrawOff()
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub io_proditemImportItem_StatusUpdate(ByVal sender As Object, ByVal e As WeldaVan.Integration.StatusChangedEventArgs) Handles io_proditemImportItem.StatusUpdate
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New EventHandler(Of StatusChangedEventArgs)(AddressOf io_proditemImportItem_StatusUpdate), New Object() {sender, e})
            Else
                lblCount.Text = e.StatusText
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub
End Class
End Namespace
