Imports WeldaVan.BraberexClientService
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Imports Microsoft.Win32
Imports System.ServiceModel
Imports WeldaVan.Shared
Imports WeldaVan.Database
Imports System.ServiceModel.Description
Imports System.Configuration
Imports WeldaVan.Core.IECacheHelper

#If CONFIG = "Lib_X86_Debug" OrElse CONFIG = "Lib_X86_Release" Then
Imports WeldaVan.AppFramework
#End If

Namespace Configuration
    ''' <summary>
    ''' Specifies the path to the shared installation for the CRM.
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class InstallationShared

        Private Const _CrmExeName As String = "pscrm7.exe"

        'General Constants

        ''' <summary>
        ''' The main company name for WeldaVan
        ''' </summary>
        ''' <remarks></remarks>
        Private Const _CompanyName As String = "WeldaVan"

        ''' <summary>
        ''' The main product/app name
        ''' </summary>
        ''' <remarks></remarks>
        Private Const _ProductName As String = "WeldaVan CRM 7"

        ''' <summary>
        ''' A relative directory containing application images
        ''' </summary>
        ''' <remarks></remarks>
        Private Const _ImagesName As String = "Images"

        ''' <summary>
        ''' The environment variable used to store the root directory of a SQLAnywhere 16 install
        ''' </summary>
        ''' <remarks></remarks>
        Private Const _SqlAnyEnvVar As String = "SQLANY16"

        ''' <summary>
        ''' A relative directory containing 32 bit SQLAnywhere executables
        ''' </summary>
        ''' <remarks></remarks>
        Private Const _SqlAnyBinDir As String = "Bin32"
        Private Const _AppPathKeyBase As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\"
        Private Const REGKEY_CURRENTUSER_BASE As String = "HKEY_CURRENT_USER\Software\WeldaVan"
        Private Const REGKEY_CURRENTUSER_CRM As String = "HKEY_CURRENT_USER\Software\WeldaVan\CRM"
        Private Const REGKEY_CRM_OVERRIDES As String = "HKEY_CURRENT_USER\Software\WeldaVan\CRM\Overrides"

        'Login module constants
        Private Const DEFAULT_DOMAIN As String = "cloudcrm.example"
        Private Const DEVELOPMENT_DOMAIN As String = "cloudcrm-dev.example"
        Private Const QA_DOMAIN As String = "cloudcrm-qa.example"

        ''' <summary>
        ''' NotSet marks that the registry has not been read yet.
        ''' </summary>
        Private Shared _installationScenario As InstallationScenario = InstallationScenario.NotSet
        Private Shared _crmLibraryList As String

        ''' <summary>
        ''' Keys are lowercased old names and member names, filled once by the shared constructor.
        ''' </summary>
        Private Shared _installationStringLookup As New Dictionary(Of String, InstallationString)

        ' cached value of _365Domain
        Private Shared _365Domain As String

        ''' <summary>
        ''' Builds the name lookup from every public static field of InstallationString, adding each
        ''' OldName and the field's own name, both lowercased. Dictionary.Add throws on a duplicate
        ''' key. Two fields sharing an old name, or an old name equal to another field's name
        ''' ignoring case, therefore makes this type fail to initialise on first use.
        ''' </summary>
        Shared Sub New()
            Dim fields() As Reflection.FieldInfo = GetType(InstallationString).GetFields(Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public)
            For Each fieldInfo As Reflection.FieldInfo In fields
                Dim value As InstallationString = CType(fieldInfo.GetValue(Nothing), InstallationString)
                Dim attributes As Object() = fieldInfo.GetCustomAttributes(GetType(OldNameAttribute), False)
                For Each att As OldNameAttribute In attributes
                    _installationStringLookup.Add(att.OldName.ToLower, value)
                Next
                _installationStringLookup.Add(value.ToString.ToLower, value)
            Next
        End Sub

        Public Shared Function GetInstallationScenario() As InstallationScenario
            If _installationScenario = InstallationScenario.NotSet Then

                ' The HKLM value wins; the HKCU value is only the default used when the HKLM value
                ' name is absent. Registry.GetValue returns Nothing when the key itself is absent.
                Dim _scenario As String = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "InstallationScenario",
                                                            Registry.GetValue(REGKEY_CURRENTUSER_BASE, "InstallationScenario", ""))

                ' Only "braberexhostedcloud", in any case, selects the hosted cloud. A missing
                ' or empty value, or any other value, gives LocalCrmClient. The result is cached
                ' for the life of the process.
                Select Case LCase(_scenario)
                    Case "braberexhostedcloud"
                        _installationScenario = InstallationScenario.BraberexHostedCloud
                    Case Else
                        _installationScenario = InstallationScenario.LocalCrmClient
                End Select
            End If
            Return _installationScenario
        End Function


        ''' <summary>
        ''' Returns the fully qualified path to a SQL Anywhere 16 engine used to start,stop, and configure the local database software
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetDBEngExePath() As String
            ' Yields "<SQLANY16>\Bin32\dbeng16.exe". Path.Combine throws ArgumentNullException
            ' when the SQLANY16 environment variable is not set.
            Return IO.Path.Combine(IO.Path.Combine(Environment.GetEnvironmentVariable(_SqlAnyEnvVar), _SqlAnyBinDir), "dbeng16.exe")
        End Function

        ''' <summary>
        ''' Returns the fully qualified path to a SQL Anywhere 16 network server executable
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetDBSrvExePath() As String
            Return IO.Path.Combine(IO.Path.Combine(Environment.GetEnvironmentVariable(_SqlAnyEnvVar), _SqlAnyBinDir), "dbsrv16.exe")
        End Function

        ''' <summary>
        ''' Specifies the directory containing the CRM executable
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetCrmExeDir() As String
            Return GetInstallationString(InstallationString.AppProgramFilesPath)
        End Function

        ''' <summary>
        ''' Specifies the name of the CRM executable file
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetCrmExeName() As String
            Return _CrmExeName
        End Function

        ''' <summary>
        ''' Specifies the fully qualified path to the outlook.exe in order to launch it.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetOutlookExePath() As String
            ' Reads the default value of the App Paths key. Returns "" when that value is absent
            ' and Nothing when the key is absent.
            Return My.Computer.Registry.GetValue(_AppPathKeyBase & "OUTLOOK.EXE", "", "")
        End Function

        ''' <summary>
        ''' Specifies the fully qualified path to the Replication Manager program
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetRepManExePath() As String
            Return My.Computer.Registry.GetValue(_AppPathKeyBase & "ReplicationManager.exe", "", "")
        End Function

        ''' <summary>
        ''' Specifies the directory of the appropriate temp file location for writing files
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetTempPath() As String
            Return Path.GetTempPath
        End Function

        ''' <summary>
        ''' Specifies the fully qualified path to the ini file used by this CRM
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetAppIniPath() As String
            Return GetInstallationString(InstallationString.AppIni)
        End Function

        ''' <summary>
        ''' Main function for retrieving installation path strings
        ''' </summary>
        ''' <param name="value">The <see cref="T:WeldaVan.Configuration.InstallationString" /> you want to retrieve data for</param>
        ''' <returns></returns>
        ''' <remarks>Throws <see cref="T:System.ArgumentException" /> if value is unknown</remarks>
        Public Shared Function GetInstallationString(ByVal value As InstallationString) As String
            ' Paths are composed recursively from their parents. For example, BaseDataPath
            ' "D:\Data" gives AppIni "D:\Data\WeldaVan\WeldaVan CRM 7\Settings\pscrmapp.ini".
            ' Every value built on BaseDataPath throws when that registry value is unset. Every
            ' value built on AppProgramFilesPath throws when the App Paths entry is blank.
            Select Case value
                Case InstallationString.AppExeName
                    Return _CrmExeName
                Case InstallationString.BaseDataPath
                    ' Unlike GetBaseDataPath there is no fallback here: a missing or empty value
                    ' throws ApplicationException.
                    Dim baseDataPath As String = My.Computer.Registry.GetValue(GetInstallationString(InstallationString.MachineCompanyKey), "BaseDataPath", "")
                    If String.IsNullOrEmpty(baseDataPath) Then
                        Throw New ApplicationException("The Base Data Path has not been set.")
                    End If
                    Return baseDataPath
                Case InstallationString.CompanyDataPath
                    Return IO.Path.Combine(GetInstallationString(InstallationString.BaseDataPath), _CompanyName)
                Case InstallationString.CompanyProfilesIni
                    Return IO.Path.Combine(GetInstallationString(InstallationString.CompanyDataPath), "Profiles.ini")
                Case InstallationString.AppDataPath
                    Return IO.Path.Combine(GetInstallationString(InstallationString.CompanyDataPath), _ProductName)
                Case InstallationString.CompanyProgramFilesPath
                    Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), _CompanyName)
                Case InstallationString.CompanyCommonFilesPath
                    Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "WeldaVan Shared")
                Case InstallationString.CompanyPSCorePath
                    Return IO.Path.Combine(GetInstallationString(InstallationString.CompanyCommonFilesPath), "PSCore")
                Case InstallationString.AppProgramFilesPath
                    ' Uses its own literal rather than _CrmExeName, so renaming the constant does
                    ' not change which App Paths entry is read. The entry holds the full
                    ' executable path, and only its directory is returned.
                    Dim exePath As String = My.Computer.Registry.GetValue(_AppPathKeyBase & "pscrm7.exe", "", "")
                    If String.IsNullOrEmpty(exePath) Then
                        Throw New Exception("pscrm7.exe app path is blank or not specified")
                    End If
                    Return IO.Path.GetDirectoryName(exePath)
                Case InstallationString.XMLAPICommonFilesPath
                    Return IO.Path.Combine(GetInstallationString(InstallationString.CompanyCommonFilesPath), "XML API")
                Case InstallationString.XMLAPIAddonCommonFilesPath
                    Return IO.Path.Combine(GetInstallationString(InstallationString.XMLAPICommonFilesPath), "Add-ons")
                Case InstallationString.XMLAPIPluginCommonFilesPath
                    Return IO.Path.Combine(GetInstallationString(InstallationString.XMLAPICommonFilesPath), "Plug-ins")
                Case InstallationString.XMLAPIExtensionCommonFilesPath
                    Return IO.Path.Combine(GetInstallationString(InstallationString.XMLAPICommonFilesPath), "Extensions")
                Case InstallationString.XMLAPISharedCommonFilesPath
                    Return IO.Path.Combine(GetInstallationString(InstallationString.XMLAPICommonFilesPath), "Shared")
                Case InstallationString.XMLAPIVersionSpecificCommonFilesPath
                    Return IO.Path.Combine(GetInstallationString(InstallationString.XMLAPICommonFilesPath), "Version Specific")
                Case InstallationString.OperaCommonFilesPath
                    Return IO.Path.Combine(GetInstallationString(InstallationString.CompanyCommonFilesPath), "Opera")
                Case InstallationString.AppSettingsPath
                    Return IO.Path.Combine(GetInstallationString(InstallationString.AppDataPath), "Settings")
                Case InstallationString.AppProfilesPath
                    Return IO.Path.Combine(GetInstallationString(InstallationString.AppDataPath), "Profiles")
                Case InstallationString.AppIni
                    Return IO.Path.Combine(GetInstallationString(InstallationString.AppSettingsPath), "pscrmapp.ini")
                Case InstallationString.AppVersionIni
                    Return IO.Path.Combine(GetInstallationString(InstallationString.AppSettingsPath), "version.ini")
                Case InstallationString.AppHelpPath
                    Return IO.Path.Combine(GetInstallationString(InstallationString.AppDataPath), "Help")
                Case InstallationString.AppHelpIni
                    Return IO.Path.Combine(GetInstallationString(InstallationString.AppHelpPath), "help.ini")
                Case InstallationString.TempPath
                    Return GetTempPath()
                Case InstallationString.AppImagesPath
                    Return IO.Path.Combine(GetInstallationString(InstallationString.AppProgramFilesPath), _ImagesName)
                Case InstallationString.XMLAPIImagesPath
                    Return IO.Path.Combine(GetInstallationString(InstallationString.XMLAPICommonFilesPath), _ImagesName)
                Case InstallationString.UserCompanyKey
                    ' Path.Combine only joins with a backslash here, giving registry paths such as
                    ' "HKEY_LOCAL_MACHINE\Software\WeldaVan\WeldaVan CRM 7".
                    Return IO.Path.Combine("HKEY_CURRENT_USER\Software", _CompanyName)
                Case InstallationString.MachineCompanyKey
                    Return IO.Path.Combine("HKEY_LOCAL_MACHINE\Software", _CompanyName)
                Case InstallationString.UserAppKey
                    Return IO.Path.Combine(GetInstallationString(InstallationString.UserCompanyKey), _ProductName)
                Case InstallationString.MachineAppKey
                    Return IO.Path.Combine(GetInstallationString(InstallationString.MachineCompanyKey), _ProductName)
                Case InstallationString.DSNOverrideKey
                    Return IO.Path.Combine(GetInstallationString(InstallationString.MachineAppKey), "DSNOverride")
                Case InstallationString.LoginSettingsKey, InstallationString.Settings
                    Return IO.Path.Combine(GetInstallationString(InstallationString.UserCompanyKey), "Login")
                Case InstallationString.AppSystemDataPath
                    Return IO.Path.Combine(GetInstallationString(InstallationString.AppDataPath), "System Data")
                Case InstallationString.None
                    Return ""
                Case InstallationString.CRMCore
                    ' The CRM core is installed with the CRM program.
                    Return GetInstallationString(InstallationString.AppProgramFilesPath)
                ' Reached by any InstallationString value without a Case above, so a new member
                ' needs its own Case.
                Case Else
                    Throw New ArgumentException("Unknown InstallationString: " & value.ToString, "value")
            End Select
        End Function

        ''' <summary>
        ''' Used when dealing with old code which relied on a string naming scheme (eg. cmMachAppRegKey), now using seamless method
        ''' </summary>
        ''' <param name="value">The named installation path you want to retrieve</param>
        ''' <returns></returns>
        ''' <remarks>Throws <see cref="T:System.ArgumentException" /> if value is unknown</remarks>
        Public Shared Function GetInstallationStringByName(value As String) As String
            ' Both old names and current member names are accepted, ignoring case. A Nothing
            ' argument fails on ToLower before the lookup. The error message shows the lowercased
            ' name.
            value = value.ToLower
            If _installationStringLookup.ContainsKey(value) Then
                Return GetInstallationString(_installationStringLookup(value))
            End If
            Throw New ArgumentException("Unknown InstallationString: " & value, "value")
        End Function


        ''' <summary>
        ''' Replaces the cached list; an empty or blank value makes the next GetCrmLibraryList call
        ''' rebuild it.
        ''' </summary>
        Public Shared Sub SetCrmLibraryList(libraryList As String)
            _crmLibraryList = libraryList
        End Sub


        Public Shared Function GetCrmLibraryList() As String
            Return GetCrmLibraryList(Nothing)
        End Function

        ''' <summary>
        ''' The list is built once and cached in _crmLibraryList. Later calls return the cached list
        ''' and ignore versionSpecificFolderPath until SetCrmLibraryList is given an empty or blank
        ''' value. Trim of Nothing gives "", so an unset list counts as blank.
        ''' </summary>
        Public Shared Function GetCrmLibraryList(versionSpecificFolderPath As String) As String
            If Trim(_crmLibraryList) = "" Then
                Dim exeDir As String = Nothing
                Dim sb As New StringBuilder
                ' In the hosted cloud scenario only the six version-specific libraries are listed,
                ' and the caller must pass their folder or ApplicationException is thrown. For a
                ' local client that folder defaults to the executable directory.
                If GetInstallationScenario() <> InstallationScenario.BraberexHostedCloud Then
                    exeDir = GetCrmExeDir()
                    sb.Append(exeDir & "\Express.pbd;")
                    sb.Append(exeDir & "\PRAPPLIC.pbd;")
                    sb.Append(exeDir & "\pscomui.pbd;")
                    sb.Append(exeDir & "\busobjs.pbd;")
                    sb.Append(exeDir & "\PSCRMAPP.pbd;")
                    sb.Append(exeDir & "\ADMIN.pbd;")
                    sb.Append(exeDir & "\GENERAL.pbd;")
                    sb.Append(exeDir & "\EXPLORER.pbd;")
                    sb.Append(exeDir & "\COMPANY.pbd;")
                    sb.Append(exeDir & "\CONTACT.pbd;")
                    sb.Append(exeDir & "\DIVISION.pbd;")
                    sb.Append(exeDir & "\DOCUMENT.pbd;")
                    sb.Append(exeDir & "\LEAD.pbd;")
                    sb.Append(exeDir & "\PROBLEM.pbd;")
                    sb.Append(exeDir & "\QUOTE.pbd;")
                    sb.Append(exeDir & "\campaign.pbd;")
                    sb.Append(exeDir & "\OPERA.pbd;")
                    sb.Append(exeDir & "\access.pbd;")
                    sb.Append(exeDir & "\EXCHENT.pbd;")
                    sb.Append(exeDir & "\offline.pbd;")
                    sb.Append(exeDir & "\ODBC_ACCOUNTS.pbd;")
                    sb.Append(exeDir & "\dbupdatershared.pbd;")
                    sb.Append(exeDir & "\ANCESTOR.pbd;")
                    sb.Append(exeDir & "\FRAMEWRK.pbd;")
                    sb.Append(exeDir & "\RELATION.pbd;")
                    sb.Append(exeDir & "\IMPORT.pbd;")
                    sb.Append(exeDir & "\PSAppFramework.pbd;")
                    sb.Append(exeDir & "\QCKAPSRV.pbd;")
                    sb.Append(exeDir & "\QCKDWSRV.pbd;")
                    sb.Append(exeDir & "\QCKWNSRV.pbd;")
                    sb.Append(exeDir & "\QCKMAIN.pbd;")
                    sb.Append(exeDir & "\PFCWNSRV.pbd;")
                    sb.Append(exeDir & "\PFCDWSRV.pbd;")
                    sb.Append(exeDir & "\PFCMAIN.pbd;")
                    sb.Append(exeDir & "\PFCAPSRV.pbd;")

                    If versionSpecificFolderPath Is Nothing Then
                        versionSpecificFolderPath = exeDir
                    End If
                End If

                If versionSpecificFolderPath Is Nothing Then
                    Throw New ApplicationException("No path was supplied to the version specific folder")
                End If
                ' Every entry ends with a semicolon, so the list carries a trailing one. For
                ' example, exeDir "C:\CRM" gives "C:\CRM\Express.pbd;C:\CRM\PRAPPLIC.pbd;...".
                ' Entries keep the order written here.
                sb.Append(versionSpecificFolderPath & "\intdw.pbd;")
                sb.Append(versionSpecificFolderPath & "\intnlobj.pbd;")
                sb.Append(versionSpecificFolderPath & "\prospcom.pbd;")
                sb.Append(versionSpecificFolderPath & "\adminobj.pbd;")
                sb.Append(versionSpecificFolderPath & "\COMBase.pbd;")
                sb.Append(versionSpecificFolderPath & "\COMPFC.pbd;")
                SetCrmLibraryList(sb.ToString)
            End If
            Return _crmLibraryList
        End Function

#Region "Deprecated Functions for Desktop Configuration"

        ''' <summary>
        ''' Specifies path for where to store machine specific data (such as temp files)
        ''' </summary>
        ''' <returns>
        ''' Returns installation specific BaseDataPath (value is taken from the registry.
        ''' If no registry value is found then function returns path to LocalApplicationData folder.
        ''' </returns>
        ''' <remarks></remarks>
        Public Shared Function GetBaseDataPath() As String
            ' Falls back to LocalApplicationData when the value is empty or the key is missing,
            ' since Nothing compares equal to "" in Visual Basic.
            Dim baseDataPath As String = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "BaseDataPath", "")
            If baseDataPath = "" Then ' Not specified in registry
                baseDataPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            End If
            Return baseDataPath
        End Function

        ''' <summary>
        ''' Purpose is to read current and max versions out of the version.ini file.
        ''' But values can be overriden by Registry settings.
        ''' </summary>
        ''' <param name="section">The section within version.ini file which will be read into data store during setup time.</param>
        ''' <param name="name">The value within respective section of version.ini file.</param>
        ''' <param name="value">Value defined in registry.</param>
        ''' <returns>
        ''' Returns 1 if value was successfully read from registry HKCU—Software\WeldaVan\CRM\Overrides.
        ''' In this case, value of the local variable in startupfw.pbl is replaced with this return value. 
        ''' If function returns 0, then value isn’t overriden by registry.
        ''' </returns>
        ''' <remarks></remarks>
        Public Shared Function UpdateValueFromOverride(ByVal section As String, ByVal name As String, ByRef value As Object) As Integer
            ' The sentinel default tells an absent value apart from one set to an empty string, so
            ' an empty override still replaces value and returns 1. The key read is
            ' Overrides\<section>.
            Dim result As String = Registry.GetValue(Path.Combine(REGKEY_CRM_OVERRIDES, section), name, "##NO_VALUE_SET##")
            If result Is Nothing OrElse result = "##NO_VALUE_SET##" Then
                Return 0
            Else
                value = result
                Return 1
            End If
        End Function

#End Region

        Public Shared Function Get365Domain() As String
            ' Read once and cached; a missing or empty EnvironmentDomain falls back to
            ' DEFAULT_DOMAIN.
            If _365Domain Is Nothing Then
                _365Domain = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "EnvironmentDomain", "")
                If String.IsNullOrEmpty(_365Domain) Then
                    _365Domain = DEFAULT_DOMAIN
                End If
            End If
            Return _365Domain
        End Function

        Public Shared Function Get365DomainAddress(domain As BraberexDomain) As String
            Select Case domain
                Case BraberexDomain.Development
                    Return DEVELOPMENT_DOMAIN
                Case BraberexDomain.Live
                    Return DEFAULT_DOMAIN
                Case BraberexDomain.QA
                    Return QA_DOMAIN
            End Select
            ' Returned for any BraberexDomain value not listed above.
            Return Nothing
        End Function

        'verbose property access for checking is app is in DEV mode
        Public Shared Function Get365DomainEnvironment() As BraberexDomain
            ' Any domain other than the development and QA domains, including a custom one,
            ' reports Live here, even though IsLiveEnvironment is then False.
            If InstallationShared.IsDevelopmentEnvironment Then
                Return BraberexDomain.Development
            ElseIf InstallationShared.IsQaEnvironment Then
                Return BraberexDomain.QA
            Else
                Return BraberexDomain.Live
            End If
        End Function

        'short version of above for simple boolean checks
        Public Shared ReadOnly Property IsDevelopmentEnvironment As Boolean
            Get
                ' Exact, case-sensitive comparison with the cached domain.
                If InstallationShared.Get365Domain = DEVELOPMENT_DOMAIN Then
                    Return True
                End If
                Return False
            End Get
        End Property

        Public Shared ReadOnly Property IsQaEnvironment As Boolean
            Get
                If InstallationShared.Get365Domain = QA_DOMAIN Then
                    Return True
                End If
                Return False
            End Get
        End Property

        Public Shared ReadOnly Property IsLiveEnvironment As Boolean
            Get
                If InstallationShared.Get365Domain = DEFAULT_DOMAIN Then
                    Return True
                End If
                Return False
            End Get
        End Property

        Public Shared Function GetCompatibilityVersion() As Decimal
            Dim versionValue As String = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\CRM", "CompatibilityVersion", "")
            ' Returns -1 when the value is missing or not numeric. IsNumeric and CDec both follow
            ' the current culture's number format.
            If versionValue IsNot Nothing AndAlso IsNumeric(versionValue) Then
                Return CDec(versionValue)
            Else
                Return -1
            End If
        End Function

        Public Shared Function DeleteReportPbd(profile As AppProfile) As Boolean
            Dim reportListFile As String = Path.Combine(profile.GetAppKeywordData(AppProfileKeyword.ProfileReportsPath), "reportlist.txt")

            If File.Exists(reportListFile) Then
                File.Delete(reportListFile)
            End If

            ' Clears this profile's subtree under CacheManager and DwManager. With
            ' throwOnMissingSubKey False, an absent profile subtree is a no-op.
            Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\WeldaVanCRM", True)
            Dim profileId As String = profile.AppObject.GetProfile
            Dim subKey As RegistryKey = key.OpenSubKey("CacheManager", True)
            If subKey IsNot Nothing Then
                subKey.DeleteSubKeyTree(profileId, False)
                subKey.Close()
            End If

            subKey = key.OpenSubKey("DwManager", True)
            If subKey IsNot Nothing Then
                subKey.DeleteSubKeyTree(profileId, False)
                subKey.Close()
            End If

            key.Close()

            Return True
        End Function

        Public Shared Function DeleteReportFullStates(profile As AppProfile) As Boolean
            ' Directory.GetFiles throws if the profile cache folder does not exist. Only files
            ' matching *.psdwfs are removed.
            For Each filePath As String In Directory.GetFiles(profile.GetAppKeywordData(AppProfileKeyword.ProfileCachePath), "*.psdwfs")
                File.Delete(filePath)
            Next
            Return True
        End Function

        Public Shared Function DeleteCachedApiVersion(profileId As String) As Boolean
            Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\WeldaVan\Profiles\" + profileId, True)
            ' A missing profile key or value is ignored, and the method returns True either way.
            If (key IsNot Nothing) Then
                key.DeleteValue("Cache Api Version", False)
                key.Close()
            End If
            Return True
        End Function

        Public Shared Function DeleteDatabasePings() As Boolean
            Dim cf As ChannelFactory(Of IProfileHandler) = Nothing
            ' cf starts as Nothing and is closed afterwards, so CreateProfileClient must assign
            ' it.
            Dim profileClient As IProfileHandler = Database.Utility.CreateProfileClient(cf)
            Try
                profileClient.ClearPingCache()
                cf.Close()
            Catch
                cf.Abort()
                Throw
            End Try
            Return True
        End Function

        Public Shared Function DeleteSearchPreferences() As Boolean
            Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\WeldaVan\WeldaVan CRM 7", True)
            ' An absent Search subtree is ignored. These Delete methods always return True and
            ' report failures only by throwing.
            key.DeleteSubKeyTree("Search", False)
            key.Close()
            Return True
        End Function

        Public Shared Function DeleteApplicationPreferences() As Boolean
            Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\WeldaVan\WeldaVan CRM 7", True)
            key.DeleteSubKeyTree("GridStyle", False)
            key.DeleteSubKeyTree("Settings", False)
            key.Close()

            ' Visual Basic SaveSetting stores values under this key, so this clears settings saved
            ' that way under these application names.
            key = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\WeldaVan CRM 7", True)
            key.DeleteSubKeyTree("TaskList", False)
            key.Close()

            key = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings", True)
            key.DeleteSubKeyTree("PSCRMDotNet", False)
            key.Close()

            Return True
        End Function

        Public Shared Function DeleteProfileXml() As Boolean
            Dim profileXmlPath As String = Path.Combine(GetInstallationString(InstallationString.AppProfilesPath), "Profiles.xml")
            If File.Exists(profileXmlPath) Then
                File.Delete(profileXmlPath)
            End If
            Return True
        End Function

        Public Shared Function DeleteLoginCache() As Boolean
            Dim _path As String = Path.Combine(GetInstallationString(InstallationString.AppProfilesPath), "Cache")

            Dim _key As String = GetInstallationString(InstallationString.LoginSettingsKey)

            ' ClientCachePath holds a name relative to Profiles\Cache. When it is empty the
            ' combined path is the Cache folder itself. File.Exists is False for a folder, so
            ' nothing is deleted.
            _path = Path.Combine(_path, Registry.GetValue(_key, "ClientCachePath", ""))
            If File.Exists(_path) Then
                File.Delete(_path)
            End If
            ' Reset afterwards so the deleted cache file is not referenced again.
            ' Registry.SetValue creates the key if it is absent.
            Registry.SetValue(_key, "ClientCachePath", "")
            Return True
        End Function

        Public Shared Function DeleteIEData() As Boolean
            ' Only entries for the http address of the current domain are targeted.
            IECacheHelper.ClearCache("http://" & Get365Domain)
            Return True
        End Function

        Public Shared Function DeleteLogs() As Boolean
            Dim logFileLocation As String = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\WeldaVanFramework", "LogFileLocation", Nothing)
            ' Nothing is deleted when LogFileLocation is missing or blank; the value names a
            ' single file, not a folder.
            If Not String.IsNullOrWhiteSpace(logFileLocation) Then
                If File.Exists(logFileLocation) Then File.Delete(logFileLocation)
            End If
            Return True
        End Function

    End Class

End Namespace
