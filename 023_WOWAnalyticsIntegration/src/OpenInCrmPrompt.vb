''' <summary>
''' Confirmation dialog whose OK button stores the skip-prompt checkbox as a "True" or "False"
''' string in the WOWAnalytics settings, then closes returning OK.
''' </summary>
Public Class OpenInCRMPrompt

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        SaveSetting("WOWAnalytics", "Settings", "skiplinkprompt", CType(chkSkipPrompt.Checked, String))
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
