' Edits a from/to import range. SetIntegrationItemSettings binds the two text boxes and the range
' combo box to the settings object, then sets the boxes' read-only state from the bound selection.
' Each later combo change repeats that update and also writes the index back to RangeTypeInt.
Imports WeldaVan.Integration
Imports System.Windows.Forms

Public Class FromToImportItemSettingsControl

    Public Overrides Sub SetIntegrationItemSettings(ByVal ao_integrationItemSettings As IntegrationItemSettings)
        MyBase.SetIntegrationItemSettings(ao_integrationItemSettings)

    Me.txtFrom.DataBindings.Add("Text", ao_integrationItemSettings, "From", False, DataSourceUpdateMode.OnPropertyChanged)
    Me.txtTo.DataBindings.Add("Text", ao_integrationItemSettings, "To", False, DataSourceUpdateMode.OnPropertyChanged)
        Me.cmbUseRange.DataBindings.Add("SelectedIndex", ao_integrationItemSettings, "RangeTypeInt", False, DataSourceUpdateMode.OnPropertyChanged)

        ' Applies the read-only rule for the index just bound, so the boxes match the loaded
        ' settings before any user change.
        Me.UpdateRangeControls(Me.cmbUseRange.SelectedIndex)
End Sub

    Private Function GetIntegrationItemSettings() As FromToImportItemSettings
        ' DirectCast throws InvalidCastException when the stored settings are not a
        ' FromToImportItemSettings.
        Return DirectCast(MyBase.GetIntegrationItemSettings, FromToImportItemSettings)
    End Function

    Private Sub UpdateRangeControls(ByVal ai_rangeSelection As Integer)

        ' When called off the control's thread, it re-enters itself through Invoke so the ReadOnly
        ' properties are set on the UI thread.
        If Me.InvokeRequired Then
            Dim ldel_updateRangeControls As New Action(Of Integer)(AddressOf Me.UpdateRangeControls)

            Me.Invoke(ldel_updateRangeControls, ai_rangeSelection)
        Else
            ' Only index 1 makes the boxes editable; any other index, including -1 for no
            ' selection, makes them read-only.
            Dim lb_readOnly = (ai_rangeSelection <> 1)
            Me.txtFrom.ReadOnly = lb_readOnly
            Me.txtTo.ReadOnly = lb_readOnly
        End If
    End Sub

    Private Sub cmbUseRange_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbUseRange.SelectedIndexChanged
        Me.UpdateRangeControls(Me.cmbUseRange.SelectedIndex)
        GetIntegrationItemSettings.RangeTypeInt = Me.cmbUseRange.SelectedIndex
    End Sub
End Class
