''' <summary>
''' Dialog that answers Yes or No; only the Yes path saves PromptWhenDefaultDescription, storing the
''' inverse of chkPromptAgain, while No closes without saving anything.
''' </summary>
Public Class SubjectUnchanged

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Yes
        SaveSetting("PSCRMSaveToCRM", "Settings", "PromptWhenDefaultDescription", Not chkPromptAgain.Checked)
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.No
        Me.Close()
    End Sub

End Class
