''' <summary>
''' A schedule plug-in as an integration writes one (cf. the accounting integrations): its schedule
''' extension, its schedule item and the batch items that schedule offers. The tests load it through the
''' extension loader from the extensions folder.
''' </summary>
Public Class TestScheduleExtension
    Inherits ScheduleExtension

    Public Const Id As String = "WeldaVan.Integration.Tests.TestScheduleExtension"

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
        Return "Test integration"
    End Function
End Class

Public Class TestScheduleItem
    Inherits ScheduleItem

    Public Sub New(app As App)
        MyBase.New(app)
    End Sub

    Public Overrides Function GetAvailableBatchItems() As List(Of BatchIntegrationItem)
        Return New List(Of BatchIntegrationItem) From {
            New TestBatchItem(AppObject, "Currencies"), New TestBatchItem(AppObject, "Prices"),
            New TestBatchItem(AppObject, "Stock"), New TestBatchItem(AppObject, "Discounts")}
    End Function
End Class

''' <summary>Reports that it ran; "Prices" fails.</summary>
Public Class TestBatchItem
    Inherits BatchIntegrationItem

    Private ReadOnly _title As String

    Public Sub New(app As App, title As String)
        MyBase.New(app)
        _title = title
    End Sub

    Public Overrides Function GetTitle() As String
        Return _title
    End Function

    Public Overrides Sub Start()
        If _title = "Prices" Then Throw New ApplicationException("The price list could not be read")
        OnMessage(_title & " imported")
    End Sub
End Class

''' <summary>The plug-in's integration extension: its factories are 027's own.</summary>
Public Class TestIntegrationExtension
    Inherits IntegrationExtension

    Public Sub New(app As App)
        MyBase.New(app)
    End Sub

    Public Overrides ReadOnly Property ExtensionName As String
        Get
            Return "WeldaVan.Integration.Tests.TestIntegrationExtension"
        End Get
    End Property

    Public Overrides Function IsFeatureSupported(ao_feature As IntegrationFeature) As Boolean
        Return False
    End Function

    Public Overrides Function GetNewConnectionManager(connectionName As String, connectionFactory As Database.ConnectionFactory) As Database.ConnectionManager
        Return New Database.ConnectionManager(connectionName, AppObject, connectionFactory)
    End Function

    Public Overrides Function GetDeveloperName() As String
        Return "WeldaVan"
    End Function

    Public Overrides Function GetFriendlyName() As String
        Return "Test integration"
    End Function
End Class
