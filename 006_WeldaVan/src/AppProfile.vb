' Exposes the current profile's folder paths and the user's stored settings to COM clients. The
' shared constructor builds a case-insensitive lookup from AppProfileKeyword's members and their
' OldName attributes, so string keywords reach the enum overload of GetAppKeywordData. That
' overload builds each path from the installation profiles path and the current profile, creating
' folders as it goes. SetDatabaseSetting and GetDatabaseSetting share one lock and one cached
' settings DataStore. The store loads only for the LocalCrmClient scenario; otherwise reads go to
' a stored function. Several members return fixed values or just forward to AppObject.
Imports System.IO
Imports System.Reflection
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports WeldaVan.Configuration
Imports WeldaVan.DataWindow
Imports WeldaVan.Database.Utility

<ComClass(AppProfile.ClassId, AppProfile.InterfaceId, AppProfile.EventsId), WeldaVan.Configuration.LogSection("appprofile")>
Public Class AppProfile
    Inherits BaseObject
    Public Const ClassId As String = "bc87ae79-8780-4b1d-81f4-eaa226a90ed7"
    Public Const InterfaceId As String = "cd1acafe-6faf-4215-9300-5a77d0554f46"
    Public Const EventsId As String = "5d8ab491-09a3-4d23-9f2a-e35f87f6ef8d"
    Private Const LOG_SECTION As String = "appprofile"


    ''' <summary>
    ''' Maps lowercased current and old keyword names to enum values. It is shared and built once by
    ''' the shared constructor.
    ''' </summary>
    Private Shared _keywordLookup As Dictionary(Of String, AppProfileKeyword)
    ''' <summary>
    ''' A single shared lock that serializes loading the settings report and every settings read and
    ''' write, across all instances.
    ''' </summary>
    Private Shared _syncLockSettings As New Object
    ''' <summary>
    ''' The settings cache shared by all instances. It stays Nothing outside the LocalCrmClient
    ''' scenario, which makes GetDatabaseSetting query the database instead.
    ''' </summary>
    Private Shared _settingsReport As DataStore

    Public Sub New()
        ' The parameterless constructor, which COM activation needs, binds to App.SharedInstance.
        MyClass.New(App.SharedInstance)
    End Sub

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject, False)
    End Sub

    Shared Sub New()
        _keywordLookup = New Dictionary(Of String, AppProfileKeyword)

        ' Enumerates the enum's members, which appear as public shared fields.
        For Each keyword As FieldInfo In GetType(AppProfileKeyword).GetFields(BindingFlags.Public Or BindingFlags.Static)
            Dim [lib] As AppProfileKeyword = keyword.GetValue(Nothing)

            ' Look for old names
            For Each oldName As Configuration.OldNameAttribute In keyword.GetCustomAttributes(GetType(OldNameAttribute), False)
                ' Dictionary.Add throws on a duplicate key. If an old name, once lowercased,
                ' equals another name already added, type initialization fails.
                _keywordLookup.Add(oldName.OldName.ToLower(), [lib])
            Next

            ' Add normal name
            _keywordLookup.Add([lib].ToString().ToLower(), [lib])
        Next
    End Sub

    Protected Overloads Overrides Function GetNewInternalObject() As Object
        Return _appObject.ObjectFactory.getappprofile
    End Function


    <DispId(3)> _
    Public Function GetAppKeywordData(ByVal keyword As String) As String
        ' Lowercased to match the lookup keys, so "ProfileLogsPath" and "profilelogspath" resolve
        ' alike. A Nothing keyword throws here.
        keyword = keyword.ToLower()

        If _keywordLookup.ContainsKey(keyword) Then
            Return GetAppKeywordData(_keywordLookup.Item(keyword))
        Else
            Throw New ArgumentException("Unknown Keyword: " + keyword, "value")
        End If
    End Function

    Private Sub EnsureProfileExists(ByVal profilepath As String)
        ' Reports is created only together with a new profile folder. An existing profile folder
        ' that lacks Reports is left as it is.
        If Not Directory.Exists(profilepath) Then
            Directory.CreateDirectory(profilepath)
            Directory.CreateDirectory(Path.Combine(profilepath, "Reports"))
        End If
    End Sub

    Private Sub EnsureProfileWindowsUserExists(ByVal windowsUserPath As String)
        If Not Directory.Exists(windowsUserPath) Then
            ' Directory.CreateDirectory creates missing parents, so this also creates
            ' windowsUserPath itself.
            Directory.CreateDirectory(Path.Combine(windowsUserPath, "Cache"))
            Directory.CreateDirectory(Path.Combine(windowsUserPath, "Settings"))
        End If
    End Sub

    Public Function GetAppKeywordData(ByVal keyword As AppProfileKeyword) As String
        Select Case keyword
            Case AppProfileKeyword.ProfileDataPath
                ' For example, profiles path "...\Profiles" and profile "12" give
                ' "...\Profiles\12". That folder is created with its Reports subfolder if absent.
                Dim profilePath As String = Path.Combine(InstallationShared.GetInstallationString(InstallationString.AppProfilesPath), _appObject.GetProfile())

                EnsureProfileExists(profilePath)
                Return profilePath
            Case AppProfileKeyword.ProfileAdvSearchPath
                ' Every path below except ProfileListPath and the ini keywords is built from
                ' ProfileDataPath, so each such call first makes sure the profile folder exists.
                Return Path.Combine(GetAppKeywordData(AppProfileKeyword.ProfileDataPath), "Advanced Search")
            Case AppProfileKeyword.ProfileCurrentIni
                Return ""
            Case AppProfileKeyword.ProfileDatabasePath
                Return Path.Combine(GetAppKeywordData(AppProfileKeyword.ProfileDataPath), "Database")
            Case AppProfileKeyword.ProfileDocsPath
                Return Path.Combine(GetAppKeywordData(AppProfileKeyword.ProfileDataPath), "Docs")
            Case AppProfileKeyword.ProfileIni
                Return ""
            Case AppProfileKeyword.ProfileListPath
                Return InstallationShared.GetInstallationString(InstallationString.AppProfilesPath)
            Case AppProfileKeyword.ProfileLogsPath
                Return Path.Combine(GetAppKeywordData(AppProfileKeyword.ProfileDataPath), "Logs")
            Case AppProfileKeyword.ProfileOfflineIni
                Return ""
            Case AppProfileKeyword.ProfileWindowsUserPath
                ' Gives "<profile folder>\Users\<Windows user name>"; each Windows account gets
                ' its own Cache and Settings folders.
                Dim windowsuserpath As String = Path.Combine(GetAppKeywordData(AppProfileKeyword.ProfileDataPath), "Users\" + Environment.UserName)

                EnsureProfileWindowsUserExists(windowsuserpath)

                Return windowsuserpath
            Case AppProfileKeyword.ProfileCachePath
                Return Path.Combine(GetAppKeywordData(AppProfileKeyword.ProfileWindowsUserPath), "Cache")
            Case AppProfileKeyword.ProfileReportsPath
                Return Path.Combine(GetAppKeywordData(AppProfileKeyword.ProfileDataPath), "Reports")
            Case AppProfileKeyword.ProfileSettingsPath
                Return Path.Combine(GetAppKeywordData(AppProfileKeyword.ProfileWindowsUserPath), "Settings")
            Case AppProfileKeyword.ProfileUserIni
                Return Path.Combine(GetAppKeywordData(AppProfileKeyword.ProfileSettingsPath), "user.ini")
            Case AppProfileKeyword.ProfileVersionIni
                Return Path.Combine(GetAppKeywordData(AppProfileKeyword.ProfileSettingsPath), "version.ini")
            Case Else
                Throw New ArgumentException("Unknown AppProfileKeyword: " + keyword.ToString(), "keyword")
        End Select
    End Function

    <DispId(8)> _
    Public Function GetLastOfflineStatus() As Boolean
        ' A late-bound call on the internal object; its result is converted to Boolean.
        Return GetInternalObject().getlastofflinestatus
    End Function

    <DispId(9)> _
    Public Function GetLastProfile() As String
        Return GetInternalObject().getlastprofile()
    End Function

    <DispId(10), System.Obsolete, EditorBrowsable(EditorBrowsableState.Never)> _
    Public Function GetLastUserID() As String
        Return AppObject.GetUserID()
    End Function

    <DispId(11), System.Obsolete, EditorBrowsable(EditorBrowsableState.Never)> _
    Public Function GetOfflineEnabled() As Boolean
        Return False
    End Function

    <DispId(1), System.Obsolete("This feature is no longer supported on Prospect 365."), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Function GetOfflineStatus() As Boolean
        Return False
    End Function

    <DispId(6)> _
    Public Function GetProfileList(ByRef profileList() As String) As Integer
        ' Returns -1 and leaves profileList unchanged.
        Return -1
    End Function

    <DispId(12)> _
    Public Function GetProfileListTabbed() As String
        Return ""
    End Function

    <DispId(2), System.Obsolete("This feature is no longer supported on Prospect 365.  Please you App.GetProfile()")> _
    Public Function GetProfileName() As String
        Return AppObject.GetProfile()
    End Function

    <DispId(4), System.Obsolete("This feature is no longer supported on Prospect 365."), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Function SetOfflineStatus(ByVal status As Boolean) As Integer
        ' Always reports 1 without changing anything.
        Return 1
    End Function

    <DispId(5)> _
    Public Function SetProfileName(ByVal profileName As String) As Integer
        Return AppObject.SetProfile(profileName)
    End Function

    <System.Obsolete("This function is no longer supported in Braberex", True), DispId(7), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Sub SetSysAppDataPath(ByVal appdatapath As String)

    End Sub

    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

    <DispId(13), ComVisible(True)> _
    Public Sub SetProfileSetting(sectionName As String, settingname As String, settingvalue As String)
        ' Stores the setting under publisher "%", the value used for all users or publishers.
        SetDatabaseSetting("%", sectionName, settingname, settingvalue)
    End Sub

    <DispId(14), ComVisible(True)> _
    Public Function GetProfileSetting(sectionName As String, settingname As String, defaultValue As String) As String
        ' Reads under publisher "%". The fallback search in GetDatabaseSetting then matches only
        ' rows whose publisher is "%".
        Return GetDatabaseSetting("%", sectionName, settingname, defaultValue)
    End Function

End Class

Partial Class AppProfile

    Private Function Sanitise(ByVal field As String) As String
        ' Lowercases, then doubles "~" before writing "~" in front of each "'". This lets a value
        ' sit inside a single-quoted find expression. Doubling first keeps the escapes added for
        ' quotes from being doubled. For example, "O'Ne~il" becomes "o~'ne~~il".
        Return Replace(Replace(LCase(field), "~", "~~"), "'", "~'")
    End Function

    Private ReadOnly Property SettingsReport() As DataStore
        Get
            SyncLock _syncLockSettings
                AppObject.GetLogger.WriteLine("Is Settings Report Null before GetCacheManager:" & (_settingsReport Is Nothing), LOG_SECTION)
                AppObject.GetLogger.WriteLine("GetInstallationScenario: " & InstallationShared.GetInstallationScenario, LOG_SECTION)

                ' Loads at most once per process while the load succeeds. If the load returns
                ' Nothing, the next access tries again. Outside LocalCrmClient every access
                ' returns Nothing.
                If _settingsReport Is Nothing AndAlso InstallationShared.GetInstallationScenario = InstallationScenario.LocalCrmClient Then
                    AppObject.GetLogger.WriteLine("Settings Report is null", LOG_SECTION)
                    Dim userid As String = AppObject.GetUserID()

                    ' Loads the current user's rows and the "%" rows. The user ID is fixed at the
                    ' first load, and the shared report keeps that user's rows for every later
                    ' caller.
                    _settingsReport = AppObject.GetCacheManager.LoadCachedReport("d_cache_usersetting", "", CacheManager.LoadCachedMode.WhenUnchanged, _
                                                                                 New String() {"usersettings\" & userid, "usersettings\%"}, _
                                                                                 userid)
                    AppObject.GetLogger.WriteLine("Is Settings Report Null after GetCacheManager:" & (_settingsReport Is Nothing), LOG_SECTION)
                End If

                AppObject.GetLogger.WriteLine("Return Settings Report", LOG_SECTION)

                Return _settingsReport
            End SyncLock
        End Get
    End Property


    ''' <summary>
    ''' Set a Settings.  This loads the report if necessary and updates the setting cache on the client.
    ''' </summary>
    ''' <param name="publisher">% if all users or the publisher name</param>
    ''' <param name="sectionName">The database section of the setting (a windows section of a ini file)</param>
    ''' <param name="settingName">The setting name</param>
    ''' <param name="settingValue">new settting value to set</param>
    ''' <remarks></remarks>
    <DispId(15), ComVisible(True)> _
    Public Sub SetDatabaseSetting(publisher As String, sectionName As String, settingName As String, settingValue As String)
        ' The lookup, the database call and the cache update run under one lock, so no other read
        ' or write sees a half-applied change.
        SyncLock _syncLockSettings
            AppObject.GetLogger.WriteLine("SetDatabaseSetting(" & publisher & ", " & sectionName & ", " & settingName & ", " & settingValue & ")", LOG_SECTION)

            Dim report As DataStore = SettingsReport
            ' load the cache 
            Dim currentRow As Integer
            Dim userid As String = AppObject.GetUserID()
            ' An exact match on all four keys, with both sides lowercased. There is no "%"
            ' fallback here, unlike GetDatabaseSetting.
            Dim findstring As String = "lower(publisher) = '" & Sanitise(publisher) & "' AND lower(usercode) = '" & Sanitise(userid) & "' AND lower(sectionname) = '" & Sanitise(sectionName) & "' AND lower(settingname) = '" & Sanitise(settingName) & "'"
            AppObject.GetLogger.WriteLine("Find String: " & findstring, LOG_SECTION)
            If report IsNot Nothing Then
                ' Skips FindRow on an empty report; a row of 0 means "not found".
                If report.RowCount < 1 Then
                    AppObject.GetLogger.WriteLine("RowCount = 0", LOG_SECTION)
                    currentRow = 0
                Else
                    currentRow = report.FindRow(findstring, 1, report.RowCount)
                    AppObject.GetLogger.WriteLine("Find Row=" & currentRow, LOG_SECTION)
                End If

                ' The early return skips the database only when the cached value already equals
                ' the new value. Without a cached report, the stored procedure always runs.
                If currentRow >= 1 Then
                    Dim currentvalue As String = report.GetItem(currentRow, "settingvalue")
                    AppObject.GetLogger.WriteLine("Current Setting Value=" & currentvalue, LOG_SECTION)
                    If currentvalue = settingValue Then
                        ' No change to the setting, return immediately
                        AppObject.GetLogger.WriteLine("Setting is already the same:" & report.XML, LOG_SECTION)
                        Exit Sub
                    End If
                End If
            End If

            ' Update the database
            Dim Sql As String = "CALL dba.system_setusersetting(?,?,?,?,?)"
            AppObject.GetLogger.WriteLine("SetUserSetting, SQL: " & Sql, LOG_SECTION)
            ' Parameters bind by position: publisher, user, section, setting name, value. The
            ' affected-row count is only logged.
            Dim rowsAffected As Integer = AppObject.GetConnectionFactory.GetConnectionManager().ExecuteNonQuery(Sql, publisher, userid, sectionName, settingName, settingValue)
            AppObject.GetLogger.WriteLine("Execute Non Query=" & rowsAffected, LOG_SECTION)

            ' Update the Report
            If report IsNot Nothing Then
                If report.RowCount < 1 Then
                    currentRow = 0
                    AppObject.GetLogger.WriteLine("Setting Report Row Count = 0", LOG_SECTION)
                Else
                    ' Searches again after the database call instead of reusing the earlier row
                    ' number.
                    currentRow = report.FindRow(findstring, 1, report.RowCount)
                    AppObject.GetLogger.WriteLine("FindRow=" & currentRow, LOG_SECTION)
                End If

                ' If we cant find it, insert a row
                If currentRow < 1 Then
                    AppObject.GetLogger.WriteLine("Inserting Row", LOG_SECTION)
                    ' A new row gets all four key columns, so later FindRow calls with the same
                    ' find string locate it.
                    currentRow = report.InsertRow()
                    report.SetItem(currentRow, "publisher", publisher)
                    report.SetItem(currentRow, "usercode", userid)
                    report.SetItem(currentRow, "sectionname", sectionName)
                    report.SetItem(currentRow, "settingname", settingName)
                End If

                Dim currentdwvalue As String = report.GetItem(currentRow, "settingvalue")
                AppObject.GetLogger.WriteLine("Setting Value Before Update DW:" & currentdwvalue & ", Setting Value:" & settingValue, LOG_SECTION)
                ' Only the in-memory report changes here; rowsAffected is reused just to hold
                ' SetItem's return value.
                rowsAffected = report.SetItem(currentRow, "settingvalue", settingValue)
                AppObject.GetLogger.WriteLine("Update Report", LOG_SECTION)
            End If


        End SyncLock
    End Sub

    <DispId(17)> _
    Public Function GetCurrentPublisher() As String
        Try
            ' Any failure is logged and turned into "", so callers never see an exception from
            ' this method.
            Return AppObject.GetPublisher()
        Catch ex As Exception
            AppObject.GetLogger.WriteLine(ex.ToString)
            Return "" ' Would be better to throw exceptions but this is what we do in PB...
        End Try
    End Function

    ''' <summary>
    ''' Loads the Settings Report (cache then network) and looks up the setting name.
    ''' </summary>
    ''' <param name="publisher">% if all users or the publisher name</param>
    ''' <param name="sectionName">The database section of the setting (a windows section of a ini file)</param>
    ''' <param name="settingname">The setting name</param>
    ''' <param name="defaultValue">If no setting value is found, return this value instead</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(16), ComVisible(True)> _
    Public Function GetDatabaseSetting(publisher As String, sectionName As String, settingname As String, defaultValue As String) As String

        Try
            AppObject.GetLogger.WriteLine("GetDatabaseSetting(" & publisher & "," & sectionName & "," & settingname & "," & defaultValue & ")", LOG_SECTION)

            ' The lock is taken inside the Try, so a failure in loading, querying or searching
            ' returns defaultValue. Returning inside SyncLock still releases the lock.
            SyncLock _syncLockSettings
                Dim report As DataStore = SettingsReport
                Dim userid As String = AppObject.GetUserID()

                If report Is Nothing Then
                    ' Use the stored procedure
                    Dim Sql As String = "select dba.system_getusersetting(?,?,?,?)"
                    AppObject.GetLogger.WriteLine("SetUserSetting, SQL: " & Sql, LOG_SECTION)
                    Dim result As Object = AppObject.GetConnectionFactory.getConnectionManager().ExecuteScalar(Sql, publisher, userid, sectionName, settingname)

                    ' A missing or NULL scalar result falls back to defaultValue.
                    If result Is Nothing OrElse TypeOf (result) Is DBNull Then
                        AppObject.GetLogger.WriteLine("NULL RETURNED", LOG_SECTION)
                        Return defaultValue
                    Else
                        AppObject.GetLogger.WriteLine("Returned=" & result.ToString(), LOG_SECTION)
                        Return result.ToString
                    End If
                Else
                    Dim currrentRow As Integer
                    If report.RowCount < 1 Then
                        currrentRow = 0
                        AppObject.GetLogger.WriteLine("Settings RowCount = 0", LOG_SECTION)
                    Else
                        ' Also accepts "%" rows for publisher and user. Rows for this user are
                        ' looked for first; otherwise FindRow returns the first match in row order.
                        Dim findString As String = "lower(sectionname) = '" & Sanitise(sectionName) & "' AND lower(settingname) = '" & Sanitise(settingname) & "' "
                        findString += " AND (lower(publisher) = '" & Sanitise(publisher) & "' OR lower(publisher) = '%') "
                        ' For example, with row 1 (publisher "%", user "%", value A) and row 2
                        ' (publisher "p", user "u1", value B), a lookup for publisher p and user
                        ' u1 finds row 2 and returns B. User u2 fails the user search, falls back
                        ' and gets row 1, returning A.
                        Dim userFindString As String = findString & " AND lower(usercode) = '" & Sanitise(userid) & "' "
                        findString += " AND (lower(usercode) = '" & Sanitise(userid) & "' OR lower(usercode) = '%') "
                        AppObject.GetLogger.WriteLine("FindString=" & findString, LOG_SECTION)
                        currrentRow = report.FindRow(userFindString, 1, report.RowCount)
                        If currrentRow < 1 Then currrentRow = report.FindRow(findString, 1, report.RowCount)
                        AppObject.GetLogger.WriteLine("FindRow=" & currrentRow, LOG_SECTION)
                    End If
                    ' A matching row's value is returned as stored, even when it is empty;
                    ' defaultValue is used only when no row matches.
                    If currrentRow > 0 Then
                        Dim settingValue As String = report.GetItem(currrentRow, "settingvalue")
                        AppObject.GetLogger.WriteLine("Setting Value:" & settingValue, LOG_SECTION)
                        Return settingValue
                    Else
                        AppObject.GetLogger.WriteLine("Returning default value: " & defaultValue, LOG_SECTION)
                        Return defaultValue
                    End If
                End If

            End SyncLock
        Catch ex As Exception
            ' Any exception, including one from loading the report or from the database, is logged
            ' and answered with defaultValue.
            AppObject.GetLogger.WriteLine("Exception in GetSetting, returning default value:" & defaultValue, LOG_SECTION)
            AppObject.GetLogger.WriteLine(ex.ToString)
            Return defaultValue
        End Try
    End Function


End Class
