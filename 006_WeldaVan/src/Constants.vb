' Two nine-digit version strings, which VersionSetup compares as text, and the keywords for
' application profile paths; two of the keywords keep older names through OldName.
Imports WeldaVan.Configuration

Module Constants
	Public Const VER_DOTNETVERSIONSPECIFIC As String = "699417000"
	Public Const VER_INSIDERSFEATURES As String = "699416107"
End Module

Public Enum AppProfileKeyword
	ProfileDataPath
	ProfileListPath
	ProfileSettingsPath
	ProfileCachePath
	ProfileDatabasePath
	<OldName("ProfileReportPath")> _
	ProfileReportsPath
	<OldName("ProfileDocPath")> _
	ProfileDocsPath
	ProfileLogsPath
	ProfileAdvSearchPath
	ProfileIni
	ProfileOfflineIni
	ProfileCurrentIni
	ProfileVersionIni
	ProfileUserIni
	ProfileWindowsUserPath
End Enum
