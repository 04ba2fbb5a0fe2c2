' A modal text editor: callers set Notepad, may call SetReadOnly, show the dialog, and read
' Notepad back on OK. The property reads and writes txtNotepad directly, so no copy is kept.
Namespace CRM.General
Public Class TextEditDialog
    Public Property Notepad As String
        Get
            Return txtNotepad.Text
        End Get
        Set(value As String)
            txtNotepad.Text = value
        End Set
    End Property

    Public Sub SetReadOnly(readOnlyFlag As Boolean)
        txtNotepad.ReadOnly = readOnlyFlag
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
