Imports WeldaVan.Integration

Namespace Common
Public Class ProditemImportItemSettingsControl
    Inherits IntegrationItemSettingsControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
    End Sub

    Public Overrides Sub SetIntegrationItemSettings(ByVal ao_integrationItemSettings As WeldaVan.Integration.IntegrationItemSettings)
        MyBase.SetIntegrationItemSettings(ao_integrationItemSettings)

        ' The base call comes first. The binding writes DedupeReport back on every keystroke, with
        ' formatting disabled.
        txtDedupeReport.DataBindings.Add("Text", ao_integrationItemSettings, "DedupeReport", False, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged)
    End Sub
End Class
End Namespace
