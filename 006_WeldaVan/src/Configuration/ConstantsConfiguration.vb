' Enumerations for installation settings: how the product is installed, which installation path,
' file or registry key string is asked for, and which hosted domain is targeted.
' InstallationString entries carry OldName attributes for their earlier names, and several are
' marked obsolete.
Imports System.Runtime.InteropServices

Namespace Configuration
Public Enum InstallationScenario
	NotSet = 0
	LocalCrmClient = 1
	BraberexHostedCloud = 2
End Enum

''' <summary>
''' COM callers pass these as plain numbers, so existing values must keep their numbers and new
''' entries take the next free one.
''' </summary>
<ComVisible(True)> _
Public Enum InstallationString
	<OldName("")> _
	None = 0
	AppExeName = 1
	<OldName("sysappdatapath")> _
	BaseDataPath = 2
	CompanyDataPath = 3
	AppDataPath = 4
	CompanyProgramFilesPath = 5
	CompanyCommonFilesPath = 6
	CompanyPSCorePath = 7
	<Obsolete()> _
	CompanyProfilesIni = 8
	AppProgramFilesPath = 9
	XMLAPICommonFilesPath = 10
	XMLAPIAddonCommonFilesPath = 11
	XMLAPIPluginCommonFilesPath = 12
	XMLAPISharedCommonFilesPath = 13
	XMLAPIVersionSpecificCommonFilesPath = 14
	<Obsolete()> _
	OperaCommonFilesPath = 15
	<Obsolete(), OldName("AppSettingPath")> _
	AppSettingsPath = 16
	<Obsolete()> _
	AppIni = 17
	<Obsolete()> _
	AppVersionIni = 18
	<Obsolete()> _
	AppHelpPath = 19
	<Obsolete()> _
	AppHelpIni = 20
	''' <summary>
	''' One value can carry several OldName attributes, so both earlier names lead to TempPath.
	''' </summary>
	<OldName("CompanyTempPath"), OldName("AppTempPath")> _
	TempPath = 21
	AppImagesPath = 22
	XMLAPIImagesPath = 23
	UserCompanyKey = 24
	MachineCompanyKey = 25
	<OldName("AppKey")> _
	UserAppKey = 26
	MachineAppKey = 27
	DSNOverrideKey = 28
	AppProfilesPath = 29
	LoginSettingsKey = 30
	AppSystemDataPath = 31
	XMLAPIExtensionCommonFilesPath = 32
	CRMCore = 33
	''' <summary>
	''' 016's name for the login settings key. A value of its own: the lookup by name takes each value's one name.
	''' </summary>
	Settings = 34
End Enum

Public Enum BraberexDomain
	Live = 1
	QA = 2
	Development = 3
	' Names the callers also use.
	Production = Live
	QualityAssurance = QA
	DevelopmentEnvironment = QA
	LiveStaging = Development
	Dev = Development
	Pilot = QA
End Enum
End Namespace
