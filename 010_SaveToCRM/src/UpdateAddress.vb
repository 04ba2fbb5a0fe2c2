''' <summary>
''' Offers to replace a person's blank email address with a given one; setaddress fills both labels
''' with the name and the address.
''' </summary>
Public Class UpdateAddress

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles chkPrompt.CheckedChanged

        ' The setting is stored inverted, so ticking the box saves "False" and PromptForBlankEmail
        ' then reads as off.
        SaveSetting("PSCRMSaveToCRM", "Settings", "PromptForBlankEmail", CStr(Not chkPrompt.Checked))

    End Sub
    Public Sub setaddress(ByVal address As String, ByVal name As String)

        lblEmail.Text = address
        lbldescription.Text = name & " appears to have a blank email address.  Would you like to update the email address to:"

    End Sub


End Class
