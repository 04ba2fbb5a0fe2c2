' Keeps local copies of reports, lightweight datastores and document-type blobs, and decides
' whether each copy can be reused by comparing MD5 hashes. A system-cache report holds md5hash
' values per section and item id. A summary row from it is compared with the value stored under a
' per-profile registry key, and a mismatch reloads the whole cache report: once in Initialise,
' then about once a minute on a background thread, raising CacheRefreshed after each reload. Each
' load builds a hash from its dependent section hashes plus layout hashes, syntax, context or
' retrieval arguments, and compares it with the hash recorded for that item. On a match it reads
' the cached file; otherwise it builds a fresh object, saves it and then records the new hash.
' Lookups of section hashes read _cacheReport, so Initialise or ReloadCache must have set it
' before any load. Report and doc-type files are read and written under one lock object per file
' name.
Option Explicit On
Imports System.Runtime.InteropServices
Imports prs = WeldaVan.My.Resources
Imports WeldaVan.Database
Imports PsDataWindow = WeldaVan.DataWindow
Imports PsErrorHandler = WeldaVan.ErrorHandler

Namespace Configuration

    ''' <summary>
    '''     Manages any cached objects by tracking whether the cached object has any
    '''     changes and reloading it if the base object has changed.
    ''' </summary>
    <ComClass(CacheManager.ClassId, CacheManager.InterfaceId, CacheManager.EventsId)>
    <LogSection>
    Public Class CacheManager
        Inherits BaseObject

        ''' <summary>
        ''' COM identifiers passed to the ComClass attribute for the class, its interface and its
        ''' events; COM clients bind to these values, so they must stay fixed.
        ''' </summary>
        Public Const ClassId As String = "33531bb6-5d15-4c91-8bf0-eb0de256b276"
        Public Const InterfaceId As String = "559ee2e5-9147-48e0-b106-8d8dce46a8f2"
        Public Const EventsId As String = "20ba3d44-9768-44f8-8cbf-614cbeb3b81f"

        ''' <summary>
        ''' Root registry key, read directly for load-type overrides; every stored hash lives one
        ''' level lower, under the profile-specific key built by GetCacheManagerRegKey.
        ''' </summary>
        Private Const REGKEY_CACHE_MANAGER As String = "HKEY_CURRENT_USER\Software\WeldaVanCRM\CacheManager"
        Private Const REGKEY_CACHE_MANAGER_OVERRIDES As String = REGKEY_CACHE_MANAGER & "\Overrides"
        ' Hash parameters
        Private Const HASH_SECTION_SYSTEM_CACHE = "system_cache"
        ''' <summary>
        ''' Section and item id of the single system-cache row whose md5hash stands for the whole
        ''' cache; the same pair names the registry value holding the last hash that was loaded.
        ''' </summary>
        Private Const HASH_ITEMID_SYSTEM_CACHE = "summary"

        Private Shared ReadOnly LOG_SECTION As String = FileLogger.GetLogSectionClass
        Dim _detailTabIsValidCache As Dictionary(Of String, String)
        Private _summaryCacheId As String
        ''' <summary>
        ''' One MD5 instance per thread, because the refresh thread and callers can hash at the same
        ''' time and a single hash algorithm instance must not be used concurrently.
        ''' </summary>
        Private _md5 As New Threading.ThreadLocal(Of Security.Cryptography.MD5)(Function() Security.Cryptography.MD5.Create)

        ' Class level from initialise
        Private _syncLockCacheReport As New Object()
        ''' <summary>
        ''' Full system-cache report, with one row per section and item id carrying an md5hash.
        ''' ReloadCache replaces it under _syncLockCacheReport, and GetDatabaseCacheHash reads it
        ''' under the same lock, so section hashes only change when the whole report is swapped.
        ''' </summary>
        Private _cacheReport As PsDataWindow.DataStore

        ''' <summary>
        ''' The refresh loop runs only while this is False and tests it once per second.
        ''' </summary>
        Private _stopRequested As Boolean
        Private _refreshCacheThread As System.Threading.Thread

        ''' <summary>
        ''' Resolved lazily by CacheLocation; every cache file name is combined with this directory.
        ''' </summary>
        Private _cacheLocation As String
        Private _regkeyCacheManagerProfileSpecific As String = ""

        ''' <summary>
        ''' Raised after every ReloadCache, so handlers may run on the background refresh thread
        ''' rather than on the caller's thread.
        ''' </summary>
        Public Event CacheRefreshed As EventHandler

        Private Property DataStoreFactory As PsDataWindow.DataStoreFactory

        ''' <summary>
        ''' Built once and reused, so each profile keeps its own set of stored hashes; for a profile
        ''' "P1" the key is the root key followed by "\P1". A blank profile is rebuilt on each call
        ''' because the cached value stays blank.
        ''' </summary>
        Private Function GetCacheManagerRegKey() As String
            If _regkeyCacheManagerProfileSpecific = "" Then
                _regkeyCacheManagerProfileSpecific = REGKEY_CACHE_MANAGER & "\" & AppObject.GetProfile()
            End If
            Return _regkeyCacheManagerProfileSpecific
        End Function

        ''' <summary>
        ''' Default factory for new report datastores; LoadCachedReport falls back to it through
        ''' GetNewDsFunction when its parameters carry no factory of their own.
        ''' </summary>
        Private _newDsFunc As Func(Of String, String, String, PsDataWindow.DataStore) = AddressOf GetNewDatastore

        ' Used to prevent any file IO errors when saving the cached reports
        Private _reportFileLocks As New Concurrent.ConcurrentDictionary(Of String, Object)

        ' Used to prevent any file IO conflict errors when saving the doctype blob
        Private _docFileLocks As New Concurrent.ConcurrentDictionary(Of String, Object)
        Private _cacheSummaryReport As PsDataWindow.DataStore
        Private _syncLockCacheSummary As New Object()


        ''' <summary>
        ''' Allows the caller to set the datastore function... this is used to workaraound
        ''' versioning issues with agents
        ''' </summary>
        ''' <param name="ao_func"></param>
        <ComVisible(False)>
        Public Sub SetNewDsFunction(ao_func As Func(Of String, String, String, PsDataWindow.DataStore))
            ' Only later LoadCachedReport calls that rely on the default factory see the new
            ' function; a call already running keeps the one it copied into its parameters.
            _newDsFunc = ao_func
        End Sub

        ''' <summary>
        ''' Gets the data store function
        ''' </summary>
        ''' <returns></returns>
        <ComVisible(False)>
        Friend Function GetNewDsFunction() As Func(Of String, String, String, PsDataWindow.DataStore)
            Return _newDsFunc
        End Function

        ''' <summary>
        ''' Tries the saved copy of d_list_system_cache from the cache folder first.
        ''' GetLocalSavedReport returns Nothing for a missing or unreadable file, which leads
        ''' straight to a database reload.
        ''' </summary>
        Public Function Initialise() As Int32

            _appObject.GetLogger.WriteLine("Initialising Cache Manager", LOG_SECTION)

            ' Create the summary report
            _cacheReport = GetLocalSavedReport("d_list_system_cache", InstallationShared.GetCrmLibraryList(AppObject.VersionSetup.FolderFullPath))

            ' Without a saved copy the cache report is retrieved now, as the stored hash may match.
            ' ReloadCache stores the current hash, so the change check is needed only otherwise.
            If _cacheReport Is Nothing Then
                ReloadCache()
            ElseIf HasCacheChanged Then
                ReloadCache()
            End If

            ' This is the only exit, so the method returns 1 whenever it completes; failures from
            ' ReloadCache surface as exceptions instead.
            Return 1

        End Function

        ''' <summary>
        ''' Refreshes the in-memory cache report and records the summary hash that it corresponds
        ''' to.
        ''' </summary>
        Public Sub ReloadCache()

            Dim cacheReport As PsDataWindow.DataStore

            ' The summary hash is read before the full retrieve. If the database changes in
            ' between, the stored hash is older than the data, so the next check reloads again
            ' instead of missing the change.
            Dim summaryHash As String = GetDatabaseSummaryCacheValue()
            ' A missing summary becomes blank, and HasCacheChanged treats a blank stored value as
            ' changed, so reloads keep happening until a real hash is stored.
            If summaryHash Is Nothing Then summaryHash = ""

            ' The new report is built and retrieved outside the lock, so lookups keep using the
            ' previous report until the swap and are not blocked by the database call.
            cacheReport = New PsDataWindow.DataStore("d_list_system_cache", InstallationShared.GetCrmLibraryList(AppObject.VersionSetup.FolderFullPath), AppObject)
            cacheReport.Retrieve()
            SyncLock _syncLockCacheReport
                _cacheReport = cacheReport
            End SyncLock
            ' The hash is stored only after a successful retrieve and swap; if Retrieve throws,
            ' the old stored hash remains and the next check tries again.
            SetStoredCacheHash(HASH_SECTION_SYSTEM_CACHE, HASH_ITEMID_SYSTEM_CACHE, summaryHash)

            OnCacheRefreshed()

        End Sub

        Public Sub Unload()

            Me.Dispose()

        End Sub

        ''' <summary>
        ''' Looked up once from the profile's ProfileCachePath keyword and then reused for all
        ''' report, .store and .psdtb file names.
        ''' </summary>
        Friend ReadOnly Property CacheLocation As String
            Get

                If _cacheLocation = "" Then
                    Using profile As New AppProfile(AppObject)
                        Dim profilePath As String = profile.GetAppKeywordData(AppProfileKeyword.ProfileCachePath)
                        If profilePath = "" Then
                            ' A blank profile path throws instead of falling back, so no cache
                            ' file is written to an unintended directory.
                            Throw New Exception("Cache manager is unable to establish the profile directory")
                        End If
                        _cacheLocation = profilePath
                    End Using
                End If

                Return _cacheLocation

            End Get
        End Property

        Public ReadOnly Property StopRequested As Boolean
            Get
                Return _stopRequested
            End Get
        End Property

        ''' <summary>
        ''' Any earlier refresh thread is aborted first, so one instance runs a single polling loop;
        ''' the loop swallows ThreadAbortException, so the abort ends it quietly.
        ''' </summary>
        Public Sub StartRefreshThread()

            _appObject.GetLogger.WriteLine("Starting refresh thread", LOG_SECTION)

            If _refreshCacheThread IsNot Nothing Then
                _refreshCacheThread.Abort()
                _refreshCacheThread = Nothing
            End If

            _refreshCacheThread = New Threading.Thread(AddressOf _recurringSummaryCheck)
            ' A background thread, so the polling loop does not keep the process alive at
            ' shutdown.
            _refreshCacheThread.IsBackground = True
            _refreshCacheThread.Name = "Cache Manager - RecurringSummaryCheck"
            _refreshCacheThread.Start()


        End Sub

        ''' <summary>
        ''' Polls for cache changes until _stopRequested is set, sleeping one second per pass.
        ''' </summary>
        Private Sub _recurringSummaryCheck()

            Try

                ' Starting far above the threshold makes the very first pass run a check straight
                ' away, without waiting a minute.
                Dim sleepCount As Int32 = 1000
                ' Sixty passes of a one-second sleep give roughly one minute between checks.
                Const refreshMinutes As Int32 = 60 ' 1 minute, 60 seconds
                While Not _stopRequested

                    sleepCount += 1

                    ' Trace: the first pass raises 1000 to 1001, a check runs and the count resets
                    ' to 0; the next check comes when the count climbs back to 60, sixty sleeps
                    ' later.
                    If sleepCount >= refreshMinutes Then
                        If HasCacheChanged Then

                            _appObject.GetLogger.WriteLine("Reloading Cache", LOG_SECTION)

                            ReloadCache()
                        End If
                        ' Reset whether or not a reload happened, so an unchanged cache is still
                        ' checked only once per interval.
                        sleepCount = 0
                    End If

                    Threading.Thread.Sleep(1000)
                End While

            Catch ex As Threading.ThreadAbortException
                ' Just finish
            Catch ex As Exception
                ' Any other error is logged and ends the loop; polling resumes only if
                ' StartRefreshThread is called again.
                AppObject.GetLogger.WriteLine(New PsErrorHandler.ErrorObject(ex).ToString, LOG_SECTION)
            End Try

        End Sub

        ''' <summary>
        ''' Raises CacheRefreshed synchronously on the calling thread.
        ''' </summary>
        Protected Sub OnCacheRefreshed()

            RaiseEvent CacheRefreshed(Me, EventArgs.Empty)

        End Sub

        ''' <summary>
        ''' Built once with select criteria limiting it to the summary row, then reused so later
        ''' calls only need to retrieve again. Creation happens inside the lock so two threads
        ''' cannot both create it.
        ''' </summary>
        Private ReadOnly Property CacheSummaryReport As PsDataWindow.DataStore
            Get
                SyncLock _syncLockCacheSummary
                    If _cacheSummaryReport Is Nothing Then
                        _cacheSummaryReport = New PsDataWindow.DataStore("d_list_system_cache", InstallationShared.GetCrmLibraryList(AppObject.VersionSetup.FolderFullPath), AppObject)
                        _cacheSummaryReport.AddSelectCriteria("sectionname = '" & HASH_SECTION_SYSTEM_CACHE & "' AND itemid = '" & HASH_ITEMID_SYSTEM_CACHE & "'")
                    End If
                End SyncLock
                Return _cacheSummaryReport
            End Get
        End Property

        ''' <summary>
        ''' Returns the field without locking; callers take _syncLockCacheReport themselves.
        ''' </summary>
        Private ReadOnly Property CacheReport As PsDataWindow.DataStore
            Get
                Return _cacheReport
            End Get
        End Property

        Private ReadOnly Property HasCacheChanged As Boolean
            Get

                ' HasCacheChanged:
                ' The idea is that we can get a hash for the entire cache
                ' If this hash has changed for the current summary read from the db
                ' then we reload the cache.
                ' The most complicated part is getting this hash value, we can worry
                ' about performance later.

                Dim storedCacheHash As String
                Dim databaseCacheHash As String

                ' The stored value comes from the profile registry key, and the database value
                ' comes from a fresh retrieve of the summary row.
                storedCacheHash = GetStoredCacheHash(HASH_SECTION_SYSTEM_CACHE, HASH_ITEMID_SYSTEM_CACHE)
                databaseCacheHash = GetDatabaseSummaryCacheValue()

                If storedCacheHash Is Nothing Then storedCacheHash = ""
                If databaseCacheHash Is Nothing Then databaseCacheHash = ""

                ' A blank stored hash counts as changed even when the database value is also
                ' blank. Stored "abc" with database "abc" gives False; stored "abc" with database
                ' "" gives True.
                If "" = storedCacheHash Then
                    _appObject.GetLogger.WriteLine("Has Cache Changed - Stored Cache Summary Value Blank", LOG_SECTION)
                    Return True
                Else
                    If databaseCacheHash = storedCacheHash Then
                        _appObject.GetLogger.WriteLine("Has Cache Changed - values are the same: " & databaseCacheHash & " - " & storedCacheHash, LOG_SECTION)
                        Return False
                    Else
                        _appObject.GetLogger.WriteLine("Has Cache Changed - values have changed: " & databaseCacheHash & " - " & storedCacheHash, LOG_SECTION)
                        Return True
                    End If

                End If

            End Get
        End Property

        ''' <summary>
        ''' The lock covers both the retrieve and the read, so Initialise, ReloadCache and the
        ''' refresh thread never retrieve the shared summary datastore at the same time. SyncLock is
        ''' re-entrant, so CacheSummaryReport taking the same lock inside is fine.
        ''' </summary>
        Private Function GetDatabaseSummaryCacheValue() As String
            SyncLock _syncLockCacheSummary
                Dim cacheReport As PsDataWindow.DataStore = CacheSummaryReport
                _appObject.GetLogger.WriteLine("Retrieving Summary Cache", LOG_SECTION)
                cacheReport.Retrieve()
                ' Reads row 1 of the filtered summary. Both callers turn a Nothing result into a
                ' blank string before using it.
                Return cacheReport.GetItem(1, "md5hash")
            End SyncLock
        End Function

        ''' <summary>
        ''' Reads the hash last recorded for a report or datastore lite. Registry.GetValue returns
        ''' Nothing when the key is missing and the "" default when only the value is missing; both
        ''' compare as blank in VB string comparisons.
        ''' </summary>
        Private Function GetStoredReportHash(reportName As String, libraryList As String, context As String) As String
            Dim regKey As String
            Dim regData As String
            Dim result As Object

            regKey = GetCacheManagerRegKey() & "\ReportHash"
            ' The value name joins the report name, the context and a hash of the library list, so
            ' the same report from another library or context keeps a separate hash. Datastore
            ' lites pass the resource manager's BaseName as the library list.
            regData = reportName & "-" & context & "-" & HashString(libraryList)
            result = Microsoft.Win32.Registry.GetValue(regKey, regData, "")
            Return CType(result, String)
        End Function

        ''' <summary>
        ''' Writes under the same value name as GetStoredReportHash; Registry.SetValue creates the
        ''' key when it does not exist yet.
        ''' </summary>
        Private Sub SetStoredReportHash(reportName As String, libraryList As String, context As String, hashValue As String)

            Dim regKey As String
            Dim regData As String

            regKey = GetCacheManagerRegKey() & "\ReportHash"
            regData = reportName & "-" & context & "-" & HashString(libraryList)
            Microsoft.Win32.Registry.SetValue(regKey, regData, hashValue)

        End Sub

        ''' <summary>
        ''' One subkey per section and one value per item id; the summary hash is stored as the
        ''' "summary" value under "system_cache".
        ''' </summary>
        Private Function GetStoredCacheHash(as_sectionName As String, as_itemId As String) As String
            Dim regKey As String
            Dim regData As Object

            regKey = GetCacheManagerRegKey() & "\" & as_sectionName
            regData = Microsoft.Win32.Registry.GetValue(regKey, as_itemId, "")
            Return CType(regData, String)

        End Function

        Private Sub SetStoredCacheHash(sectionName As String, itemId As String, hashValue As String)

            Dim regKey As String

            regKey = GetCacheManagerRegKey() & "\" & sectionName
            Microsoft.Win32.Registry.SetValue(regKey, itemId, hashValue)

        End Sub

        ''' <summary>
        ''' Looks the hash up in the in-memory cache report, not in the database, so it only changes
        ''' after ReloadCache swaps the report.
        ''' </summary>
        Private Function GetDatabaseCacheHash(as_sectionName As String, as_itemId As String) As Object

            SyncLock _syncLockCacheReport

                Dim referenceReport As PsDataWindow.DataStore = CacheReport
                ' Searches every row, from 1 to RowCount, for the exact section and item id pair.
                Dim rowNumber As Int32 = referenceReport.FindRow("sectionname = '" & as_sectionName & "' AND itemid = '" & as_itemId & "'", 1, referenceReport.RowCount)
                If rowNumber > 0 Then
                    Return referenceReport.GetItem(rowNumber, "md5hash")
                Else
                    ' Cache manager failing to find a md5hash is a serious issue
                    ' I suppose for now we'll return an empty hash to force reloads
                    Return ""
                End If

            End SyncLock

        End Function

        ''' <summary>
        ''' Combines the hashes of the sections a report depends on with the layout hashes, the
        ''' report syntax and the context into one hash.
        ''' </summary>
        Private Function GetCacheHashForReport(dependentSections As IEnumerable(Of String), reportSyntax As String, context As String) As Object

            Dim dependencies As String()
            Dim section As String
            Dim itemId As String
            Dim combinedMd5 As String

            If dependentSections Is Nothing Then Return "NoSections"

            combinedMd5 = ""
            ' Only entries containing a backslash count. For {"datavalues\x", "plain"} only
            ' "datavalues\x" is used, as section "datavalues" and item "x"; text after a second
            ' backslash is ignored.
            For Each str As String In (From x In dependentSections Where Trim(x).Contains("\"))
                dependencies = Split(str, "\")
                section = dependencies(0)
                itemId = dependencies(1)

                combinedMd5 &= GetDatabaseCacheHash(section, itemId)
            Next
            ' Layout hashes for the dictionary and the user are appended to every report's hash,
            ' so a change in those layouts invalidates all cached reports.
            combinedMd5 &= GetDwLayoutHash()

            ' Returns a 32-character lowercase hex string; a missing section row adds nothing to
            ' the input, so it only changes the hash by its absence.
            Return HashString(combinedMd5 & reportSyntax & context)
        End Function

#Region "Get Layout Hash"
        ''' <summary>
        ''' Cached after the first non-blank read; a blank value is fetched again on the next call.
        ''' </summary>
        Private _dictionary As String
        Private _user As String

        Private Function GetDictionary() As String
            ' Taken from row 1, column user_dictionary, of the current user's data.
            If Trim(_dictionary) = "" Then _dictionary = AppObject.GetCurrentUser.GetItem(1, "user_dictionary")
            Return _dictionary
        End Function

        Private Function GetUser() As String
            If Trim(_user) = "" Then _user = AppObject.GetUserID
            Return _user
        End Function

        ''' <summary>
        ''' Concatenates three cache hashes: the user's dictionary layout, the default dictionary
        ''' layout and the user's own layout.
        ''' </summary>
        Private Function GetDwLayoutHash() As String

            Dim md5 As String = GetDatabaseCacheHash("dwlayout_dictionary", GetDictionary)
            md5 &= GetDatabaseCacheHash("dwlayout_dictionary", "default")
            md5 &= GetDatabaseCacheHash("dwlayout_user", GetUser)

            Return md5

        End Function
#End Region

#Region "Save and Load Datastore Lite"

        ''' <summary>
        ''' For name "d_list" and hash "ab12" the result is CacheLocation\d_list_ab12.store. Because
        ''' the hash is part of the name, a changed hash leads to a new file, and files for older
        ''' hashes are not removed here.
        ''' </summary>
        Private Function GetDataStoreLineFileName(name As String, cacheHash As String) As String

            Return System.IO.Path.Combine(CacheLocation, name & "_" & cacheHash & ".store")

        End Function

        ''' <summary>
        ''' Serialises the whole datastore lite with BinaryFormatter. FileMode.Create overwrites an
        ''' existing file, and FileShare.None keeps other opens out while it is written.
        ''' </summary>
        Private Sub SaveDataStoreLite(dataStoreLite As PsDataWindow.DataStoreLite, cacheHash As String)

            Dim fileName As String = GetDataStoreLineFileName(dataStoreLite.Name, cacheHash)
            Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()

            Using fs As New IO.FileStream(fileName, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)

                formatter.Serialize(fs, dataStoreLite)

            End Using

        End Sub

        ''' <summary>
        ''' Bit flags for datastore lite loads; AutoRetrieve asks for the data to be retrieved when
        ''' a fresh copy is built.
        ''' </summary>
        Public Enum LoadCachedDataStoreLiteFlags
            None = 0
            AutoRetrieve = 1
        End Enum

        Public Class LoadCachedDataStoreLiteParameters
            Public Property AppObject As App
            Public Property Name As String = ""
            Public Property ResourceManager As Resources.ResourceManager
            Public Property LoadType As LoadCachedMode = LoadCachedMode.WhenUnchanged
            Public Property DependantSections As IEnumerable(Of String)
            Public Property RetrievalArguments As Object()
            Public Property ConnectionName As String
            Public Property Context As String = ""
            ''' <summary>
            ''' The default comes from GetAllFlags, which returns the report flag value 3; that
            ''' includes the AutoRetrieve bit, so fresh copies are retrieved unless the flag is
            ''' removed.
            ''' </summary>
            Public Property Flags As LoadCachedDataStoreLiteFlags = GetAllFlags()

            Public Function GetAllFlags() As LoadCachedDataStoreLiteFlags
                Return LoadCachedReportFlags.StandardAll
            End Function

            ''' <summary>
            ''' True only when every bit of flag is set: with Flags 3 and flag 1, 3 And 1 equals 1,
            ''' so the result is True.
            ''' </summary>
            Public Function IsFlagSet(flag As LoadCachedDataStoreLiteFlags) As Boolean
                Return flag = (Flags And flag)
            End Function

            Public Sub AddFlag(flag As LoadCachedDataStoreLiteFlags)
                ' Adds the flag's numeric value; this matches setting the bit only while that flag
                ' is clear.
                Flags += flag
            End Sub

            Public Sub RemoveFlag(flag As LoadCachedDataStoreLiteFlags)
                ' Subtracts the flag's numeric value; this matches clearing the bit only while
                ' that flag is set.
                Flags -= flag
            End Sub

            ''' <summary>
            ''' Fills the defaults that GetDataStoreLite and the hash calculation rely on, so call
            ''' it before either reads the parameters.
            ''' </summary>
            Friend Sub SanitiseParameters()

                If AppObject Is Nothing Then
                    AppObject = App.SharedInstance
                End If

                If ResourceManager Is Nothing Then
                    ResourceManager = prs.ResourceManager
                End If

                If Trim(ConnectionName) = "" Then
                    ConnectionName = "SYSTEM"
                End If

                If DependantSections Is Nothing OrElse DependantSections.Count = 0 Then
                    DependantSections = {"NoSections"}
                End If

            End Sub

            ''' <summary>
            ''' Reads ResourceManager.BaseName, so it needs a resource manager, such as the one
            ''' SanitiseParameters sets.
            ''' </summary>
            Public Overrides Function ToString() As String

                Return "ReportName: " & Me.Name & vbCrLf &
                    "Resource Manager:" & ResourceManager.BaseName & vbCrLf &
                    "LoadType:" & Me.LoadType & vbCrLf &
                    "ConnectionName:" & Me.ConnectionName & vbCrLf &
                    "Context:" & Me.Context & vbCrLf &
                    "Flags:" & Me.Flags

            End Function

        End Class

        ''' <summary>
        ''' Each overload fills in only the fields it takes; every other field keeps its default
        ''' until SanitiseParameters runs.
        ''' </summary>
        <ComVisible(False)>
        Public Function GetDataStoreLite(name As String) As PsDataWindow.DataStoreLite
            Return GetDataStoreLite(New LoadCachedDataStoreLiteParameters() With {
                .Name = name
                })
        End Function

        <ComVisible(False)>
        Public Function GetDataStoreLite(name As String, resourceManager As Resources.ResourceManager) As PsDataWindow.DataStoreLite
            Return GetDataStoreLite(New LoadCachedDataStoreLiteParameters() With {
                .Name = name,
                .ResourceManager = resourceManager
                })
        End Function

        <ComVisible(False)>
        Public Function GetDataStoreLite(name As String, dependantSection As String) As PsDataWindow.DataStoreLite
            Dim parameters As New LoadCachedDataStoreLiteParameters()
            parameters.Name = name
            ' A single dependent section is wrapped in a one-element array.
            parameters.DependantSections = {dependantSection}
            Return GetDataStoreLite(parameters)
        End Function

        <ComVisible(False)>
        Public Function GetDataStoreLite(name As String, dependantSections As IEnumerable(Of String)) As PsDataWindow.DataStoreLite
            Return GetDataStoreLite(New LoadCachedDataStoreLiteParameters() With {
                .Name = name,
                .DependantSections = dependantSections
                })
        End Function

        <ComVisible(False)>
        Public Function GetDataStoreLite(name As String, args() As Object) As PsDataWindow.DataStoreLite
            Return GetDataStoreLite(New LoadCachedDataStoreLiteParameters() With {
                .Name = name,
                .RetrievalArguments = args
                })
        End Function

        <ComVisible(False)>
        Public Function GetDataStoreLite(name As String, resourceManager As Resources.ResourceManager, args() As Object) As PsDataWindow.DataStoreLite
            Return GetDataStoreLite(New LoadCachedDataStoreLiteParameters() With {
                .Name = name,
                .ResourceManager = resourceManager,
                .RetrievalArguments = args
                })
        End Function

        <ComVisible(False)>
        Public Function GetDataStoreLite(parameters As LoadCachedDataStoreLiteParameters) As PsDataWindow.DataStoreLite

            Dim live As Boolean = True
            Dim md5 As String
            Dim reportLite As PsDataWindow.DataStoreLite = Nothing
            Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()

            ' Basic Logic flow
            ' 1. Get an MD5 based on the section dependancies for the datastore lite
            ' 2. Check whether there is a local version of the datastore stored
            '       in the cache location based on name + md5 
            ' 3. If there is a local version, load it and return it
            ' 4. If not:
            ' 4.1. Create a new version of the datastore lite from resource
            ' 4.2. Save the datastore lite to the cache location
            ' 4.3. Return it to the calling object

            parameters.SanitiseParameters()
            ' Computed after sanitising, so the default resource manager and the default sections
            ' are already part of the hash.
            md5 = GetCacheHashForDataStoreLite(parameters)

            Dim fileName As String = GetDataStoreLineFileName(parameters.Name, md5)

            ' A LoadType value under the root registry key replaces the caller's mode, so a value
            ' of 2 there turns every load into Never. VB writes the ByRef property back after the
            ' call and converts the text to the enum.
            UpdateValueFromOverride("LoadType", parameters.LoadType)

            Select Case parameters.LoadType
                Case CacheManager.LoadCachedMode.WhenUnchanged
                    ' The file name already contains this hash. The registry check additionally
                    ' confirms that a save completed, because the hash is recorded only after the
                    ' file is written.
                    If md5 <> GetStoredReportHash(parameters.Name, parameters.ResourceManager.BaseName, parameters.Context) Then
                        live = False
                    End If
                Case CacheManager.LoadCachedMode.Never
                    live = False
                ' A file with the current hash name is reused without checking the registry.
                Case CacheManager.LoadCachedMode.WhenValid
                    'Sees the cached version as the master
                    live = True
            End Select

            parameters.AppObject.GetLogger.WriteLine("LoadCachedReport, reportName :" & parameters.Name & ", loadType: " & CStr(parameters.LoadType), LOG_SECTION)

            ' A missing file, or one that fails to deserialise because it is corrupt or only
            ' partly written, leaves reportLite as Nothing and leads to a rebuild.
            If live AndAlso IO.File.Exists(fileName) Then
                Try
                    Using fs As New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                        reportLite = CType(formatter.Deserialize(fs), PsDataWindow.DataStoreLite)
                    End Using
                Catch ex As Exception
                    reportLite = Nothing
                End Try
            End If

            If reportLite Is Nothing Then

                ' Need a new datastore for either an invalidated cache
                ' or for a file that failed to load from the cache
                ' Either way, new file needs saving
                Dim dwSyntax As String

                ' Here we make a new datastore that we can save
                dwSyntax = parameters.ResourceManager.GetString(parameters.Name)

                If Trim(dwSyntax) = "" Then
                    Throw New InvalidOperationException("DataStoreLite cannot find the defintion for " & parameters.Name & " in resource file " & parameters.ResourceManager.BaseName)
                End If

                reportLite = New PsDataWindow.DataStoreLite()
                reportLite.Initialise(parameters.Name, dwSyntax, parameters.AppObject, parameters.ConnectionName)

                ' Defaults include AutoRetrieve, so data is retrieved with the given arguments
                ' unless the caller removed the flag.
                If parameters.IsFlagSet(LoadCachedDataStoreLiteFlags.AutoRetrieve) Then
                    reportLite.Retrieve(parameters.RetrievalArguments)
                End If

                ' The file is saved before the hash is recorded; if the save throws, the stored
                ' hash stays old and the next WhenUnchanged load rebuilds.
                SaveDataStoreLite(reportLite, md5)
                SetStoredReportHash(parameters.Name, parameters.ResourceManager.BaseName, parameters.Context, md5)

            End If

            Return reportLite

        End Function

        ''' <summary>
        ''' Hashes the section hashes, each retrieval argument, the name, the resource BaseName and
        ''' the context, so a copy is reused only for the same inputs.
        ''' </summary>
        Private Function GetCacheHashForDataStoreLite(parameters As LoadCachedDataStoreLiteParameters) As String

            Dim dependencies As String()
            Dim section As String
            Dim itemId As String
            Dim combinedMd5 As String
            Dim retrieveArg As String

            If parameters.DependantSections Is Nothing Then Return "NoSections"

            combinedMd5 = ""
            ' Same rule as for reports: only entries with a backslash count, split into section
            ' and item id.
            For Each str As String In (From x In parameters.DependantSections Where Trim(x).Contains("\"))
                dependencies = Split(str, "\")
                section = dependencies(0)
                itemId = dependencies(1)

                combinedMd5 &= GetDatabaseCacheHash(section, itemId)
            Next

            If parameters.RetrievalArguments IsNot Nothing Then
                ' Each non-Nothing argument is converted with CStr and hashed separately. Nothing
                ' arguments are skipped, so the arguments (Nothing, "a") and ("a") give the same
                ' hash.
                For Each obj As Object In parameters.RetrievalArguments
                    If obj IsNot Nothing Then
                        retrieveArg = CStr(obj)
                        combinedMd5 &= HashString(retrieveArg)
                    End If
                Next
            End If
            ' No layout hashes and no syntax are included, unlike reports; a changed resource
            ' definition under the same name keeps the same hash.
            combinedMd5 = HashString(combinedMd5 & HashString(parameters.Name) & HashString(parameters.ResourceManager.BaseName) & HashString(parameters.Context))
            Return combinedMd5
        End Function

#End Region

#Region "Save and Load Report"

        ''' <summary>
        ''' Loads the report from the default library with mode WhenUnchanged and a blank section,
        ''' so only layout hashes, syntax and context decide reuse. It filters the result when a
        ''' filter is given and returns its full state as bytes.
        ''' </summary>
        Public Function LoadCachedDetailDropDown(as_reportName As String, as_filter As String) As Byte()

            Dim ds As PsDataWindow.DataStore = LoadCachedReport(as_reportName, InstallationShared.GetCrmLibraryList(AppObject.VersionSetup.FolderFullPath), CacheManager.LoadCachedMode.WhenUnchanged, "", Nothing)

            ' The datastore is disposed after its state has been serialised.
            Using ds
                If as_filter <> "" Then
                    ds.SetFilter(as_filter)
                    ds.Filter()
                End If
                Return ds.GetFullState.ToByteArray
            End Using

        End Function

        ''' <summary>
        ''' A blank library location is replaced by the default library list when the parameters are
        ''' sanitised.
        ''' </summary>
        <ComVisible(False)>
        Public Function LoadCachedReport(as_reportName As String, Optional as_libraryLocation As String = "") As PsDataWindow.DataStore
            Return LoadCachedReport(as_reportName, as_libraryLocation, LoadCachedMode.WhenUnchanged, "")
        End Function

        <ComVisible(False)>
        Public Function LoadCachedReport(as_reportName As String, as_libraryLocation As String, ai_loadType As LoadCachedMode, dependantSection As String, ParamArray ao_args() As Object) As PsDataWindow.DataStore
            ' A single dependent section is wrapped in a one-element sequence; a blank section
            ' contains no backslash and adds no section hash.
            Return LoadCachedReport(as_reportName, as_libraryLocation, ai_loadType, {dependantSection}, ao_args)
        End Function

        <ComVisible(False)>
        Public Function LoadCachedReport(as_reportName As String, as_libraryLocation As String, ai_loadType As LoadCachedMode, as_dependantSections As IEnumerable(Of String), ParamArray ao_args() As Object) As PsDataWindow.DataStore
            ' Drop-down loading is off for this overload and the shorter ones.
            Return LoadCachedReport(as_reportName, as_libraryLocation, ai_loadType, as_dependantSections, ao_args, False)
        End Function

        <ComVisible(False)>
        Public Function LoadCachedReport(as_reportName As String, as_libraryLocation As String, ai_loadType As LoadCachedMode, as_dependantSections As IEnumerable(Of String), ao_args() As Object, ab_loadDropDowns As Boolean) As PsDataWindow.DataStore
            Return LoadCachedReport(as_reportName, as_libraryLocation, ai_loadType, as_dependantSections, ao_args, ab_loadDropDowns, "SYSTEM")
        End Function

        ''' <summary>
        ''' Builds a temporary datastore only to read its syntax, which feeds the hash, so a changed
        ''' definition invalidates the cached copy.
        ''' </summary>
        Private Function GetReportSyntax(as_reportName As String, as_libraryLocation As String) As String
            Using report As New PsDataWindow.DataStore(as_reportName, as_libraryLocation, AppObject)
                Return report.Syntax
            End Using
        End Function

        <ComVisible(False)>
        Public Function LoadCachedReport(as_reportName As String, as_libraryLocation As String, ai_loadType As LoadCachedMode, as_dependantSections As IEnumerable(Of String), ao_args() As Object, ab_loadDropDowns As Boolean, connectionName As String) As PsDataWindow.DataStore
            ' Reads _newDsFunc at call time, so SetNewDsFunction affects later calls.
            Return LoadCachedReport(as_reportName, as_libraryLocation, ai_loadType, as_dependantSections, ao_args, ab_loadDropDowns, connectionName, _newDsFunc)
        End Function

        <ComVisible(False)>
        Public Function LoadCachedReport(as_reportName As String, as_libraryLocation As String, ai_loadType As LoadCachedMode, as_dependantSections As IEnumerable(Of String), ao_args() As Object, ab_loadDropDowns As Boolean, connectionName As String, ao_newDsFunc As Func(Of String, String, String, PsDataWindow.DataStore)) As PsDataWindow.DataStore
            Return LoadCachedReport(as_reportName, as_libraryLocation, ai_loadType, as_dependantSections, ao_args, ab_loadDropDowns, connectionName, ao_newDsFunc, "")
        End Function

        <ComVisible(False)>
        Public Function LoadCachedReport(as_reportName As String, as_libraryLocation As String, ai_loadType As LoadCachedMode, as_dependantSections As IEnumerable(Of String), ao_args() As Object, ab_loadDropDowns As Boolean, connectionName As String, ao_newDsFunc As Func(Of String, String, String, PsDataWindow.DataStore), context As String) As PsDataWindow.DataStore

            ' Starts from StandardAll (3); without drop-downs, subtracting LoadDropDowns (2)
            ' leaves 1, AutoRetrieve only.
            Dim reportFlags As LoadCachedReportFlags = LoadCachedReportFlags.StandardAll
            If Not ab_loadDropDowns Then
                reportFlags -= LoadCachedReportFlags.LoadDropDowns
            End If

            Dim parameters As New LoadCachedReportParameters() With {
                .ReportName = as_reportName,
                .LibraryList = as_libraryLocation,
                .LoadType = ai_loadType,
                .DependantSections = as_dependantSections,
                .RetrievalArguments = ao_args,
                .Flags = reportFlags,
                .ConnectionName = connectionName,
                .NewDataStoreFunction = ao_newDsFunc,
                .Context = context
                }

            Return LoadCachedReport(parameters)

        End Function

        <ComVisible(False)>
        Public Enum LoadCachedMode
            WhenUnchanged = 1
            Never = 2
            WhenValid = 3 ' Means that they have a new version downloading from the server, drop everything else to pick that up as the master
            ' Names the callers also use.
            Generate = Never
            ObtainFromDatabase = Never
            ApplyCache = WhenUnchanged
            User_Cache = WhenUnchanged
            CreateAndLoadIfNotFound = WhenUnchanged
            LoadedFromCombinationAllowRefresh = WhenUnchanged
            BypassCache = Never
            UpdateCache = Never
            Force = Never
            LoadedFromCombinationForceRefresh = Never
        End Enum

        <Flags>
        Public Enum LoadCachedReportFlags
            None = 0
            AutoRetrieve = 1
            LoadDropDowns = 2
            ''' <summary>
            ''' Same bit as AutoRetrieve.
            ''' </summary>
            RetrieveData = AutoRetrieve
            ' The flags the callers switch off with RemoveFlag; none of them is in StandardAll, and the load reads none.
            UpdateToolbar = 4
            CreateRuntimeLibrary = 8
            MarkAsTopLevel = 16
            ForceReload = 32
            SuppressExtendedTransForUser = 128
            CacheReport = 64
            ''' <summary>
            ''' Value 3; this is the default for both parameter classes.
            ''' </summary>
            StandardAll = AutoRetrieve Or LoadDropDowns
        End Enum

        Public Class LoadCachedReportParameters
            Public Property ReportName As String = ""
            Public Property LibraryList As String = ""
            Public Property LoadType As LoadCachedMode = LoadCachedMode.WhenUnchanged
            Public Property DependantSections As IEnumerable(Of String)
            Public Property RetrievalArguments As Object()
            Public Property ConnectionName As String
            Public Property NewDataStoreFunction As Func(Of String, String, String, PsDataWindow.DataStore)
            Public Property Context As String = ""
            Public Property Flags As LoadCachedReportFlags = GetAllFlags()

            Public Function GetAllFlags() As LoadCachedReportFlags
                Return LoadCachedReportFlags.StandardAll
            End Function

            Public Function IsFlagSet(flag As LoadCachedReportFlags) As Boolean
                Return flag = (Flags And flag)
            End Function

            Public Sub AddFlag(flag As LoadCachedReportFlags)
                Flags += flag
            End Sub

            Public Sub RemoveFlag(flag As LoadCachedReportFlags)
                Flags -= flag
            End Sub

            Friend Sub SanitiseParameters(cacheManager As CacheManager)
                LibraryList = cacheManager.GetLibraryLocation(LibraryList)
                If NewDataStoreFunction Is Nothing Then
                    NewDataStoreFunction = cacheManager.GetNewDsFunction
                End If
                If Trim(ConnectionName) = "" Then
                    ConnectionName = "SYSTEM"
                End If
            End Sub

            Public Overrides Function ToString() As String

                Return "ReportName: " & Me.ReportName & vbCrLf &
                    "LibraryList:" & Me.LibraryList & vbCrLf &
                    "LoadType:" & Me.LoadType & vbCrLf &
                    "ConnectionName:" & Me.ConnectionName & vbCrLf &
                    "Context:" & Me.Context & vbCrLf &
                    "Flags:" & Me.Flags

            End Function
        End Class


        ''' <summary>
        ''' Replaces value with the text stored under name in the root registry key, when there is
        ''' one. The sentinel default tells a missing value apart from a real one, and Nothing
        ''' covers a missing key.
        ''' </summary>
        Private Sub UpdateValueFromOverride(ByVal name As String, ByRef value As Object)

            Dim overRideValue As String

            'see if there is an override value
            overRideValue = Microsoft.Win32.Registry.GetValue(REGKEY_CACHE_MANAGER, name, "##NO_VALUE_SET##")
            If overRideValue Is Nothing OrElse overRideValue = "##NO_VALUE_SET##" Then Exit Sub

            value = overRideValue

        End Sub

        ''' <summary>
        ''' Returns a report from the local cache when its hash matches, otherwise builds,
        ''' retrieves, saves and records it. The parameters object is sanitised in place, so the
        ''' caller sees the resolved values.
        ''' </summary>
        Public Function LoadCachedReport(ByRef parameters As LoadCachedReportParameters) As PsDataWindow.DataStore

            Dim live As Boolean = True
            Dim md5 As String
            Dim referenceReport As PsDataWindow.DataStore
            Dim reportSyntax As String

            parameters.SanitiseParameters(Me)

            ' The syntax is read before hashing because it is part of the hash and also decides
            ' the forced rebuild below.
            reportSyntax = GetReportSyntax(parameters.ReportName, parameters.LibraryList)
            md5 = GetCacheHashForReport(parameters.DependantSections, reportSyntax, parameters.Context)

            UpdateValueFromOverride("LoadType", parameters.LoadType)
            ' Syntax containing the text report(name= is always rebuilt; this check runs after the
            ' registry override, so the override cannot change it.
            If reportSyntax.Contains("report(name=") Then
                parameters.LoadType = LoadCachedMode.Never
            End If

            ' Work out if the local report file is valid
            Select Case parameters.LoadType
                Case CacheManager.LoadCachedMode.WhenUnchanged
                    ' Stored hashes are keyed by the resolved library list and the context, the
                    ' same keys used when the hash is recorded below.
                    If md5 <> GetStoredReportHash(parameters.ReportName, parameters.LibraryList, parameters.Context) Then
                        live = False
                    End If
                Case CacheManager.LoadCachedMode.Never
                    live = False
                Case CacheManager.LoadCachedMode.WhenValid
                    'Sees the cached version as the master
                    live = True
            End Select

            _appObject.GetLogger.WriteLine("LoadCachedReport, reportName :" & parameters.ReportName & ", loadType: " & CStr(parameters.LoadType), LOG_SECTION)

            referenceReport = Nothing

            If live Then
                ' GetLocalSavedReport returns Nothing both for a missing file and for any load
                ' error, and either case falls through to a rebuild.
                referenceReport = GetLocalSavedReport(parameters.ReportName, parameters.LibraryList)
                If referenceReport IsNot Nothing Then
                    ' The loaded copy is given the requested connection manager, as the freshly
                    ' built one is below.
                    referenceReport.SetConnectionManager(_appObject.GetConnectionFactory().GetConnectionManager(parameters.ConnectionName))
                End If
                _appObject.GetLogger.WriteLine("Get local saved report: " & IIf(referenceReport Is Nothing, "NULL", "Not null"), LOG_SECTION)
            End If

            If referenceReport Is Nothing Then

                _appObject.GetLogger.WriteLine("loading report from the library and doing a retrieve", LOG_SECTION)

                ' The factory receives the name, the library list and the context; the default
                ' factory ignores the context.
                referenceReport = parameters.NewDataStoreFunction(parameters.ReportName, parameters.LibraryList, parameters.Context)

                Dim sortString As String = referenceReport.GetSortString()
                referenceReport.SetConnectionManager(AppObject.GetConnectionFactory.GetConnectionManager(parameters.ConnectionName))

                ' With LoadDropDowns set, drop-down columns whose tag contains loadcached=1 switch
                ' on AutoRetrieve so they fetch their data along with the retrieve.
                If parameters.IsFlagSet(LoadCachedReportFlags.LoadDropDowns) Then
                    For Each controlPair As KeyValuePair(Of String, PsDataWindow.BaseDataWindowChild) In referenceReport.GetControlObjects(PsDataWindow.ControlType.Column)
                        Dim dwObject As PsDataWindow.DWColumn = CType(controlPair.Value, PsDataWindow.DWColumn)
                        Dim tag As String = dwObject.Tag
                        If dwObject.GetEditStyle() = PsDataWindow.EditStyle.DropDownDataWindow AndAlso tag.Contains("loadcached=1") Then
                            Dim dddw As PsDataWindow.DWColumnDDDW = DirectCast(dwObject, PsDataWindow.DWColumnDDDW)
                            dddw.AutoRetrieve = True
                        End If
                    Next
                End If

                If parameters.IsFlagSet(LoadCachedReportFlags.AutoRetrieve) Then
                    _appObject.GetLogger.WriteLine("Auto Retrieving", LOG_SECTION)
                    referenceReport.RetrieveArgsByArray(parameters.RetrievalArguments)
                End If

                _appObject.GetLogger.WriteLine("About to prevent drop downs from re-retriving", LOG_SECTION)
                ' Runs whatever the flags are and switches AutoRetrieve off on the same columns,
                ' so the report that is saved and returned does not retrieve them again.
                For Each controlPair As KeyValuePair(Of String, PsDataWindow.BaseDataWindowChild) In referenceReport.GetControlObjects(PsDataWindow.ControlType.Column)
                    Dim dwObject As PsDataWindow.DWColumn = CType(controlPair.Value, PsDataWindow.DWColumn)
                    Dim tag As String = dwObject.Tag
                    If dwObject.GetEditStyle() = PsDataWindow.EditStyle.DropDownDataWindow AndAlso tag.Contains("loadcached=1") Then
                        Dim dddw As PsDataWindow.DWColumnDDDW = DirectCast(dwObject, PsDataWindow.DWColumnDDDW)
                        dddw.AutoRetrieve = False
                    End If
                Next


                _appObject.GetLogger.WriteLine("About to save cached report", LOG_SECTION)
                ' The file is written before the hash is recorded; a failure in between leaves the
                ' old hash, and the next WhenUnchanged load rebuilds.
                SaveCachedReport(parameters.ReportName, parameters.LibraryList, referenceReport)
                _appObject.GetLogger.WriteLine("About to store report hash", LOG_SECTION)
                SetStoredReportHash(parameters.ReportName, parameters.LibraryList, parameters.Context, md5)

            End If

            _appObject.GetLogger.WriteLine("About to return cached report", LOG_SECTION)

            ' For fullstate so that we have these names stored
            If referenceReport IsNot Nothing Then
                ' Set on both cached and new reports so their full state carries the report name.
                referenceReport.FullStateDwName = parameters.ReportName
            End If

            Return referenceReport

        End Function

        ''' <summary>
        ''' Invalidates one cached report. The resolved library list is used, so the value name and
        ''' file name match those used by loads.
        ''' </summary>
        Public Sub ForceReportRefresh(reportName As String, libraryList As String, context As String)

            Dim location As String = GetLibraryLocation(libraryList)
            Dim fileName As String = GetCachedReportFileName(reportName, location)

            ' The marker text has uppercase letters and a space, so it never equals a lowercase
            ' hex hash, and the next WhenUnchanged load rebuilds.
            SetStoredReportHash(reportName, location, context, "REQUIRES REFRESH")

            Dim reportLock As Object

            ' GetOrAdd returns the lock already stored for the file name, so deletes, loads and
            ' saves of one file share a single lock object.
            reportLock = _reportFileLocks.GetOrAdd(fileName, New Object())

            SyncLock reportLock
                If IO.File.Exists(fileName) Then
                    IO.File.Delete(fileName)
                End If
            End SyncLock

        End Sub

        ''' <summary>
        ''' Default datastore factory; the context argument is not used.
        ''' </summary>
        Private Function GetNewDataStore(reportName As String, libraryList As String, context As String) As PsDataWindow.DataStore
            Return New PsDataWindow.DataStore(reportName, libraryList, AppObject)
        End Function

        Public Function GetLibraryLocation(as_libraryLocation As String) As String

            ' If as_libraryLocation is blank, set it to the default - WeldaVan.CRM
            If Trim(as_libraryLocation) = "" Then
                Return InstallationShared.GetCrmLibraryList(AppObject.VersionSetup.FolderFullPath)
            Else
                Return as_libraryLocation
            End If

        End Function

        <ComVisible(False)>
        Public Function GetLocalSavedReport(reportName As String) As PsDataWindow.DataStore
            Return GetLocalSavedReport(reportName, "")
        End Function

        ''' <summary>
        ''' Rebuilds a report from its saved full state. It returns Nothing when no file exists, and
        ''' logs the error and returns Nothing on any exception.
        ''' </summary>
        Public Function GetLocalSavedReport(as_reportName As String, as_libraryLocation As String) As PsDataWindow.DataStore

            Try
                Dim libraryLocation As String
                Dim reportFileName As String
                Dim psFullState As PsDataWindow.PsDataWindowFullState
                Dim dw As PsDataWindow.DataStore

                libraryLocation = GetLibraryLocation(as_libraryLocation)

                reportFileName = GetCachedReportFileName(as_reportName, libraryLocation)

                Dim reportLock As Object
                reportLock = _reportFileLocks.GetOrAdd(reportFileName, New Object())

                ' Holds the same per-file lock as SaveCachedReport, so within this process a file
                ' is never read while it is being written.
                SyncLock reportLock

                    If IO.File.Exists(reportFileName) Then
                        psFullState = PsDataWindow.PsDataWindowFullState.LoadFromDisk(reportFileName)
                        dw = New PsDataWindow.DataStore(as_reportName, libraryLocation, AppObject)
                        dw.SetPsFullState(psFullState)
                        Return dw
                    End If

                    Return Nothing

                End SyncLock

            Catch ex As Exception
                AppObject.GetLogger.WriteLine(ex.ToString, LOG_SECTION)
                Return Nothing
            End Try

        End Function

        Public Function GetCachedReportFileName(as_reportName As String, as_libraryLocation As String) As String
            ' Lowercases the library list before hashing, so lists differing only in case share
            ' one file; for example "d_rep" gets d_rep_ followed by the hash and ".psdwfs". The
            ' context is not part of the name, so every context of a report and library uses the
            ' same file.
            Return System.IO.Path.Combine(CacheLocation, as_reportName & "_" & HashString(LCase(as_libraryLocation)) & ".psdwfs")
        End Function

        ''' <summary>
        ''' Writes the report's full state over any existing file, under the per-file lock.
        ''' </summary>
        Public Sub SaveCachedReport(as_reportName As String, as_libraryLocation As String, ao_report As PsDataWindow.DataStore)

            Dim psFullState As PsDataWindow.PsDataWindowFullState
            Dim reportFileName As String

            reportFileName = GetCachedReportFileName(as_reportName, as_libraryLocation)

            Dim reportLock As Object

            reportLock = _reportFileLocks.GetOrAdd(reportFileName, New Object())

            SyncLock reportLock

                psFullState = New PsDataWindow.PsDataWindowFullState()
                psFullState.SetDw(ao_report)
                psFullState.SaveToDisk(reportFileName)

            End SyncLock

        End Sub
        ''' <summary>
        ''' Recomputes a report's hash and compares it with the stored one without loading anything;
        ''' the registry override and the forced rebuild for nested syntax are not applied.
        ''' </summary>
        <ComVisible(False)>
        Public Function HasReportCacheChanged(reportName As String, libraryList As String, context As String, dependantSections As IEnumerable(Of String)) As Boolean

            Dim storedHash As String
            Dim cacheHash As String
            Dim reportSyntax As String
            Dim libraryLocation As String


            libraryLocation = GetLibraryLocation(libraryList)
            storedHash = Trim(GetStoredReportHash(reportName, libraryLocation, context))
            reportSyntax = GetReportSyntax(reportName, libraryLocation)
            cacheHash = Trim(CStr(GetCacheHashForReport(dependantSections, reportSyntax, context)))


            ' A blank stored hash always counts as changed; both sides are trimmed first, so
            ' surrounding spaces do not matter.
            Return (storedHash <> cacheHash) Or storedHash = ""


        End Function

#End Region

#Region "Load Doc Type Blob"

        Public Class LoadDocTypeBlobParameters
            Public Property DocTypeName As String = ""
            Public Property LoadType As LoadCachedMode = LoadCachedMode.WhenUnchanged
        End Class

        ''' <summary>
        ''' Returns the document blob for a doc type, reused from the cache folder while the shared
        ''' doctypeblob hash matches the hash recorded for that doc type. It returns Nothing when
        ''' the doc type has no row.
        ''' </summary>
        Public Function LoadCachedDocTypeBlob(ByRef parameters As LoadDocTypeBlobParameters) As Byte()

            If Not DocTypeExists(parameters.DocTypeName) Then Return Nothing

            Dim docBlob As Byte() = Nothing

            Dim md5 As Object
            Dim md5Reg As Object
            Dim docfileName As String
            Dim docLive As Boolean = True

            ' One hash, datavalues\doctypeblob, covers every doc type, so a change to it
            ' invalidates all cached blobs. The hash recorded for each doc type is stored
            ' separately under the DocTypeBlob subkey.
            md5 = GetDatabaseCacheHash("datavalues", "doctypeblob")
            md5Reg = Microsoft.Win32.Registry.GetValue(String.Format("{0}\DocTypeBlob", GetCacheManagerRegKey()), String.Format("{0}", parameters.DocTypeName), "")
            docfileName = GetCachedDocTypeBlobFileName(parameters.DocTypeName)


            Select Case parameters.LoadType
                Case CacheManager.LoadCachedMode.WhenUnchanged
                    docLive = md5.Equals(md5Reg)
                Case CacheManager.LoadCachedMode.Never
                    docLive = False
                ' WhenValid leaves docLive True, so any existing file is reused.
                Case CacheManager.LoadCachedMode.WhenValid
            End Select

            If docLive AndAlso IO.File.Exists(docfileName) Then
                docBlob = IO.File.ReadAllBytes(docfileName)
            End If

            If docBlob Is Nothing Then
                ' read in again
                docBlob = GetDocumentBlob(parameters.DocTypeName)
                'check for text documents
                If docBlob IsNot Nothing AndAlso docBlob.Length > 0 Then
                    ' Blobs of non-text documents are stored compressed and are uncompressed here;
                    ' text documents are used exactly as stored.
                    If Not IsTextDocument(parameters.DocTypeName) Then
                        Dim bc As Byte() = Nothing
                        Dim compStatus As Int32 = 0
                        Using c As New Utilities.Compression(AppObject)
                            compStatus = c.Uncompress("", docBlob, bc)
                            ' A status below 1 or empty output counts as failure, and the blob
                            ' becomes Nothing.
                            If (compStatus < 1 OrElse bc Is Nothing) OrElse bc.Length() = 0 Then
                                'failed to decompress
                                docBlob = Nothing
                            Else
                                docBlob = bc
                            End If
                        End Using
                    End If
                Else
                    docBlob = Nothing
                End If

                ' Only a usable blob is cached. The file is written before the hash is recorded,
                ' so a failed write leaves the old hash in place.
                If docBlob IsNot Nothing Then
                    SaveCachedDocTypeBlob(parameters.DocTypeName, docBlob)
                    Microsoft.Win32.Registry.SetValue(String.Format("{0}\DocTypeBlob", GetCacheManagerRegKey()), String.Format("{0}", parameters.DocTypeName), md5)
                End If
            End If

            Return docBlob

        End Function

        ''' <summary>
        ''' Runs a parameterised query for the doc type; DBNull, Nothing or blank results all give
        ''' False, because CStr(Nothing) is "".
        ''' </summary>
        Public Function DocTypeExists(as_docTypeName As Object) As Boolean

            Dim sql As String
            Dim result As Object
            Dim connectionMgr As ConnectionManager

            sql = "SELECT 1 FROM dba.doctypetext WHERE doctypecd = ?"

            connectionMgr = AppObject.GetConnectionFactory().GetConnectionManager()
            result = connectionMgr.ExecuteScalar(sql, as_docTypeName)

            Return Not result Is DBNull.Value AndAlso Not String.IsNullOrWhiteSpace(CStr(result))

        End Function

        ''' <summary>
        ''' A texttemplate that is DBNull, blank or the string "0" counts as not text.
        ''' </summary>
        Public Function IsTextDocument(as_docTypeName As String) As Boolean

            Dim sql As String
            Dim result As Object
            Dim connectionMgr As ConnectionManager

            ' 1. Check whether it's not a text document
            sql = "SELECT texttemplate FROM dba.doctypetext WHERE doctypecd = ?"

            connectionMgr = AppObject.GetConnectionFactory().GetConnectionManager()
            result = connectionMgr.ExecuteScalar(sql, as_docTypeName)

            Return Not result Is DBNull.Value AndAlso Not String.IsNullOrWhiteSpace(CStr(result)) AndAlso Not result.Equals("0")

        End Function

        ''' <summary>
        ''' Returns Nothing for a DBNull column; any other value is cast straight to a byte array.
        ''' </summary>
        Public Function GetDocumentBlob(as_docTypeName As String) As Byte()

            Dim docBlobSql As String
            Dim documentContent As Object
            Dim connectionMgr As ConnectionManager

            ' 2. Select the blob size
            docBlobSql = "select documentblob from dba.doctypeblob where doctypecd = ?"

            connectionMgr = AppObject.GetConnectionFactory().GetConnectionManager()
            documentContent = connectionMgr.ExecuteScalar(docBlobSql, as_docTypeName)
            ' 3. Read the blob content
            If TypeOf documentContent Is DBNull Then
                Return Nothing
            Else
                Return CType(documentContent, Byte())
            End If

        End Function

        ''' <summary>
        ''' Overwrites the file under the per-file lock kept in _docFileLocks.
        ''' </summary>
        Public Sub SaveCachedDocTypeBlob(as_docTypeName As String, ao_docTypeBlob() As Byte)

            Dim docTypeFileName As String

            docTypeFileName = GetCachedDocTypeBlobFileName(as_docTypeName)

            Dim docLock As Object
            docLock = _docFileLocks.GetOrAdd(docTypeFileName, New Object())

            SyncLock docLock
                IO.File.WriteAllBytes(docTypeFileName, ao_docTypeBlob)
            End SyncLock

        End Sub

        ''' <summary>
        ''' For doc type "INV" the file is CacheLocation\INV.psdtb.
        ''' </summary>
        Public Function GetCachedDocTypeBlobFileName(as_docTypeName As String) As String
            Return System.IO.Path.Combine(CacheLocation, as_docTypeName & ".psdtb")
        End Function

#End Region

        ''' <summary>
        ''' Hashes the bytes of the string in Encoding.Default and returns 32 lowercase hex
        ''' characters; the same text can produce a different hash under another default encoding.
        ''' </summary>
        Private Function HashString(as_string As String) As String
            Return BytesToHexString(_md5.Value.ComputeHash(System.Text.Encoding.Default.GetBytes(as_string))).ToLower
        End Function

        ''' <summary>
        ''' Two uppercase hex digits per byte, so byte 10 becomes "0A" and 16 MD5 bytes become 32
        ''' characters; HashString lowercases the result.
        ''' </summary>
        Private Function BytesToHexString(input As Byte()) As String
            Dim hexString As New System.Text.StringBuilder(64)
            For i As Int32 = 0 To input.Length - 1
                hexString.Append([String].Format("{0:X2}", input(i)))
            Next
            Return hexString.ToString()
        End Function

        ''' <summary>
        ''' Parameterless constructor required for COM creation; it uses the shared App instance.
        ''' </summary>
        Public Sub New()
            Me.New(App.SharedInstance)
        End Sub

        Public Sub New(appObject As App)
            MyBase.New(appObject)
        End Sub

        ''' <summary>
        ''' No inner object is created for this class.
        ''' </summary>
        Protected Overrides Function GetNewInternalObject() As Object
            Return Nothing
        End Function
    End Class
End Namespace
