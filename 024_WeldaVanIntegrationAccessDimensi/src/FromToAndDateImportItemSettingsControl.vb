''' <summary>
''' After the base binding, binds dtpFrom's Value to the settings' FromDate, writing back on each
''' property change rather than on validation.
''' </summary>
Public Class FromToAndDateImportItemSettingsControl
    Inherits WeldaVan.Import.FromToImportItemSettingsControl

    Public Overrides Sub SetIntegrationItemSettings(ao_integrationItemSettings As IntegrationItemSettings)
        MyBase.SetIntegrationItemSettings(ao_integrationItemSettings)
        dtpFrom.DataBindings.Add("Value", ao_integrationItemSettings, "FromDate", False, DataSourceUpdateMode.OnPropertyChanged)
    End Sub

End Class
