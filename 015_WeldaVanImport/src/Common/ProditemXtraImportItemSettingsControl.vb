Imports WeldaVan.Integration

Namespace Common
''' <summary>
''' Adds no fields of its own. The from/to inputs come from the base control.
''' </summary>
Public Class ProditemXtraImportItemSettingsControl
    Inherits FromToImportItemSettingsControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

End Class
End Namespace
