' Extends the division import settings with one flag, ImportAddressesAsDivisions. The flag is
' stored as "1" or "0" under the key "importaddressesasdivisions", next to the base settings.
Imports WeldaVan.Import.Common

Public Class MissingXImportItemSettings
    Inherits WeldaVan.Import.Common.DivisionImportItemSettings

    Public Property ImportAddressesAsDivisions As Boolean

    Public Sub New(AppObject As App)
        MyBase.New(AppObject)
    End Sub

    Public Overrides Function GetNewVisualComponent() As IntegrationItemSettingsControl
        Return New WeldaVan.Integration.AccessDimensions.MissingXImportItemSettingsControl
    End Function

    Public Overrides Function SaveSettings() As Long

        Dim ll_return As Long
        Dim strAddressAsDivision As String

        ll_return = MyBase.SaveSettings()

        ' The flag is written only when the base save returned 1, so a failed base save leaves the
        ' stored flag unchanged.
        If ll_return = 1 Then
            If ImportAddressesAsDivisions = True Then
                strAddressAsDivision = "1"
            Else
                strAddressAsDivision = "0"
            End If
            StoreSetting("importaddressesasdivisions", strAddressAsDivision)
        End If

        Return ll_return

    End Function

    Public Overrides Function LoadSettings() As Long

        ' A missing setting defaults to "0", which means False. The flag is read before the base
        ' settings, and the function returns the base load's result.
        If LoadSetting("importaddressesasdivisions", "0") = "1" Then
            ImportAddressesAsDivisions = True
        Else
            ImportAddressesAsDivisions = False
        End If

        LoadSettings = MyBase.LoadSettings()

    End Function

End Class
