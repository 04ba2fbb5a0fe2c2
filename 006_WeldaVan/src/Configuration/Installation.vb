Imports Microsoft.Win32
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports WeldaVan.Constants

Namespace Configuration
''' <summary>
''' Reads installation information from the registry
''' </summary>
''' <remarks>
''' <example>
''' [VB Example]
''' <code>
''' Dim I as Installation ' Note: Registry values are cached such that they are not all constantly updated
''' Dim nScenario as Long
''' nScenario = I.GetInstallationScenario
''' Select Case nScenario
''' Case Constants.ScenarioInstallation
''' ''' Running in a new install.
''' Call LSB.WriteLogFile( "Running Installation Scenario")
''' Case Constants.ScenarioDeveloper
''' Call LSB.WriteLogFile( "Running Development Environment")
''' End Select
''' </code>
''' </example>
''' 
''' <example>
''' [C# Example]
''' <code>
''' Installation I = new Installation(); // Note: Registry values are cached such that they are not all constantly updated
''' int nScenario;
''' nScenario = I.GetInstallationScenario();
''' Switch(nScenario)
''' {
''' case Constants.InstallationString.ScenarioInstallation: // Running in a new install.
''' LSB.WriteLogFile("... Running Installation Scenario");
''' break;
''' case Constants.InstallationString.ScenarioDeveloper:
''' LSB.WriteLogFile("... Running Development Environment");
''' break;
''' }
''' </code>
''' </example>
''' 
''' <threadsafety static="false" instance="false"/>
''' </remarks>
<ComClass(Installation.ClassId, Installation.InterfaceId, Installation.EventsId)>
Public Class Installation
    Inherits BaseObject

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "7345b637-6a8c-4d0d-8ab6-91206dd8986c"

    ' Interfaces (default interface)
    Public Const InterfaceId As String = "99830f63-841b-4b0f-a5f5-bcb49d2086d3"

    ' The Event interface has no methods
    Public Const EventsId As String = "b4976ef5-e2ac-48aa-9ac1-065d128ff796"
#End Region

#Region "Constructor"

    Public Sub New()
        ' COM clients can only create the object through a public parameterless constructor, so
        ' this one must stay. It binds the instance to App.SharedInstance.
        MyClass.New(App.SharedInstance)
    End Sub
    
    Public Sub New(ByVal appObject As App)
        ' The base object keeps appObject. It supplies the logger used in every catch block and
        ' the VersionSetup folder used for the library list.
        MyBase.New(appObject)
    End Sub
#End Region


    ''' <summary>
    ''' Method to determine scenario.
    ''' 
    ''' </summary>
    ''' <remarks>
    ''' This registry value is LOCAL MACHINE which is usable on all Terminal Servers.
    ''' Running Scenarios
    ''' 1 - Normal
    ''' 2 - Installation
    ''' 3 - Developer
    ''' 4 - MaintainUsers
    ''' 5 - MaintainReports
    ''' </remarks>
    Public Function GetInstallationScenario() As InstallationScenario
        Try
            Return WeldaVan.Configuration.InstallationShared.GetInstallationScenario()
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            ' A bare Throw rethrows the same exception with its original stack trace, whereas
            ' Throw ex would reset the trace. The log line is written first, so the failure is
            ' recorded even if the caller swallows it.
            Throw
        End Try
    End Function

    Public Function GetDBEngExePath() As String
        Try
            Return WeldaVan.Configuration.InstallationShared.GetDBEngExePath()
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    Public Function GetDBSrvExePath() As String
        Try
            Return WeldaVan.Configuration.InstallationShared.GetDBSrvExePath()
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    Public Function GetCrmExeDir() As String
        Try
            Return WeldaVan.Configuration.InstallationShared.GetCrmExeDir()
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    Public Function GetCrmExeName() As String
        Try
            Return WeldaVan.Configuration.InstallationShared.GetCrmExeName()
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    Public Function GetOutlookExePath() As String
        Try
            Return WeldaVan.Configuration.InstallationShared.GetOutlookExePath()
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    Public Function GetRepManExePath() As String
        Try
            Return WeldaVan.Configuration.InstallationShared.GetRepManExePath()
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    Public Function GetTempPath() As String
        Try
            Return WeldaVan.Configuration.InstallationShared.GetTempPath()
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function


    Public Function GetAppIniPath() As String
        Try
            Return WeldaVan.Configuration.InstallationShared.GetAppIniPath()
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Get an Installation String
    ''' </summary>
    ''' <param name="value">The enumuration for the installation string to get</param>
    ''' <returns>The requested installation string</returns>
    Public Function GetInstallationString(ByVal value As InstallationString) As String
        Try
            Return WeldaVan.Configuration.InstallationShared.GetInstallationString(value)
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Get an Installation String
    ''' </summary>
    ''' <param name="value">The String name  for the installation string to get</param>
    ''' <returns>The requested installation string</returns>
    ''' <remarks>Other objects specify the install/ini path... do not apply to root
    ''' Therefore, the only user of this routine allows only the ini path to be specified.
    ''' </remarks>
    Public Function GetInstallationStringByName(ByVal value As String) As String
        Try
            Return WeldaVan.Configuration.InstallationShared.GetInstallationStringByName(value)
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    Public Function GetCrmLibraryList() As String
        ' This overload passes Nothing so that the folder of the running version setup is used.
        Return GetCrmLibraryList(Nothing)
    End Function


    ''' <summary>
    ''' Installation - Reads library specifications from registry
    ''' </summary>
    ''' <param name="versionSpecificFolderPath"> </param>
    ''' <returns>Library keys / ini keys.</returns>
    ''' <remarks>
    ''' LibraryList is in the format of library keys followed by ini keys
    ''' i.e. VML=MDI50_INI_FILE
    ''' VML=MDI50_INI_FILE
    ''' CSL=MDI51_INI_FILE
    ''' CSL=MDI51_INI_FILE
    ''' </remarks>
    Public Function GetCrmLibraryList(ByVal versionSpecificFolderPath As String) As String
        Try
            ' Only Nothing selects the current version folder. An empty string is not Nothing and
            ' is passed on unchanged.
            If versionSpecificFolderPath Is Nothing Then
                versionSpecificFolderPath = AppObject.VersionSetup.FolderFullPath
            End If

            Return WeldaVan.Configuration.InstallationShared.GetCrmLibraryList(versionSpecificFolderPath)
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function


    Public Sub SetCrmLibraryList(libraryList As String)
        Try
            ' Failures are logged and rethrown, so the caller still sees that the library list was
            ' not stored.
            WeldaVan.Configuration.InstallationShared.SetCrmLibraryList(libraryList)
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Sub

    Public Function GetBaseDataPath() As String
        Try
            Return WeldaVan.Configuration.InstallationShared.GetBaseDataPath()
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Every member forwards to InstallationShared, so this class creates no internal object of its
    ''' own.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function


    Public Sub UpdateValueFromOverride(ByVal section As String, ByVal name As String, ByRef value As Object)
        ' There is no Try here, so failures reach the caller without being written to the log. The
        ' value is passed on ByRef, so the shared routine can replace the caller's value in place.
        WeldaVan.Configuration.InstallationShared.UpdateValueFromOverride(section, name, value)
    End Sub


    Public Function GetCompatibilityVersion() As Decimal
        ' Like the environment members below, this has no Try, so failures are not written to the
        ' log.
        Return WeldaVan.Configuration.InstallationShared.GetCompatibilityVersion()
    End Function

    ''' <summary>
    ''' Determine the 365 domain current environment.
    ''' </summary>
    ''' <returns></returns>
    <ComVisible(False)>
    Public Function Get365DomainEnvironment() As BraberexDomain
        ' The ComVisible(False) attribute hides this from COM callers, so only .NET callers can
        ' use it.
        Return WeldaVan.Configuration.InstallationShared.Get365DomainEnvironment()
    End Function

    ''' <summary>
    ''' Whether we are in the DEV envronment
    ''' </summary>
    Public ReadOnly Property IsDevelopmentEnvironment As Boolean
        Get
            Return WeldaVan.Configuration.InstallationShared.IsDevelopmentEnvironment
        End Get
    End Property

    ''' <summary>
    ''' Whether we are in the QA envronment
    ''' </summary>
    Public ReadOnly Property IsQaEnvironment As Boolean
        Get
            Return WeldaVan.Configuration.InstallationShared.IsQaEnvironment
        End Get
    End Property

    ''' <summary>
    ''' Whether we are in the LIVE envronment
    ''' </summary>
    Public ReadOnly Property IsLiveEnvironment As Boolean
        Get
            Return WeldaVan.Configuration.InstallationShared.IsLiveEnvironment
        End Get
    End Property

    Public Function Get365Domain() As String
        Try
            Return WeldaVan.Configuration.InstallationShared.Get365Domain()
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    Public Function DeleteReportPbd(appProfile As AppProfile) As Boolean
        Try
            ' An exception is logged and rethrown, never turned into a False result. The same
            ' applies to every Delete method in this class.
            Return WeldaVan.Configuration.InstallationShared.DeleteReportPbd(appProfile)
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    Public Function DeleteReportFullStates(appProfile As AppProfile) As Boolean
        Try
            Return WeldaVan.Configuration.InstallationShared.DeleteReportFullStates(appProfile)
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    Public Function DeleteCachedApiVersion(profileId As String) As Boolean
        Try
            Return WeldaVan.Configuration.InstallationShared.DeleteCachedApiVersion(profileId)
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    Public Function DeleteDatabasePings() As Boolean
        Try
            Return WeldaVan.Configuration.InstallationShared.DeleteDatabasePings()
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    Public Function DeleteSearchPreferences() As Boolean
        Try
            Return WeldaVan.Configuration.InstallationShared.DeleteSearchPreferences
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    Public Function DeleteApplicationPreferences() As Boolean
        Try
            Return WeldaVan.Configuration.InstallationShared.DeleteApplicationPreferences
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    Public Function DeleteProfileXml() As Boolean
        Try
            Return WeldaVan.Configuration.InstallationShared.DeleteProfileXml
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    Public Function DeleteLoginCache() As Boolean
        Try
            Return WeldaVan.Configuration.InstallationShared.DeleteLoginCache()
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    Public Function DeleteIEData() As Boolean
        Try
            Return WeldaVan.Configuration.InstallationShared.DeleteIEData
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function

    Public Function DeleteLogs() As Boolean
        Try
            Return WeldaVan.Configuration.InstallationShared.DeleteLogs
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString())
            Throw
        End Try
    End Function
End Class
End Namespace
