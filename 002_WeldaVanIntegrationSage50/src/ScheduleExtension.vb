''' <summary>
''' Exposes the Sage 50 plug-in to the scheduler. ScheduleExtension identifies the plug-in and
''' creates ScheduleItem instances. ScheduleItem builds the scheduled batch by asking a new
''' IntegrationExtension for its available items, so a scheduled run gets the same licence-filtered
''' items as an interactive one. The plug-in name and the assembly name are the same string.
''' </summary>
Public Class ScheduleExtension
    Inherits Integration.ScheduleExtension

    Public Sub New(app As WeldaVan.App)
        MyBase.New(app)
    End Sub

    Public Sub New()
        MyBase.New(WeldaVan.App.SharedInstance)
    End Sub

    Public Function FriendlyName() As String
        Return "WeldaVan Integration to Sage 50"
    End Function

    Public Overrides Function GetAssemblyName() As String
        Return "WeldaVan.Integration.Sage50.ScheduleExtension"
    End Function

    Public Overrides Function GetNewScheduleItemInstance() As WeldaVan.Integration.ScheduleItem
        Return New ScheduleItem(MyBase.AppObject())
    End Function

    Public Overrides Function GetPluginName() As String
        Return GetAssemblyName()
    End Function

    Public Overrides Function GetPluginVersion() As String
        Return My.Application.Info.Version.ToString
    End Function

    Public Overrides Function GetDeveloperName() As String
        Return "WeldaVan"
    End Function

    Public Overrides Function GetFriendlyName() As String
        Return "WeldaVan Integration to Sage 50"
    End Function
End Class
Public Class ScheduleItem
    Inherits Integration.ScheduleItem

    Public Sub New(app As WeldaVan.App)
        MyBase.New(app)
    End Sub

    Public Overrides Function GetAvailableBatchItems() As System.Collections.Generic.List(Of BatchIntegrationItem)

        Dim lo_list As New List(Of BatchIntegrationItem)
        ' Built with the parameterless constructor, so it uses the shared App instance rather than
        ' the App passed to this ScheduleItem.
        Dim lo_extension As New IntegrationExtension
        lo_list.AddRange(lo_extension.GetAvailableBatchItems)

        Return lo_list
    End Function

    ''' <summary>
    ''' Every connection module maps to the same extension name.
    ''' </summary>
    Public Overrides Function GetRequiredExtensionName(ao_module As Database.ConnectionModule) As String
        Return "WeldaVan.Integration.Sage50"
    End Function
End Class
