''' <summary>
''' Dialog that reads and writes save-to-CRM preferences with VB's SaveSetting and GetSetting, under
''' application "PSCRMSaveToCRM" and section "Settings". Each checkbox change is stored immediately,
''' whether or not OK is pressed. On load, three boxes are filled from stored values, with defaults
''' used when nothing was saved. chkPrompt is not loaded.
''' </summary>
Public Class SaveConfirm

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles chkPrompt.CheckedChanged
        ' The stored value is the inverse of the box: checking it saves False under
        ' ShowSaveConfirm.
        SaveSetting("PSCRMSaveToCRM", "Settings", "ShowSaveConfirm", Not chkPrompt.Checked)
    End Sub

    Private Sub chkOpenDoc_CheckedChanged(sender As Object, e As EventArgs) Handles chkOpenDoc.CheckedChanged
        SaveSetting("PSCRMSaveToCRM", "Settings", "OpenInPSDefault", chkOpenDoc.Checked)
    End Sub

    Private Sub chkOpenParent_CheckedChanged(sender As Object, e As EventArgs) Handles chkOpenParent.CheckedChanged
        SaveSetting("PSCRMSaveToCRM", "Settings", "OpenParentDefault", chkOpenParent.Checked)
    End Sub

    Private Sub chkShowPS_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowPS.CheckedChanged
        SaveSetting("PSCRMSaveToCRM", "Settings", "ShowCRM", chkShowPS.Checked)
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub SaveConfirm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' GetSetting returns a string, so the Boolean default becomes "False" or "True" and is
        ' compared to "True". Setting Checked here fires CheckedChanged, which writes the same
        ' value back.
        chkOpenDoc.Checked = GetSetting("PSCRMSaveToCRM", "Settings", "OpenInPSDefault", False) = "True"
        chkOpenParent.Checked = GetSetting("PSCRMSaveToCRM", "Settings", "OpenParentDefault", True) = "True"
        chkShowPS.Checked = GetSetting("PSCRMSaveToCRM", "Settings", "ShowCRM", True) = "True"
    End Sub
End Class
