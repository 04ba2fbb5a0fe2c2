' Settings for confirming offline orders, adding a DefaultWarehouse value marked as an integration
' item setting. Its setter raises a change notification so bound consumers see edits.
Imports WeldaVan.Core
Imports WeldaVan.Import


Public Class ConfirmOfflineOrdersProcessListItemSettings
    Inherits ProcessListItemSettings

    Private _defaultWarehouse As String
    <IntegrationItemSetting("")>
    Public Property DefaultWarehouse() As String
        Get
            Return _defaultWarehouse
        End Get
        Set(value As String)
            _defaultWarehouse = value
            NotifyPropertyChanged("DefaultWarehouse")
        End Set
    End Property

    Public Sub New(ByVal app As App)
        MyBase.New(app)
    End Sub
End Class
