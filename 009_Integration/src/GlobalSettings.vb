' Process-wide shared state for the integration application: registry location and value names,
' extension names, two extension factories, the main form, an application object and the report
' library path. Every member is Shared, so all callers read and write the same values. The
' factories and main form stay Nothing until some caller assigns them.
Imports WeldaVan, WeldaVan.Reporting

Public Class GlobalSettings

    Public Const REG_SETTINGSLOCATION As String = "HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration"
    Public Const REGKEY_LOGFILELOCATION As String = "LogFileLocation"
    Public Const REGKEY_LOADDEBUGGER As String = "LoadDebugger"

    Public Const EXTENSION_APPNAME_SCHEDULE As String = "Integration:ScheduleExtension"
    Public Const EXTENSION_APPNAME_INTEGRATION As String = "Integration:IntegrationExtension"

    ''' <summary>
    ''' Backing field for IntegrationExtensionFactory.
    ''' </summary>
    Private Shared so_importExtensionManager As Extensibility.ExtensionFactory
    ''' <summary>
    ''' Backing field for ScheduleExtensionFactory.
    ''' </summary>
    Private Shared so_importConfigurationExtensionManager As Extensibility.ExtensionFactory
    Private Shared so_mainForm As Integration.MainForm

    ''' <summary>
    ''' Built once, when the class's shared members are first initialised, and replaceable through
    ''' the setter.
    ''' </summary>
    Public Shared Property GlobalAppObject() As WeldaVan.App = New WeldaVan.App(True)

    Private Shared _libraryLocation As String

    Public Shared Property LibraryLocation As String
        Get
            ' The default is computed lazily on first read. For example, an application directory
            ' of C:\App yields C:\App\Library\Reports.pbd. Assigning Nothing restores that default
            ' on the next read.
            If _libraryLocation Is Nothing Then
                _libraryLocation = My.Application.Info.DirectoryPath & "\Library\Reports.pbd"
            End If

            Return _libraryLocation
        End Get
        Set(ByVal value As String)
            _libraryLocation = value
        End Set
    End Property


    Public Shared Property IntegrationExtensionFactory() As Extensibility.ExtensionFactory
        Get
            ' Returns Nothing until assigned; callers must check before use.
            Return so_importExtensionManager
        End Get
        Set(ByVal value As Extensibility.ExtensionFactory)
            so_importExtensionManager = value
        End Set
    End Property

    Public Shared Property ScheduleExtensionFactory() As Extensibility.ExtensionFactory
        Get
            Return so_importConfigurationExtensionManager
        End Get
        Set(ByVal value As Extensibility.ExtensionFactory)
            so_importConfigurationExtensionManager = value
        End Set
    End Property

    Public Shared Property MainForm() As Integration.MainForm
        Get
            Return so_mainForm
        End Get
        Set(ByVal value As Integration.MainForm)
            so_mainForm = value
        End Set
    End Property
End Class
