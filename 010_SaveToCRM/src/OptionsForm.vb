''' <summary>
''' Shows and edits the add-in's saved preferences, which are kept through Visual Basic's GetSetting
''' and SaveSetting under application "PSCRMSaveToCRM" and section "Settings". On load, each control
''' is filled from its stored value, with a default used when the key is missing. OK writes every
''' control back and then closes, while Cancel closes without writing, so any edits are dropped. The
''' override-mark checkbox is enabled only while the mark-saved checkbox is checked, and this is
''' applied both at load and on every change.
''' </summary>
Public Class OptionsForm

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        ' Settings are written only on this path, after DialogResult is set and before the form
        ' closes.
        saveoptions()
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub loadoptions()
        ' Keys use two encodings: some are stored as "True"/"False" and others as "1"/"0". Each
        ' comparison string must match how saveoptions writes that key, or the box will always
        ' load unchecked.
        Me.chkAutoRemove.Checked = GetSetting("PSCRMSaveToCRM", "Settings", "AutoRemoveAttachments", "True") = "True"
        Me.chkMarkSavedMessages.Checked = GetSetting("PSCRMSaveToCRM", "Settings", "MarkSavedMessages", "1") = "1"
        Me.chkOverrideMark.Checked = GetSetting("PSCRMSaveToCRM", "Settings", "OverrideCategoryMark", "0") = "1"
        Me.chkShowSaveConfirm.Checked = GetSetting("PSCRMSaveToCRM", "Settings", "ShowSaveConfirm", "True") = "True"
        Me.chkTryToSend.Checked = GetSetting("PSCRMSaveToCRM", "Settings", "TryToSend", "True") = "True"
        Me.chkOpenByDefault.Checked = GetSetting("PSCRMSaveToCRM", "Settings", "OpenInPSDefault", "False") = "True"
        Me.chkOpenParent.Checked = GetSetting("PSCRMSaveToCRM", "Settings", "OpenParentDefault", "True") = "True"
        Me.chkShowCRM.Checked = GetSetting("PSCRMSaveToCRM", "Settings", "ShowCRM", "True") = "True"
        Me.txtAttachSize.Text = GetSetting("PSCRMSaveToCRM", "Settings", "LargeAttachmentSizeKB", "100")
        Me.txtExcludeDomain.Text = GetSetting("PSCRMSaveToCRM", "Settings", "ExcludedDomain", "")
        Me.chkDefaultDesc.Checked = GetSetting("PSCRMSaveToCRM", "Settings", "PromptWhenDefaultDescription", "True") = "True"
        Me.chkBlankAddrPrompt.Checked = GetSetting("PSCRMSaveToCRM", "Settings", "PromptForBlankEmail", "True") = "True"
        ' Setting Checked above raises CheckedChanged only when the value actually changes, so the
        ' enabled state is set explicitly here.
        Me.chkOverrideMark.Enabled = Me.chkMarkSavedMessages.Checked

        ' Any value other than ALWAYS or NEVER selects the on-removed option, so unexpected stored
        ' values fall back to it.
        Select Case HelperFunctions.getAttachmentPopSetting()
            Case GlobalConstants.ATTACH_POP_SETTING.ALWAYS
                Me.rdoAlwaysPop.Checked = True
            Case GlobalConstants.ATTACH_POP_SETTING.NEVER
                Me.rdoNeverPop.Checked = True
            Case Else
                Me.rdoPopOnRemoved.Checked = True
        End Select
    End Sub

    Private Sub Options_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        loadoptions()
    End Sub

    Private Sub saveoptions()
        ' A Boolean passed here is stored as the text "True" or "False", which matches the "True"
        ' comparisons in loadoptions.
        SaveSetting("PSCRMSaveToCRM", "Settings", "AutoRemoveAttachments", Me.chkAutoRemove.Checked)
        SaveSetting("PSCRMSaveToCRM", "Settings", "MarkSavedMessages", If(Me.chkMarkSavedMessages.Checked, "1", "0"))
        SaveSetting("PSCRMSaveToCRM", "Settings", "OverrideCategoryMark", If(Me.chkOverrideMark.Checked, "1", "0"))
        SaveSetting("PSCRMSaveToCRM", "Settings", "ShowSaveConfirm", Me.chkShowSaveConfirm.Checked)
        SaveSetting("PSCRMSaveToCRM", "Settings", "TryToSend", Me.chkTryToSend.Checked)
        SaveSetting("PSCRMSaveToCRM", "Settings", "OpenInPSDefault", Me.chkOpenByDefault.Checked)
        SaveSetting("PSCRMSaveToCRM", "Settings", "OpenParentDefault", Me.chkOpenParent.Checked)
        SaveSetting("PSCRMSaveToCRM", "Settings", "ShowCRM", Me.chkShowCRM.Checked)
        SaveSetting("PSCRMSaveToCRM", "Settings", "ExcludedDomain", Me.txtExcludeDomain.Text)
        ' Text that is not numeric, such as "abc", is saved as "100", the same default loadoptions
        ' uses. IsNumeric also accepts values like "1.5" or "-3".
        SaveSetting("PSCRMSaveToCRM", "Settings", "LargeAttachmentSizeKB", If(IsNumeric(Me.txtAttachSize.Text), Me.txtAttachSize.Text, "100"))
        SaveSetting("PSCRMSaveToCRM", "Settings", "PromptWhenDefaultDescription", Me.chkDefaultDesc.Checked)
        SaveSetting("PSCRMSaveToCRM", "Settings", "PromptForBlankEmail", Me.chkBlankAddrPrompt.Checked)

        Dim v_eNewSetting As GlobalConstants.ATTACH_POP_SETTING = GlobalConstants.ATTACH_POP_SETTING.REMOVED
        If Me.rdoAlwaysPop.Checked Then
            v_eNewSetting = GlobalConstants.ATTACH_POP_SETTING.ALWAYS
        ElseIf Me.rdoNeverPop.Checked Then
            v_eNewSetting = GlobalConstants.ATTACH_POP_SETTING.NEVER
        Else
            v_eNewSetting = GlobalConstants.ATTACH_POP_SETTING.REMOVED
        End If
        ' The enum is stored as its integer value in text form, e.g. "2" rather than a name.
        SaveSetting("PSCRMSaveToCRM", "Settings", "AutoShowAttachmentsWindow", CStr(CInt(v_eNewSetting)))
    End Sub

  Private Sub chkMarkSavedMessages_CheckedChanged(sender As Object, e As EventArgs) Handles chkMarkSavedMessages.CheckedChanged
    Me.chkOverrideMark.Enabled = Me.chkMarkSavedMessages.Checked
  End Sub
End Class
