' Import range settings that pass the app to the base class and leave validation to it.
Imports WeldaVan.Core
Imports WeldaVan.Import

Public Class AccessFromToImportItemSettings

    Inherits FromToImportItemSettings


    Public Sub New(appObject As App)
        MyBase.New(appObject)

    End Sub

    Public Overrides Function ValidateSettings() As Long
        Return MyBase.ValidateSettings()
    End Function


End Class
