''' <summary>
''' The Opera integration's schedules (Integration:ScheduleExtension): each schedule item runs the batch items the
''' Opera integration extension offers.
''' </summary>
Public Class OperaScheduleExtension
    Inherits WeldaVan.Integration.ScheduleExtension

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetAssemblyName() As String
        Return "WeldaVan.Integration.Opera.OperaScheduleExtension"
    End Function

    Public Overrides Function GetNewScheduleItemInstance() As WeldaVan.Integration.ScheduleItem
        Return New OperaScheduleItem(AppObject)
    End Function

    Public Overrides Function GetPluginName() As String
        Return GetAssemblyName()
    End Function

    Public Overrides Function GetPluginVersion() As String
        Return My.Application.Info.Version.ToString(4)
    End Function

    Public Overrides Function GetDeveloperName() As String
        Return "WeldaVan"
    End Function

    Public Overrides Function GetFriendlyName() As String
        Return "WeldaVan Opera Integration"
    End Function
End Class

''' <summary>A schedule of Opera items: runs the items the Opera integration extension offers.</summary>
Public Class OperaScheduleItem
    Inherits WeldaVan.Integration.ScheduleItem

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetAvailableBatchItems() As List(Of BatchIntegrationItem)
        ' The product and sales ledger items keep the extension they were made by, so it stays undisposed.
        Return New OperaIntegrationExtension(AppObject).GetAvailableBatchItems()
    End Function

    Public Overrides Function GetRequiredExtensionName(ByVal ao_module As ConnectionModules) As String
        Return "WeldaVan.Integration.Opera"
    End Function
End Class
