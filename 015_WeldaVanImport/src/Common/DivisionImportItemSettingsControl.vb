' Fills the three combo boxes from option lists held on the division import settings, then binds
' them and the quarantine check box to those same settings. Each user change is written straight
' back to the settings object.
Imports WeldaVan.CoreUI
Imports WeldaVan.Integration

Namespace Common
Public Class DivisionImportItemSettingsControl
    Inherits WeldaVan.Integration.IntegrationItemSettingsControl

    Public Overrides Sub SetIntegrationItemSettings(ao_integrationItemSettings As WeldaVan.Integration.IntegrationItemSettings)
        ' The base call comes first because LoadDropdowns reads the lists back through
        ' GetIntegrationItemSettings, and the items must be in place before the bindings try to
        ' select one.
        MyBase.SetIntegrationItemSettings(ao_integrationItemSettings)

        'Load values to combo boxes
        LoadDropdowns()

        'Bind the combo box
        cmbAccountManager.DataBindings.Add("SelectedItem", ao_integrationItemSettings, "AccountManager", False, DataSourceUpdateMode.OnPropertyChanged)
        cmbCompanyType.DataBindings.Add("SelectedItem", ao_integrationItemSettings, "CompanyType", False, DataSourceUpdateMode.OnPropertyChanged)
        cmbRoleCode.DataBindings.Add("SelectedItem", ao_integrationItemSettings, "RoleCode", False, DataSourceUpdateMode.OnPropertyChanged)
        ' OnPropertyChanged writes the value as soon as the control changes, not when focus leaves
        ' it.
        chkQuarantine.DataBindings.Add("Checked", ao_integrationItemSettings, "MarkAsQuarantine", False, DataSourceUpdateMode.OnPropertyChanged)
    End Sub

    ''' <summary>
    ''' CType throws InvalidCastException if the base holds settings of any other type.
    ''' </summary>
    Private Function GetIntegrationItemSettings() As DivisionImportItemSettings
        Return CType(MyBase.GetIntegrationItemSettings, DivisionImportItemSettings)
    End Function

    Private Sub LoadDropdowns()
        cmbCompanyType.Items.AddRange(GetIntegrationItemSettings.CompanyTypeList.ToArray)
        cmbAccountManager.Items.AddRange(GetIntegrationItemSettings.AccountMgrList.ToArray)
        cmbRoleCode.Items.AddRange(GetIntegrationItemSettings.RoleCodeList.ToArray)
    End Sub

End Class
End Namespace
