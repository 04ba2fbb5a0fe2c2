''' <summary>
''' Shows an OperaOrderConfirmationItem's progress in lblStatus. SetIntegrationItem must receive
''' that item type, or the DirectCast throws. Each StatusUpdated event then copies Status into the
''' label, re-invoking itself on the UI thread when raised from another thread.
''' </summary>
Public Class OperaOrderConfirmationControl
    Inherits WeldaVan.Integration.IntegrationItemControl

    Private WithEvents io_orderConfirmationImportItem As OperaOrderConfirmationItem

    Public Overrides Sub SetIntegrationItem(ao_integrationItem As Integration.BatchIntegrationItem)
        MyBase.SetIntegrationItem(ao_integrationItem)
        Me.io_orderConfirmationImportItem = DirectCast(ao_integrationItem, OperaOrderConfirmationItem)

    End Sub

    Private Sub io_orderConfirmationImportItem_StatusUpdated(sender As Object, e As EventArgs) Handles io_orderConfirmationImportItem.StatusUpdated
        If Me.InvokeRequired Then
            Me.Invoke(New EventHandler(Of EventArgs)(AddressOf io_orderConfirmationImportItem_StatusUpdated), {sender, e})
        Else
            Me.lblStatus.Text = Me.io_orderConfirmationImportItem.Status
        End If

    End Sub

End Class
