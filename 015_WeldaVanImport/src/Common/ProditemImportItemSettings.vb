' Holds the settings for a product import: it adds the name of a dedupe report to the inherited
' process-list settings and pairs them with their editing control.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Integration
Imports WeldaVan.UI

Namespace Common
Public Class ProditemImportItemSettings
    Inherits ProcessListItemSettings

    Private is_dedupeReport As String

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    ' Note that we need to measure the length of the dedupe dw manually
    <IntegrationItemSetting("d_dlink_proditem_defaultdedupe")> _
    Public Property DedupeReport() As String
        Get
            Return is_dedupeReport
        End Get
        Set(ByVal Value As String)
            ' Raising the change lets the OnPropertyChanged binding in
            ' ProditemImportItemSettingsControl refresh txtDedupeReport.
            is_dedupeReport = value

            ' Send update event
            NotifyPropertyChanged("DedupeReport")
        End Set
    End Property

    Public Overrides Function GetNewVisualComponent() As IntegrationItemSettingsControl
        GetNewVisualComponent = New ProditemImportItemSettingsControl()
    End Function
End Class
End Namespace
