' Base for imports into the "proditem_xtra" target report under the title "Product Xtra". It
' leaves the source report to subclasses and shows progress in the standard ImportItemControl.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Integration
Imports WeldaVan.UI

Namespace Common
Public MustInherit Class ProditemXtraImportItem
    Inherits ImportItem

#Region "FIELDS"

#End Region

    Public MustOverride Overrides Function GetNewSourceReport() As DataStore

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetNewTargetReport() As DataStore
        Return GetDataStoreFactory.GetTargetReport("proditem_xtra")
    End Function

    Public Overrides Function GetTitle() As String
        Return "Product Xtra"
    End Function

    Protected Overrides Function GetNewVisualComponent() As IntegrationItemControl
        GetNewVisualComponent = New ImportItemControl()
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        ' These settings limit the target to a range of prodref values through their where clause.
        GetNewIntegrationItemSettings = New ProditemXtraImportItemSettings(AppObject)
    End Function
End Class
End Namespace
