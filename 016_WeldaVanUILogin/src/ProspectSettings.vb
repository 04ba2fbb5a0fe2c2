Imports Microsoft.Win32

''' <summary>
''' Represents the application settings configurations, to avoid re-reading them each time
''' </summary>
Public Class ProspectSettings

    ''' <summary>
    ''' Read from the 32-bit registry view once per process, so later registry changes are not seen.
    ''' Falls back to the local application data folder when the key or its BaseDataPath value is missing.
    ''' </summary>
    Private Shared _baseDataPath As New Lazy(Of String)(Function() If(CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\WeldaVan", "BaseDataPath", Nothing)), Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)))
    ''' <summary>
    ''' Configuration key for the base application data path. This path is the root path for the application data, and Prospect data,
    ''' such as the profile data for CRM.
    ''' </summary>
    Public Shared ReadOnly Property BaseDataPath() As Lazy(Of String)
        Get
            Return _baseDataPath
        End Get
    End Property

    Private Shared _profilesPath As New Lazy(Of String)(Function() IO.Path.Combine(BaseDataPath.Value, "WeldaVan\WeldaVan CRM 7\Profiles"))
    Public Shared ReadOnly Property ProfilesPath() As Lazy(Of String)
        Get
            Return _profilesPath
        End Get
    End Property

    ''' <summary>
    ''' For example, a base path of C:\Data gives C:\Data\WeldaVan\WeldaVan CRM 7\Profiles\Cache.
    ''' Callers must read .Value.
    ''' </summary>
    Private Shared _profilesCachePath As New Lazy(Of String)(Function() IO.Path.Combine(ProfilesPath.Value, "Cache"))
    Public Shared ReadOnly Property ProfilesCachePath() As Lazy(Of String)
        Get
            Return _profilesCachePath
        End Get
    End Property

End Class
