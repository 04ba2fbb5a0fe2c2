' Base for product imports that load rows from a source chosen by each subclass into the
' "proditem" target report. The import is titled "Products", shown in the standard
' ImportItemControl and configured with plain ImportItemSettings.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Integration
Imports WeldaVan.UI

Namespace Common
Public MustInherit Class ProditemSimpleImportItem
    Inherits ImportItem

#Region "FIELDS"
#End Region

    ''' <summary>
    ''' Each concrete subclass decides where the source rows come from; the target, title, control
    ''' and settings are fixed below.
    ''' </summary>
    Public MustOverride Overrides Function GetNewSourceReport() As DataStore

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetNewTargetReport() As DataStore
        Return GetDataStoreFactory.GetTargetReport("proditem")
    End Function

    Public Overrides Function GetTitle() As String
        Return "Products"
    End Function

    Protected Overrides Function GetNewVisualComponent() As IntegrationItemControl
        GetNewVisualComponent = New ImportItemControl()
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        GetNewIntegrationItemSettings = New ImportItemSettings(AppObject)
    End Function
End Class
End Namespace
