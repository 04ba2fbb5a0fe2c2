' Settings control for MissingXImportItemSettings; its private accessor casts the base settings to
' that type, which throws if another settings type was set.
Imports WeldaVan.Import.Common

Public Class MissingXImportItemSettingsControl

    Public Overrides Sub SetIntegrationItemSettings(ao_integrationItemSettings As IntegrationItemSettings)
        MyBase.SetIntegrationItemSettings(ao_integrationItemSettings)
    End Sub

    Private Function GetIntegrationItemSettings() As MissingXImportItemSettings
        Return CType(MyBase.GetIntegrationItemSettings(), MissingXImportItemSettings)
    End Function

End Class
