' Displays the live progress of an ASyncIntegrationItem in labels and progress bars.
' SetIntegrationItem attaches the item, and the WithEvents field then routes its queue,
' processing, status and total-count events to the handlers below. Each handler checks
' InvokeRequired and, when needed, re-enters itself through Invoke so the controls are only
' touched on the UI thread. Each handler reads the counts straight from the item rather than from
' the event arguments. Any exception is turned into text and passed to OnMessage instead of
' propagating.
Partial Public Class ASyncIntegrationItemControl
    Inherits IntegrationItemControl

    ''' <summary>
    ''' Because the field is WithEvents, assigning it wires the Handles clauses below and unhooks
    ''' any item it held before.
    ''' </summary>
    Private WithEvents io_fileDownloadIntegrationItem As ASyncIntegrationItem

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Public Overrides Sub SetIntegrationItem(ao_integrationItem As BatchIntegrationItem)
        ' DirectCast throws if the item is not an ASyncIntegrationItem. The field is assigned
        ' before the base call, so the handlers are already attached when the base class takes the
        ' item.
        io_fileDownloadIntegrationItem = DirectCast(ao_integrationItem, ASyncIntegrationItem)
        MyBase.SetIntegrationItem(ao_integrationItem)
    End Sub

    Private Sub io_fileDownloadIntegrationItem_ItemAddedToQueue(sender As Object, e As System.EventArgs) Handles io_fileDownloadIntegrationItem.ItemAddedToQueue
        Try
            ' Events can arrive on a worker thread; Invoke runs this same handler again on the UI
            ' thread, where InvokeRequired is False.
            If Me.InvokeRequired Then
                Dim d As New EventHandler(Of EventArgs)(AddressOf io_fileDownloadIntegrationItem_ItemAddedToQueue)
                Me.Invoke(d, New Object() {sender, e})
            Else
                Me.lblItemsInQueue.Text = io_fileDownloadIntegrationItem.QueueCount
                Me.lblLoadedCount.Text = io_fileDownloadIntegrationItem.ItemsLoaded & " of " & io_fileDownloadIntegrationItem.TotalItemsToLoad
                ' A progress bar rejects a Value outside Minimum..Maximum. Maximum is only set by
                ' TotalItemsToLoadChanged, so an early count can throw here, and the Catch below
                ' reports it.
                Me.pbItemsLoaded.Value = io_fileDownloadIntegrationItem.ItemsLoaded
            End If
        Catch ex As Exception
            ' Errors go to OnMessage, so a failed UI update never reaches the code that raised the
            ' event.
            OnMessage(New ErrorHandler.ErrorObject(ex).ToString())
        End Try
    End Sub

    Private Sub io_fileDownloadIntegrationItem_ItemProcessed(sender As Object, e As System.EventArgs) Handles io_fileDownloadIntegrationItem.ItemProcessed
        Try
            If Me.InvokeRequired Then
                Dim d As New EventHandler(Of EventArgs)(AddressOf io_fileDownloadIntegrationItem_ItemProcessed)
                Me.Invoke(d, New Object() {sender, e})
            Else
                Me.pbItemsProcessed.Value = io_fileDownloadIntegrationItem.ItemsProcessed
                ' Both labels copy the bar value, so they show the same number as
                ' pbItemsProcessed.
                Me.lblProcessedCount.Text = pbItemsProcessed.Value
                Me.lblNumberProcessed.Text = pbItemsProcessed.Value
            End If
        Catch ex As Exception
            OnMessage(New ErrorHandler.ErrorObject(ex).ToString())
        End Try
    End Sub

    Private Sub io_fileDownloadIntegrationItem_ItemRemovedFromQueue(sender As Object, e As System.EventArgs) Handles io_fileDownloadIntegrationItem.ItemRemovedFromQueue
        Try
            If Me.InvokeRequired Then
                Dim d As New EventHandler(Of EventArgs)(AddressOf io_fileDownloadIntegrationItem_ItemRemovedFromQueue)
                Me.Invoke(d, New Object() {sender, e})
            Else
                ' Removing an item refreshes exactly the same figures as adding one.
                Me.lblItemsInQueue.Text = io_fileDownloadIntegrationItem.QueueCount
                Me.lblLoadedCount.Text = io_fileDownloadIntegrationItem.ItemsLoaded & " of " & io_fileDownloadIntegrationItem.TotalItemsToLoad
                Me.pbItemsLoaded.Value = io_fileDownloadIntegrationItem.ItemsLoaded
            End If
        Catch ex As Exception
            OnMessage(New ErrorHandler.ErrorObject(ex).ToString())
        End Try
    End Sub

    Private Sub io_fileDownloadIntegrationItem_StatusChanged(sender As Object, e As System.EventArgs) Handles io_fileDownloadIntegrationItem.StatusChanged
        Try
            If Me.InvokeRequired Then
                Dim d As New EventHandler(Of EventArgs)(AddressOf io_fileDownloadIntegrationItem_StatusChanged)
                Me.Invoke(d, New Object() {sender, e})
            Else
                Me.lblCurrentStatus.Text = io_fileDownloadIntegrationItem.Status
            End If
        Catch ex As Exception
            OnMessage(New ErrorHandler.ErrorObject(ex).ToString())
        End Try
    End Sub

    Private Sub io_fileDownloadIntegrationItem_TotalItemsToLoadChanged(sender As Object, e As System.EventArgs) Handles io_fileDownloadIntegrationItem.TotalItemsToLoadChanged
        Try
            If Me.InvokeRequired Then
                Dim d As New EventHandler(Of EventArgs)(AddressOf io_fileDownloadIntegrationItem_TotalItemsToLoadChanged)
                Me.Invoke(d, New Object() {sender, e})
            Else
                ' Both bars share the total as Maximum. For example, with a total of 50, a loaded
                ' count of 50 fills pbItemsLoaded.
                pbItemsLoaded.Maximum = io_fileDownloadIntegrationItem.TotalItemsToLoad
                pbItemsProcessed.Maximum = io_fileDownloadIntegrationItem.TotalItemsToLoad
            End If
        Catch ex As Exception
            OnMessage(New ErrorHandler.ErrorObject(ex).ToString())
        End Try
    End Sub

End Class
