Partial Public Class ASyncIntegrationItemSettingsControl
    Inherits IntegrationItemSettingsControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Public Overrides Sub SetIntegrationItemSettings(ao_integrationItemSettings As IntegrationItemSettings)
        MyBase.SetIntegrationItemSettings(ao_integrationItemSettings)
        ' Each spinner change is written straight into the settings. A second call on the same
        ' control adds a duplicate binding, which throws.
        Me.spnNumberOfThreads.DataBindings.Add("Value", ao_integrationItemSettings, "NumberOfThreads", False, DataSourceUpdateMode.OnPropertyChanged)
    End Sub
End Class
