Imports WeldaVan.Import

''' <summary>
''' Settings of the Exchequer items read over a From/To range of their key (015's From/To settings).
''' </summary>
Public Class ExchFromToImportItemSettings
    Inherits FromToImportItemSettings

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

End Class
