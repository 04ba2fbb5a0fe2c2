' Ties scheduling to this extension: batch items come from IntegrationExtension, and the required
' extension name is fixed whatever connection module is passed.
Imports WeldaVan.Database

Public Class ScheduleItem
    Inherits Integration.ScheduleItem

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetAvailableBatchItems() As List(Of BatchIntegrationItem)
        Return (New IntegrationExtension(Me.AppObject)).GetAvailableBatchItems()
    End Function

    Public Overrides Function GetRequiredExtensionName(ao_module As ConnectionModule) As String
        Return "WeldaVan.Integration.AccessDimensions"
    End Function
End Class
