''' <summary>
''' Manage Attachments: the mail's attachments, each ticked when it is to be removed from the copy saved to the CRM,
''' and what happens to the removed ones (discarded, saved to a folder, saved one by one). OK writes the choice back
''' into the mail (attachments(i).remove, attachmentsModified, discardAction); Cancel leaves it as it was.
''' </summary>
Public Class Attachments
    Inherits System.Windows.Forms.Form

    Private mo_item As MailItem
    Friend WithEvents clbAttachments As New CheckedListBox With {.Name = "clbAttachments", .Left = 12, .Top = 32, .Width = 416, .Height = 150, .CheckOnClick = True}
    Friend WithEvents cboDiscardAction As New ComboBox With {.Name = "cboDiscardAction", .Left = 180, .Top = 192, .Width = 248, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents btnOK As New Button With {.Name = "btnOK", .Text = "OK", .Left = 272, .Top = 228, .Width = 75, .DialogResult = DialogResult.OK}
    Friend WithEvents btnCancel As New Button With {.Name = "btnCancel", .Text = "Cancel", .Left = 353, .Top = 228, .Width = 75, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Manage Attachments"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New System.Drawing.Size(440, 264)
        AcceptButton = btnOK
        CancelButton = btnCancel
        cboDiscardAction.Items.AddRange(New Object() {"Discard them", "Save them to a folder", "Save them individually"})
        Controls.AddRange(New Control() {
            New Label With {.Text = "Tick the attachments that should not be saved into the CRM:", .Left = 12, .Top = 10, .AutoSize = True},
            clbAttachments,
            New Label With {.Text = "Removed attachments:", .Left = 12, .Top = 195, .AutoSize = True},
            cboDiscardAction, btnOK, btnCancel})
    End Sub

    Public Sub initialise(ByVal item As MailItem)
        mo_item = item
        clbAttachments.Items.Clear()
        ' attachments is 1-based: slot 0 is never filled.
        For i As Integer = 1 To UBound(item.attachments)
            Dim a As MailItem.attachment = item.attachments(i)
            clbAttachments.Items.Add(a.filename & " (" & HelperFunctions.formatBytes(a.filesize) & If(a.embedded, ", embedded", "") & ")", a.remove)
        Next
        cboDiscardAction.SelectedIndex = item.discardAction
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        For i As Integer = 1 To UBound(mo_item.attachments)
            mo_item.attachments(i).remove = clbAttachments.GetItemChecked(i - 1)
        Next
        mo_item.discardAction = CType(cboDiscardAction.SelectedIndex, MailItem.DISCARD_ACTIONS)
        mo_item.attachmentsModified = True
    End Sub

End Class
