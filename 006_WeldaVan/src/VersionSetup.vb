' Loads the version-specific API assembly for the App's profile and creates objects from it.
' Initialise takes the API version from a per-user registry cache or, failing that, from a
' database query over a connection built by GetConnectionString. It then loads
' WeldaVan.VersionSpecific.dll, first from the "Current" folder and then from a folder named after
' the version, and checks the version the assembly reports. The shared installation paths are read
' once per process. Initialise must run before GetNewObjectInstance or GetNewNetObjectInstance.
Imports Microsoft.Win32
Imports WeldaVan.Configuration

<LogSection()> _
Friend Class VersionSetup
	Implements IDisposable

	''' <summary>
	''' Section tag given to every logger call in this class.
	''' </summary>
	Private Shared ReadOnly LOG_SECTION As String = WeldaVan.Configuration.FileLogger.GetLogSectionClass()
	''' <summary>
	''' These three shared fields are filled once per process by InitialiseSystemSettings and are
	''' used by every instance.
	''' </summary>
	Private Shared _systemSetupLoaded As Boolean
	Private Shared _baseDataPath As String
	Private Shared _xmlapiPaths As String
	Private _appObject As App
	Private _initialised As Boolean
	Private _profileName As String
	Private _iniFile As INIFile
	Private _dsn As String
	Private _loadedFolderVersion As String
	Private _loadedFolderPath As String
	Private _loadedFullFolderPath As String
	Private _xmlApiAssembly As System.Reflection.Assembly
	Private _xmlApiNetAssembly As System.Reflection.Assembly
	''' <summary>
	''' Set when the current Initialise read the version from the database; this stops a second
	''' database retry when loading fails.
	''' </summary>
	Private _versionLoadedFromDb As Boolean = False

	''' <summary>
	''' Resets the version setup to the uninitialised state, thereby requiring it to be reloaded
	''' </summary>
	Public Sub Reset()
		' Only the flag is cleared, so the next Initialise reruns in full, even for the same
		' profile.
		_initialised = False
	End Sub

	''' <summary>
	''' Reads the BaseDataPath value under HKLM\Software\WeldaVan, read-only. When the key or the
	''' value is absent, it falls back to the local application data folder. A value of any registry
	''' type is turned into text with ToString.
	''' </summary>
	Public Shared Function GetBaseDataPath() As String
		Using softwareKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software", False)
			Using settingKey As RegistryKey = softwareKey.OpenSubKey("WeldaVan", False)
				If settingKey IsNot Nothing Then
					Dim v As Object = settingKey.GetValue("BaseDataPath")

					If v IsNot Nothing Then Return v.ToString
				End If
			End Using
		End Using

		Return GenerateBaseDataPath()
	End Function

	Private Shared Function GenerateBaseDataPath() As String
		Return System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
	End Function

	Public ReadOnly Property Initialised() As Boolean
		Get
			Return _initialised
		End Get
	End Property

	Public ReadOnly Property LoadedVersion() As String
		Get
			Return _loadedFolderVersion
		End Get
	End Property

	Public ReadOnly Property FolderFullPath() As String
		Get
			Return _loadedFullFolderPath
		End Get
	End Property

	Public ReadOnly Property FolderPath() As String
		Get
			Return _loadedFolderPath
		End Get
	End Property

	''' <summary>
	''' The transaction is returned whether or not the connect succeeded; GetVersionFromDB logs its
	''' IsConnected state.
	''' </summary>
	Private Function ConnectNewTransaction() As Sybase.DataWindow.Transaction
		Dim transaction As New Sybase.DataWindow.Transaction()
		ConnectUnencryptedPassword(transaction)
		Return transaction
	End Function

	#Region "Settings"

	''' <summary>
	''' Guarded by _systemSetupLoaded, so later calls keep the first paths read. _xmlapiPaths is the
	''' root that holds the per-version API folders.
	''' </summary>
	Private Shared Sub InitialiseSystemSettings()
		If _systemSetupLoaded Then Return

		_xmlapiPaths = InstallationShared.GetInstallationString(InstallationString.XMLAPIVersionSpecificCommonFilesPath)

		_baseDataPath = GetBaseDataPath()

		_systemSetupLoaded = True
	End Sub

	#End Region

	#Region "Version Getting"

	Enum ProfileVersion
		Version6 = 6
		Version7 = 7
	End Enum

	''' <summary>
	''' A numeric name such as "12" counts as a version 7 profile. Any other name, such as "Default"
	''' or an empty string, counts as version 6, whose settings live in an INI file under the base
	''' data path.
	''' </summary>
	Public Function GetProfileVersion(ByVal profileName As String) As VersionSetup.ProfileVersion
		If IsNumeric(profileName) Then
			Return ProfileVersion.Version7
		Else
			Return ProfileVersion.Version6
		End If
	End Function

	''' <summary>
	''' Caches the database value for the user so the next start skips the query, and records that
	''' the database was already consulted.
	''' </summary>
	Private Function ReloadCacheFromDB() As String
		Dim _dbVersion As String = GetVersionFromDB()
		_appObject.GetLogger.WriteLine("API Version from Database: " & _dbVersion, LOG_SECTION)
		SetCachedVersion(_dbVersion)
		_versionLoadedFromDb = True
		Return _dbVersion
	End Function

	Private Sub SetCachedVersion(ByVal version As String)
		' A blank version is not stored, so an empty database result means the next start queries
		' again.
		If Trim(version) <> "" Then
			Registry.SetValue("HKEY_CURRENT_USER\Software\WeldaVan\Profiles\" & _profileName, "Cache Api Version", version)
		End If
	End Sub

	Private Function GetVersionFromDB() As String

		Dim version As String
		' The query text comes from the SQL_GetXMLAPIVersion resource, and xmlapi_version is read
		' from row 1. The catch filter only logs SQL code -265 on version 6 profiles before
		' rethrowing; other errors propagate unlogged. On any exception Disconnect is skipped, and
		' only the Using blocks dispose the objects.
		Using t As Sybase.DataWindow.Transaction = ConnectNewTransaction()

			Using datastore As New Sybase.DataWindow.DataStore()
				datastore.Create(My.Resources.SQL_GetXMLAPIVersion)
				datastore.SetTransaction(t)

				_appObject.GetLogger.WriteLine("Is transaction connected: " & t.IsConnected.ToString, LOG_SECTION)

				Try
					datastore.Retrieve()
					version = datastore.GetItemString(1, "xmlapi_version")
				Catch exception As Sybase.DataWindow.DbErrorException When exception.SqlDbCode = -265 And GetProfileVersion(_profileName) = ProfileVersion.Version6
					_appObject.GetLogger.WriteLine("Error in GetVersionFromDB: " & exception.SqlErrorText & vbCrLf & "Syntax: " & vbCrLf & exception.SqlSyntax & vbCrLf & "DBCode: " & exception.SqlDbCode, LOG_SECTION)
					Throw
				End Try

			End Using

			t.Disconnect()
		End Using

		Return version
	End Function

	Private Function LoadXmlApiVersion(folderName As String, versionString As String) As System.Reflection.Assembly

		' These fields are set before the load, so they describe the last folder tried even when
		' loading fails.
		_loadedFullFolderPath = IO.Path.Combine(_xmlapiPaths, folderName)
		Dim dllPath As String = IO.Path.Combine(_loadedFullFolderPath, "WeldaVan.VersionSpecific.dll")

		_loadedFolderVersion = versionString
		_loadedFolderPath = folderName
		_appObject.GetLogger.WriteLine("Attempting to load: " & dllPath, LOG_SECTION)

		Dim loadedAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(dllPath)

		'Get the version of the new assembly
		Dim foundVersion As String
		Try
			' The loaded assembly is asked for its own version through a late-bound call.
			Dim obj = Activator.CreateInstance(loadedAssembly.GetType("WeldaVan.VersionSpecific.n_comapp_threadsafe"))
			foundVersion = obj.getxmlapicodeversion()
			obj.dispose()
			obj = Nothing
			_appObject.GetLogger.WriteLine("Loaded Version: " & foundVersion, LOG_SECTION)
		Catch exception As Exception
			' The versions are nine-digit strings, so text comparison orders them like numbers.
			' For example, "651000000" <= "652000000" holds, and the expected version is accepted
			' unchecked.
			If versionString <= "652000000" And GetProfileVersion(_profileName) = ProfileVersion.Version6 Then
				'Version below 6.52 does not have n_comapp_threadsafe, so assume that the expected version is right
				foundVersion = versionString
				_appObject.GetLogger.WriteLine("There was an error getting the loaded version, using " & versionString & " instead because the expected version is 6.52 or lower. " & vbNewLine & exception.Message, LOG_SECTION)
			Else
				_appObject.GetLogger.WriteLine("There was an error getting the expected version, throw. " & vbNewLine & exception.Message, LOG_SECTION)
				Throw
			End If
		End Try


		' Up to "651606000" a mismatch is only logged. Above it, a mismatch in "Current" returns
		' Nothing so the caller tries the versioned folder, and a mismatch elsewhere throws. For
		' example, expecting "699417000" while Current reports "699416107" falls through to folder
		' "699417000".
		If versionString <> foundVersion Then
			_appObject.GetLogger.WriteLine("The version loaded is different from the expected version", LOG_SECTION)
			If versionString > "651606000" Then 'Only required to throw the error for PSCRM6.x, as the incorrect version nr was introduced in that version
				If folderName <> "Current" Then 'NB. current is not required to be updated, and it is unlikely we can control when the API being used state is released to the public
					Throw New Exception("Reported internal API version was incorrect.  Expected " & Utilities.FormatVersionNumber(versionString) & " but got " & Utilities.FormatVersionNumber(foundVersion))
				Else
					Return Nothing
				End If
			End If
		End If

		Return loadedAssembly
	End Function

	Private Function LoadXmlApiVersion(ByVal versionString As String) As System.Reflection.Assembly

		' Any failure or Nothing from "Current" leads to the folder named after the version;
		' errors from that second attempt reach Initialise.
		Try
			Dim attemptResult As System.Reflection.Assembly = LoadXmlApiVersion("Current", versionString)
			If attemptResult IsNot Nothing Then Return attemptResult
		Catch ex As Exception
			_appObject.GetLogger().WriteLine("Failed to load API from 'Current' folder.", LOG_SECTION)
		End Try

		Return LoadXmlApiVersion(versionString, versionString)
	End Function

	''' <summary>
	''' Relies on _baseDataPath from InitialiseSystemSettings and on _profileName from Initialise.
	''' </summary>
	Private Function GetV6SettingsPath() As String
		' Example: <base>\WeldaVan\WeldaVan CRM 6\Profiles\<profile>\Settings.
		Dim profilesPath As String = IO.Path.Combine(_baseDataPath, "WeldaVan\WeldaVan CRM 6\Profiles")
		Dim profilePath As String = IO.Path.Combine(profilesPath, _profileName)
		Return IO.Path.Combine(profilePath, "Settings")
	End Function

	Private Function GetDsn() As String
		' This local shadows the field; GetConnectionString stores the result in the field. A
		' DSNOverride value named after the profile takes priority over the INI file.
		Dim _dsn As String = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\WeldaVan CRM 6\DSNOverride", _profileName, ""))

		If Trim(_dsn) <> "" Then Return _dsn

		' Requires _iniFile to be set; GetConnectionString opens it just before calling.
		Dim dbParm As String = _iniFile.Read("Profile Tele2 User Data", "DbParm")

		' The match is lazy, so the capture stops at the first closing quote. For example,
		' "ConnectString='DSN=CRM'" gives "CRM".
		Dim rex As New Text.RegularExpressions.Regex("ConnectString='DSN=(.+?)'")
		Dim match As Text.RegularExpressions.Match = rex.Match(dbParm)

		' Regex.Match returns a Match object even when nothing matches, and then Groups(1).Value
		' is an empty string, so the result is "".
		If match Is Nothing Then
			Return ""
		Else
			_dsn = match.Groups(1).Value
			Return _dsn
		End If
	End Function

	Public Function GetSettingFromProfileIni(ByVal as_section As String, ByVal as_key As String) As String
		' Opens the same file as GetConnectionString's version 6 branch, so whichever runs first
		' creates the shared reader.
		If _iniFile Is Nothing Then _iniFile = New INIFile(String.Format("{0}\PSCRMProfile.ini", GetV6SettingsPath()))
		Return _iniFile.Read(as_section, as_key)
	End Function

	Friend Function GetConnectionString() As String
		Dim userString As String
		' Uses the App's current profile rather than _profileName.
		Select Case GetProfileVersion(_appObject.GetProfile())
			Case ProfileVersion.Version7
				Dim userID As String = ""
				Dim password As String = ""

				' Credentials are passed only when a password is set; otherwise the user id and
				' password stay empty.
				If Trim(_appObject.GetPassword) <> "" Then
					userID = _appObject.GetUserID
					password = _appObject.GetPassword
				End If

				Dim cnxnString As String = Database.Utility.GetConnectionString(CInt(_appObject.GetProfile()), _appObject.GetPublisher(), userID, password, "powerbuilder")

				' An empty connection string means the profile id was not found.
				If Trim(cnxnString) = "" Then Throw New ArgumentException("Profile " & _appObject.GetProfile & " Not Found", "profile")

				Return cnxnString

			Case ProfileVersion.Version6
				_iniFile = New INIFile(IO.Path.Combine(GetV6SettingsPath(), "PSCRMProfile.ini"))
				_dsn = GetDsn()

				_appObject.GetLogger.WriteLine("DSN: " & _dsn, LOG_SECTION)

				If _appObject.Credentials.UserID <> "" Then
					userString = "UID=" & _appObject.Credentials.UserID & "; PWD=" & _appObject.Credentials.Password & ";"
				Else
					userString = ""
				End If

				' For DSN "CRM" and user "sa", this gives "ConnectString='DSN=CRM; APPINFO=4;
				' CON=XMLAPI - VERSIONLESS; UID=sa; PWD=…;'" followed by the fixed catalog owner,
				' connect options and bind setting.
				Return "ConnectString='DSN=" & _dsn & "; APPINFO=4; " & " CON=XMLAPI - VERSIONLESS; " & userString & "' ,PBCatalogOwner='dba',ConnectOption='SQL_DRIVER_CONNECT,SQL_DRIVER_NOPROMPT;',StaticBind=0"

			Case Else
				Throw New ArgumentException("Profile does not match a recognised version, profile: " & _appObject.GetProfile(), "profile")
		End Select
	End Function

	''' <summary>
	''' Returns 1 when connected and -200 otherwise. The "already connected" error is swallowed, so
	''' a transaction that is already open counts as success.
	''' </summary>
	Private Function ConnectUnencryptedPassword(ByVal ao_transaction As Sybase.DataWindow.Transaction) As Integer

		ao_transaction.DbParameter = GetConnectionString()

		Try
			ao_transaction.Connect()
		Catch exception As InvalidOperationException When exception.Message = "Transaction is already connected."
			'Do nothing and continue
		End Try

		If ao_transaction.IsConnected Then Return 1

		'Fail due to logon being cancelled.
		Return -200

	End Function

	#End Region

	''' <summary>
	''' Start-up: reads the API version of the App's profile (cached per user, else from the database),
	''' loads that version-specific assembly and marks this object initialised. A second App sharing
	''' this object with the same profile finds it already initialised.
	''' </summary>
	Public Sub Initialise(ByVal appObject As App)
		' Returns early for the same profile. A different profile reruns everything except the
		' shared system settings.
		If _initialised AndAlso _profileName = appObject.GetProfile() Then Return

		_appObject = appObject
		_profileName = appObject.GetProfile()
		_versionLoadedFromDb = False
		InitialiseSystemSettings()

		' When the key is missing, GetValue returns Nothing; Trim turns that into "", so the
		' database is read then too.
		Dim version As String = CStr(Registry.GetValue("HKEY_CURRENT_USER\Software\WeldaVan\Profiles\" & _profileName, "Cache Api Version", ""))
		If Trim(version) = "" Then version = ReloadCacheFromDB()

		Try
			_xmlApiAssembly = LoadXmlApiVersion(version)
		Catch ex As Exception When Not _versionLoadedFromDb
			' The cached version may be out of date: read it from the database and try once more.
			_xmlApiAssembly = LoadXmlApiVersion(ReloadCacheFromDB())
		End Try

		' Both fields refer to the same assembly.
		_xmlApiNetAssembly = _xmlApiAssembly
		_initialised = True
	End Sub

	Public Function GetNewObjectInstance(ByVal className As String) As Object
		' n_comapp_threadsafe may be created before initialisation, compared case-insensitively.
		' Assembly.CreateInstance ignores case and returns Nothing for an unknown class.
		If Not Initialised AndAlso className.ToLower() <> "n_comapp_threadsafe" Then Throw New InvalidOperationException("GetNewObjectInstance cannot be called until the App object has been initialised")
		Return _xmlApiAssembly.CreateInstance("WeldaVan.VersionSpecific." & className, True)
	End Function

	Public Function GetNewNetObjectInstance(ByVal className As String, Optional app As App = Nothing) As Object
		' The App must meet version 699417000, the same value as VER_DOTNETVERSIONSPECIFIC, and
		' this is checked before initialisation.
		_appObject.VerifyMinimumVersion("699417000")
		If Not Initialised Then Throw New InvalidOperationException("GetNewNetObjectInstance cannot be called until the App object has been initialised")
		' throwOnError is True, so an unknown class name raises an exception instead of returning
		' Nothing.
		Dim objType = _xmlApiNetAssembly.GetType("WeldaVan.VersionSpecific." & className, True, True)
		' When an App is given, the type must have a constructor taking an App.
		If app Is Nothing Then Return Activator.CreateInstance(objType) Else Return Activator.CreateInstance(objType, app)
	End Function


#Region "IDisposable Support"
	''' <summary>
	''' Makes a repeated Dispose call do nothing.
	''' </summary>
	Private disposedValue As Boolean ' To detect redundant calls

	' IDisposable
	Protected Overridable Sub Dispose(disposing As Boolean)
		If Not Me.disposedValue Then
			If disposing Then
				' The App passed to the last Initialise is disposed with this object, so it must
				' not be used afterwards.
				If _appObject IsNot Nothing Then _appObject.Dispose()
			End If
		End If
		Me.disposedValue = True
	End Sub

	' This code added by Visual Basic to correctly implement the disposable pattern.
	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
		Dispose(True)
		' There is no finalizer work to skip beyond this object's, so the call only keeps the
		' standard pattern.
		GC.SuppressFinalize(Me)
	End Sub
#End Region



End Class
