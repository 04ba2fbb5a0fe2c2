' Holds two process-wide extension factories in shared fields and exposes them through shared
' properties, alongside two constant application-name keys. Nothing here creates the factories.
' Each getter returns Nothing until some caller assigns it, and a later assignment replaces the
' instance for every reader.
Imports WeldaVan.Configuration

Public Class GlobalSettings

    Public Shared Property IntegrationExtensionManager() As WeldaVan.Extensibility.ExtensionFactory
        Get
            Return so_importExtensionManager
        End Get
        Set(ByVal value As WeldaVan.Extensibility.ExtensionFactory)
            so_importExtensionManager = value
        End Set
    End Property

    Public Shared Property ScheduleExtensionManager() As WeldaVan.Integration.ScheduleExtensionFactory
        Get
            Return so_importConfigurationExtensionManager
        End Get
        Set(ByVal value As WeldaVan.Integration.ScheduleExtensionFactory)
            so_importConfigurationExtensionManager = value
        End Set
    End Property

    Public Const EXTENSION_APPNAME_SCHEDULE As String = "Integration:ScheduleExtension"
    Public Const EXTENSION_APPNAME_INTEGRATION As String = "Integration:IntegrationExtension"
    ''' <summary>
    ''' Backing field of IntegrationExtensionManager, despite its name; ScheduleExtensionManager
    ''' reads and writes the field below.
    ''' </summary>
    Private Shared so_importExtensionManager As WeldaVan.Extensibility.ExtensionFactory
    Private Shared so_importConfigurationExtensionManager As WeldaVan.Integration.ScheduleExtensionFactory
End Class
