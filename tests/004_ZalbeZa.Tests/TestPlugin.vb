Imports WeldaVan.Integration

''' <summary>
''' A schedule plug-in as an integration writes one: its schedule extension, schedule item and one batch item (the
''' Automation Manager's tests use it too). The programs load it through the extension loader from the extensions folder,
''' as they load the accounting integrations.
''' </summary>
Public Class TestScheduleExtension
    Inherits ScheduleExtension

    Public Shared ReadOnly Id As String = GetType(TestScheduleExtension).FullName

    Public Sub New(app As App)
        MyBase.New(app)
    End Sub

    Public Overrides Function GetAssemblyName() As String
        Return Id
    End Function

    Public Overrides Function GetNewScheduleItemInstance() As ScheduleItem
        Return New TestScheduleItem(AppObject)
    End Function

    Public Overrides Function GetPluginName() As String
        Return Id
    End Function

    Public Overrides Function GetPluginVersion() As String
        Return "1.0"
    End Function

    Public Overrides Function GetDeveloperName() As String
        Return "WeldaVan"
    End Function

    Public Overrides Function GetFriendlyName() As String
        Return "Schedule service test"
    End Function
End Class

Public Class TestScheduleItem
    Inherits ScheduleItem

    Public Sub New(app As App)
        MyBase.New(app)
    End Sub

    Public Overrides Function GetAvailableBatchItems() As List(Of BatchIntegrationItem)
        Return New List(Of BatchIntegrationItem) From {New TestBatchItem(AppObject)}
    End Function
End Class

''' <summary>Reports that it ran.</summary>
Public Class TestBatchItem
    Inherits BatchIntegrationItem

    Public Sub New(app As App)
        MyBase.New(app)
    End Sub

    Public Overrides Function GetTitle() As String
        Return "Service batch item"
    End Function

    Public Overrides Sub Start()
        OnMessage("Service batch item ran")
    End Sub
End Class
