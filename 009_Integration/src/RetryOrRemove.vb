''' <summary>
''' Two-button dialog: Retry closes it with DialogResult.OK and Remove with DialogResult.Cancel, for
''' the caller to check after ShowDialog.
''' </summary>
Public Class RetryOrRemove
    Private Sub cbRetry_Click(sender As Object, e As EventArgs) Handles cbRetry.Click
        Me.DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub cbRemove_Click(sender As Object, e As EventArgs) Handles cbRemove.Click
        Me.DialogResult = DialogResult.Cancel
        Close()
    End Sub
End Class
