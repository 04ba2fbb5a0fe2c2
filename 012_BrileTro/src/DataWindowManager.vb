' Serves COM clients in two ways: it keeps the local DataWindow report libraries in step with the
' report definitions stored in the database, and it runs report loads, saves and SQL calls for
' them. CheckReportDefs compares a system option with the value stored under the per-profile
' registry key. It then calls CheckReportDefsByType, which holds a lock while it exports new or
' changed definitions into the v126 library and can hand a list of report ids to an external v11.5
' exporter. Report loads get an id from OpenRequest and build a DataStore through
' ReportToRetrieve, either on the caller's thread or on a new thread. The serialised full state or
' an error text is stored under that id, and a window message is posted to the caller's handle.
' Clients read GetError before GetData, because GetData closes the request and drops both entries.
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Text
Imports System.Threading
Imports Microsoft.Win32
Imports WeldaVan
Imports WeldaVan.Configuration
Imports WeldaVan.Configuration.Diagnostics
Imports WeldaVan.DataWindow
Imports WeldaVan.Database
Imports WeldaVan.UI.DataWindow
Imports WeldaVan.UI.DataWindow.Styles
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.UI.Login
Imports WeldaVan.XmlApi

''' <summary>
''' The three GUID constants fix the COM class, interface and event identities, so changing any of
''' them changes what registered COM clients bind to.
''' </summary>
<ComClass(DataWindowManager.ClassId, DataWindowManager.InterfaceId, DataWindowManager.EventsId)>
Public Class DataWindowManager
    Inherits BaseObject

    Public Const ClassId As String = "7c86bdcd-f1e5-40f2-a8e4-fa25dcc0febd"
    Public Const InterfaceId As String = "47137e52-9292-406e-9cbd-a938600dda2a"
    Public Const EventsId As String = "fe3d0a6d-531f-4458-9769-797fd0da3531"

    Private lo_runtimePolicy As RuntimePolicyHelper = New RuntimePolicyHelper

    Private Const LOG_SECTION As String = "crm_dwmanager"

    ''' <summary>
    ''' This path names the registry branch. GetCacheManagerRegKey adds the profile name to it, and
    ''' that per-profile key is where the stored system option and the per-report connection details
    ''' live.
    ''' </summary>
    Private Const REGKEY_CACHE_MANAGER As String = "HKEY_CURRENT_USER\Software\WeldaVanCRM\DwManager"
    Private _cacheManager As CacheManager
    Private _reportDefsCache As String
    ''' <summary>
    ''' Instance-level lock object for CheckReportDefsByType. Concurrent export runs on the same
    ''' manager are serialised, but runs on separate instances are not.
    ''' </summary>
    Private SYNCLOCK_CHECKREPORTDEFS As Object = New Object
    ''' <summary>
    ''' An empty string means "not built yet". GetCacheManagerRegKey fills it on first use and
    ''' returns it unchanged after that.
    ''' </summary>
    Private _regkey_cacheManagerProfileSpecific As String = ""

    ''' <summary>
    ''' PostMessage queues the message and returns without waiting for the window (no user32 here:
    ''' 019's managed window calls deliver it to this process's window).
    ''' </summary>
    Private Shared Function PostMessage(ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As UInt32, ByVal lParam As IntPtr) As IntPtr
        ' The integer result of the native call is wrapped in an IntPtr. Callers in this class
        ' ignore the return value, so a failed post is not detected.
        Return New IntPtr(CInt(WeldaVan.UI.Native.NativeMethods.PostMessage(hwnd, CUInt(wMsg), New IntPtr(wParam), lParam)))
    End Function

    Public Sub New()
        ' Every instance is tied to the shared App instance rather than to one passed in by the
        ' COM client.
        MyBase.New(App.SharedInstance)
    End Sub

    ''' <summary>
    ''' Call this before any export work. It stores the cache manager the caller supplies for later
    ''' use.
    ''' </summary>
    Public Sub Initialise(ao_cacheManager As CacheManager)
        _cacheManager = ao_cacheManager
    End Sub

    ''' <summary>
    ''' Builds the per-profile key once, for example the fixed branch followed by a backslash and
    ''' the profile name. The profile is read only on the first call, so a later profile change on
    ''' the same instance keeps the first key.
    ''' </summary>
    Private Function GetCacheManagerRegKey() As String
        If _regkey_cacheManagerProfileSpecific = "" Then
            _regkey_cacheManagerProfileSpecific = REGKEY_CACHE_MANAGER + "\" + AppObject.GetProfile()
            Return _regkey_cacheManagerProfileSpecific
        Else
            Return _regkey_cacheManagerProfileSpecific
        End If
    End Function

    ''' <summary>
    ''' This list file is written with the v11.5 report ids before the external exporter is started
    ''' on the same profile report folder.
    ''' </summary>
    Private Function GetTempReportListPath() As String
        Return Path.Combine(GetProfileReportPath, "reportlist.txt")
    End Function

    ''' <summary>
    ''' The folder comes from the "profilereportpath" keyword of the application profile. All three
    ''' library and list paths in this class are built from it.
    ''' </summary>
    Private Function GetProfileReportPath() As String
        Using ao_profile As New AppProfile(AppObject)
            Return ao_profile.GetAppKeywordData("profilereportpath")
        End Using
    End Function

    ''' <summary>
    ''' Path of the v126 report library. The export loop writes definitions into it, and its
    ''' presence or size drives the full-export and progress logic.
    ''' </summary>
    Public Function ExportedReportsFilePath() As String
        Return Path.Combine(GetProfileReportPath, "report.pbd")
    End Function

    ''' <summary>
    ''' Path of the v11.5 library. Its growth while the external exporter runs is measured to show
    ''' progress.
    ''' </summary>
    Public Function ExportedReportsFilePathV115() As String
        Return Path.Combine(GetProfileReportPath, "report115.pbd")
    End Function

    ''' <summary>
    ''' The cache is reloaded first, so that the change check in CheckReportDefsByType sees current
    ''' database state. The run shows no status text.
    ''' </summary>
    Public Sub ExportNewReports()
        GetCacheManager().ReloadCache()
        CheckReportDefs(Nothing)
    End Sub

    Private Function GetReportDefsCacheFileName() As String
        ' The cache file name comes from the cache manager, given the cached report name and the
        ' v126 library path. This file holds the serialised list of locally known report ids.
        Return GetCacheManager().GetCachedReportFileName("d_cache_reportdefs", ExportedReportsFilePath)
    End Function

    Public Sub CheckReportDefs(obj As IStatusText)

        Try

            ' The option is compared as a string. Only the exact value "1" enables v11.5 export,
            ' and it is stored back to the registry as read.
            Dim as_enableV115Export As String = AppObject.GetPsSystem.GetSystemOption("enable v11.5 report export")
            _appObject.GetLogger.WriteLine("Export v11.5 System Option: " + as_enableV115Export, "crm_dwmanager")
            ' Registry.GetValue returns Nothing when the key itself is missing. The comparison
            ' then treats that as an empty string rather than the "0" default, so a first run, or
            ' a run after the key tree was deleted, counts as a change and forces a full export.
            Dim ab_exportV115ChangedSinceLastCheck As Boolean = CStr(Registry.GetValue(GetCacheManagerRegKey() + "\option_exportv115_reports", "Value", "0")) <> as_enableV115Export
            _appObject.GetLogger.WriteLine("Has System Option Changed: " + CStr(ab_exportV115ChangedSinceLastCheck), "crm_dwmanager")
            ' A change in the option forces a full export. The v126 export is always requested,
            ' and v11.5 export only when the option is "1".
            CheckReportDefsByType(ab_exportV115ChangedSinceLastCheck, True, as_enableV115Export = "1", obj)
            'now persist whether the option has changed
            Registry.SetValue(GetCacheManagerRegKey() + "\option_exportv115_reports", "Value", as_enableV115Export)
        Catch ex As Exception
            ' This catch covers only the option read, the registry access and the lock.
            ' CheckReportDefsByType handles its own exceptions, so the option value is stored even
            ' when the export itself failed.
            AppObject.GetLogger.WriteLine(ex.ToString, LOG_SECTION)
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Public Sub CheckReportDefsByType(ab_forceFullExport As Boolean, ab_v126 As Boolean, ab_v115 As Boolean, obj As IStatusText)
        ' Holding the lock for the whole run stops two exports on this instance from writing the
        ' same library, cache file and list file at the same time.
        SyncLock SYNCLOCK_CHECKREPORTDEFS

            Try
                ' The v11.5 export is switched off unless the installation's compatibility version
                ' is exactly 6, whatever the caller asked for.
                If ab_v115 AndAlso AppObject.GetInstallation.GetCompatibilityVersion <> 6D Then
                    ab_v115 = False
                End If
                _appObject.GetLogger.WriteLine("Checking Report Degs", LOG_SECTION)
                _appObject.GetLogger.WriteLine("Force Full Export: " + CStr(ab_forceFullExport) + ", v126: " + CStr(ab_v126) + ", v115" + CStr(ab_v115), LOG_SECTION)
                Dim as_v126ExportFileName As String = Me.ExportedReportsFilePath
                Dim as_v115ExportFileName As String = Me.ExportedReportsFilePathV115
                _appObject.GetLogger.WriteLine("Export V126 Reports to: " + as_v126ExportFileName, LOG_SECTION)
                _appObject.GetLogger.WriteLine("Export V115 Reports to: " + as_v115ExportFileName, LOG_SECTION)
                Dim ao_nonCachedReports As New HashSet(Of String)
                Dim ao_localReports As New HashSet(Of String)
                Dim as_cachedFileName As String = Me.GetReportDefsCacheFileName
                Dim cacheLastUpdates As List(Of String) = New List(Of String)
                ' -1 marks that the v126 library did not exist at the start. The v11.5 progress
                ' code later uses this to decide how to measure expected size.
                Dim origReportFileLength As Int64 = -1

                ' If the v126 library is missing but the cache file of known reports still exists,
                ' the two are out of step. The whole registry branch for all profiles is removed,
                ' the cache file is deleted and a full export is forced. The removal also discards
                ' every report's stored connection name and recent-history flag.
                If Not File.Exists(as_v126ExportFileName) Then
                    If File.Exists(as_cachedFileName) Then
                        'v126 reports have been deleted for some reason.
                        Registry.CurrentUser.DeleteSubKeyTree("Software\WeldaVanCRM\DwManager", False) 'Forces a full re-export of reports
                        If File.Exists(as_cachedFileName) Then
                            File.Delete(as_cachedFileName)
                        End If
                        ab_forceFullExport = True
                    End If
                Else
                    origReportFileLength = New FileInfo(as_v126ExportFileName).Length
                End If

                Dim ldw_library3 As New Sybase.DataWindow.DataStore
                ldw_library3.LibraryList = as_v126ExportFileName
                ldw_library3.Dispose()

                ' Definitions are rebuilt only when a full export is forced or the cache manager
                ' reports a change to the cached report, which depends on the
                ' "datavalues\reportdefs" section. Otherwise nothing is exported at all.
                If ab_forceFullExport OrElse Me.GetCacheManager.HasReportCacheChanged("d_cache_reportdefs", "", "", New String() {"datavalues\reportdefs"}) Then

                    'Load Cached Report Defs
                    Using ao_cachedReports As DataStore = Me.GetCacheManager.LoadCachedReport("d_cache_reportdefs", "")

                        For ll_reportDef As Integer = 1 To ao_cachedReports.RowCount
                            ' Collects each cache id from the database copy. Because a HashSet is
                            ' used, duplicate ids are counted and exported once.
                            ao_nonCachedReports.Add(ao_cachedReports.GetItem(ll_reportDef, "cacheid"))
                        Next
                        _appObject.GetLogger.WriteLine("There are " + CStr(ao_nonCachedReports.Count) + " reports in the database.", LOG_SECTION)

                        ' The getter returns a new DataStore each time, read from the local cache
                        ' file or empty when the file is missing. It is disposed here after the
                        ' ids are copied.
                        Using ao_cachedReports2 As DataStore = Me.LocalReportDefsReport
                            For ll_reportDef As Integer = 1 To ao_cachedReports2.RowCount
                                ao_localReports.Add(ao_cachedReports2.GetItem(ll_reportDef, "cacheid"))
                            Next
                        End Using
                        _appObject.GetLogger.WriteLine("There are " + CStr(ao_localReports.Count) + " reports known locally.", LOG_SECTION)

                        If Not ab_forceFullExport Then
                            'Disregard all reports that are already have downloaded defs or is stuff like t_
                            ao_nonCachedReports.RemoveWhere(Function(x) ao_localReports.Contains(x))
                        End If
                        _appObject.GetLogger.WriteLine("There are " + CStr(ao_nonCachedReports.Count) + " reports to export.", LOG_SECTION)
                        ' The remaining ids are joined into one comma-separated string, which is
                        ' the only retrieval argument of d_list_reportdefs_bycache.
                        Dim as_report As String = String.Join(",", ao_nonCachedReports.ToArray)
                        Dim ab_exportFailed As Boolean = False
                        Using ao_reportDefsAdmin As New ReportDefsDetailAdmin(AppObject)
                            Dim as_reportId As String = ""
                            Dim as_errors As String = ""
                            Dim ctx As Integer
                            Using ldw_libraryExporter As New Sybase.DataWindow.DataStore
                            ' This DataStore points at the v126 library. Assigning each exported
                            ' id to it below happens inside the per-report Try, so any exception
                            ' there marks the run as failed.
                            ldw_libraryExporter.LibraryList = as_v126ExportFileName
                            Dim as_requiresRecentHistory As Boolean
                            Dim as_connectionName As String
                            Using ldw_reportList As New DataStore("d_list_reportdefs_bycache", Setup.LibraryList, AppObject)
                                Dim ldw_installation As New Installation(AppObject)
                                Dim ls_img As String = ldw_installation.GetInstallationString(InstallationString.AppImagesPath)
                                Dim ls_xmlapiImg As String = ldw_installation.GetInstallationString(InstallationString.XmlApiImagesPath)
                                Using ao_newAppInstance As App = _appObject.GetNewAppInstance, ao_dbReportAdmin As New ReportDefsDetailAdmin(ao_newAppInstance)
                                    Dim li_rows As Integer = ldw_reportList.Retrieve(as_report)
                                    For ll_inc As Integer = 1 To li_rows
                                        Try
                                            as_reportId = ldw_reportList.GetItem(ll_inc, "reportid")
                                            as_connectionName = ldw_reportList.GetItem(ll_inc, "connection_name")
                                            as_requiresRecentHistory = ldw_reportList.GetItem(ll_inc, "requiresrecenthistory") = "1"
                                            Dim ao_reportdef As New StringBuilder
                                            ' A definition is stored across the reportdef column
                                            ' and reportdef2 to reportdef15. The columns are
                                            ' concatenated in that order to rebuild the full text.
                                            ao_reportdef.Append(ldw_reportList.GetItem(ll_inc, "reportdef"))
                                            For li_index As Int32 = 2 To 15 'Old reportdef2 column added for overflow
                                                ao_reportdef.Append(ldw_reportList.GetItem(ll_inc, "reportdef" + CStr(li_index)))
                                            Next

                                            If obj IsNot Nothing Then
                                                ' The first phase fills 0 to 50 percent. For
                                                ' example, row 5 of 10 shows 5/(10*2)*100 = 25%, and
                                                ' the v11.5 phase below continues from 50.
                                                obj.SetStatusText("Downloading reports... " + CStr(CInt((ll_inc / (li_rows * 2)) * 100)) + "%")
                                            End If
                                            Dim as_reportdef As String = ao_reportdef.ToString
                                            ' Image path placeholders are replaced with this
                                            ' installation's paths before export, so the exported
                                            ' definition holds concrete paths.
                                            as_reportdef = as_reportdef.Replace("{AppImagesPath}", ls_img)
                                            as_reportdef = as_reportdef.Replace("{XMLAPIImagesPath}", ls_xmlapiImg)
                                            ' Text between "[[" and "]]" on any line after the
                                            ' first line starting "retrieve=" is moved into the
                                            ' object's tag attribute. Lines up to and including
                                            ' that retrieve line are copied unchanged.
                                            If as_reportdef.Contains("[[") Then
                                                Try
                                                    Dim retrievefound As Boolean
                                                    Dim start As Integer
                                                    Dim tagsectionEnd As Integer
                                                    Dim tagsection As String
                                                    Dim ao_newreportdef As New StringBuilder
                                                    ' The definition is split on vbNewLine and rebuilt
                                                    ' with AppendLine, so each line ends with the
                                                    ' platform newline.
                                                    Dim as_reportdefLines() As String = Split(as_reportdef, vbNewLine, , CompareMethod.Binary)
                                                    For Each as_reportdefLine As String In as_reportdefLines
                                                        If retrievefound = False Then
                                                            If Left(Trim(as_reportdefLine), "retrieve=".Length) = "retrieve=" Then
                                                                retrievefound = True
                                                            End If
                                                            ao_newreportdef.AppendLine(as_reportdefLine)
                                                        Else
                                                            ' Only a marker found after position 0 is processed;
                                                            ' a line that starts with "[[" is copied as is.
                                                            start = as_reportdefLine.IndexOf("[[")
                                                            If start > 0 Then
                                                                tagsectionEnd = as_reportdefLine.IndexOf("]]", start)
                                                                tagsection = (as_reportdefLine.Substring(start + 2, tagsectionEnd - start - 2))
                                                                ' The count tagsectionEnd - (start - 2) removes the
                                                                ' brackets and their contents. For "column(name=x
                                                                ' [[abc]] tag=""t"" )", start is 14 and the "]]" is
                                                                ' at 19. tagsection is "abc" and 7 characters are
                                                                ' removed, leaving "column(name=x  tag=""t"" )".
                                                                as_reportdefLine = as_reportdefLine.Remove(start, tagsectionEnd - (start - 2))
                                                                Dim tagstart As Integer = as_reportdefLine.IndexOf(" tag=""")
                                                                If tagstart < 0 Then
                                                                    ' With no tag attribute, the line is right-trimmed
                                                                    ' and its last character is dropped before '
                                                                    ' tag="abc" )' is appended. That assumes the line
                                                                    ' ends with its closing parenthesis; for example
                                                                    ' "text(name=t1  )" becomes "text(name=t1
                                                                    ' tag=""abc"" )".
                                                                    tagsection = " tag=""" + tagsection
                                                                    as_reportdefLine = RTrim(as_reportdefLine)
                                                                    as_reportdefLine = Left(as_reportdefLine, as_reportdefLine.Length - 1)
                                                                    as_reportdefLine = as_reportdefLine + tagsection + """ )"
                                                                Else
                                                                    ' With an existing tag, the text goes straight after
                                                                    ' the opening quote. In the example above, tag="t"
                                                                    ' becomes tag="abct".
                                                                    as_reportdefLine = as_reportdefLine.Insert(tagstart + " tag=""".Length, tagsection)
                                                                End If
                                                                ao_newreportdef.AppendLine(as_reportdefLine)
                                                            Else
                                                                ao_newreportdef.AppendLine(as_reportdefLine)
                                                            End If
                                                        End If
                                                    Next
                                                    as_reportdef = ao_newreportdef.ToString
                                                Catch exx As Exception
                                                    ExceptionManager.HandleError(exx)
                                                End Try
                                            End If
                                            If ab_v126 Then
                                                ' The return code and error text are only logged. A
                                                ' non-zero code does not set ab_exportFailed; only
                                                ' exceptions do.
                                                ctx = CInt(ao_reportDefsAdmin.ExportToReportLibrary(as_v126ExportFileName, as_reportId, as_reportdef, as_errors))
                                                _appObject.GetLogger.WriteLine("Exported Report (V126): " + as_reportId + " with a return code of: " + CStr(ctx) + ", and the following errors: " + as_errors, LOG_SECTION)
                                            End If
                                            If ab_v115 Then
                                                ' For v11.5 only the id is collected here. The
                                                ' external exporter handles those reports in one
                                                ' batch after this loop.
                                                cacheLastUpdates.Add(as_reportId)
                                            End If
                                            ldw_libraryExporter.DataWindowObject = as_reportId
                                            ' The connection name and recent-history flag are
                                            ' stored in the registry only after the steps above
                                            ' succeeded for this report. GetConnectionName and
                                            ' GetRequiresRecentHistory read them back.
                                            Me.SaveReportDetails(as_reportId, as_requiresRecentHistory, as_connectionName)
                                        Catch ex As Exception
                                            ' A failure of one report is logged and tracked, and
                                            ' the loop goes on with the next report.
                                            ab_exportFailed = True
                                            AppObject.GetLogger.WriteLine("Failed to export report " + as_reportId + vbNewLine + ex.ToString, LOG_SECTION)
                                            Telemetry.Value.TrackException(ex, New Dictionary(Of String, String) From {{"ToString", ex.ToString}})
                                        End Try
                                    Next
                                End Using
                            End Using
                            End Using
                        End Using
                        ' The local cache is overwritten with every report id in the database,
                        ' but only when no report failed above, so failed reports are tried again
                        ' on the next run.
                        If Not ab_exportFailed Then
                            ' The setter serialises the database id list to the local cache file.
                            ' On a forced run this also restores any ids that the incremental
                            ' filter would have skipped.
                            Me.LocalReportDefsReport = ao_cachedReports
                        End If
                    End Using
                    _appObject.GetLogger.WriteLine("Finished Exporting 126 Reports", LOG_SECTION)
                    ' The v11.5 phase runs even when some v126 exports failed, as long as at least
                    ' one id was collected.
                    If ab_v115 Then
                        If cacheLastUpdates.Count > 0 Then
                            _appObject.GetLogger.WriteLine("About to export V115 Reports", LOG_SECTION)
                            Dim AO_LISTBUILDER As New StringBuilder
                            cacheLastUpdates.ForEach(Sub(acs) AO_LISTBUILDER.AppendLine(acs))
                            ' One report id per line, overwriting any earlier list file.
                            File.WriteAllText(GetTempReportListPath, AO_LISTBUILDER.ToString)
                            ' The exporter is started with the quoted profile report folder as its
                            ' only argument. It is resolved by file name, so it must be found from
                            ' the working directory or the search path.
                            Using ao_proc As System.Diagnostics.Process = System.Diagnostics.Process.Start("LibraryExporterFor365V115.exe", """" + Me.GetProfileReportPath + """")
                            If obj IsNot Nothing Then
                                Dim v126FileLength As Int64
                                Dim v115StartFileLength As Int64 = 0
                                ' Expected size is taken as what the v126 library grew by this run
                                ' when both libraries already existed. Otherwise it is the whole
                                ' v126 size; a fresh v11.5 file starts counting from 0.
                                If origReportFileLength > -1 Then
                                    'Exporting V126 reports was successful (otherwise, 115 reports would not be exported)
                                    If File.Exists(as_v115ExportFileName) Then
                                        v126FileLength = New FileInfo(as_v126ExportFileName).Length - origReportFileLength
                                        v115StartFileLength = New FileInfo(as_v115ExportFileName).Length
                                    Else
                                        v126FileLength = New FileInfo(as_v126ExportFileName).Length
                                    End If
                                Else
                                    v126FileLength = New FileInfo(as_v126ExportFileName).Length
                                End If
                                ' While the exporter runs, the UI thread keeps pumping messages
                                ' every 50 ms so the status window repaints. This loop blocks the
                                ' caller until the exporter exits.
                                Do While Not ao_proc.HasExited
                                    Application.DoEvents() 'Let the Watcher UI Paint again
                                    Thread.Sleep(50)
                                    Try
                                        ' Reading the size fails while the v11.5 file does not yet
                                        ' exist. The empty Catch just skips that tick.
                                        Dim v115CurrentFileLength As Int64 = New FileInfo(as_v115ExportFileName).Length - v115StartFileLength
                                        Dim percentComplete As Integer
                                        If v126FileLength = 0 Then
                                            percentComplete = 99
                                        Else
                                            ' Maps v11.5 growth onto 50 to 99 percent. For
                                            ' example, 1,000,000 bytes written against an expected
                                            ' 2,000,000 gives 50/2 + 50 = 75%. Results of 100 or
                                            ' more are capped at 99, so 100 is never shown.
                                            percentComplete = (CInt(((v115CurrentFileLength / v126FileLength) * 100)) / 2) + 50
                                            If percentComplete >= 100 Then
                                                percentComplete = 99
                                            End If
                                        End If
                                        obj.SetStatusText("Downloading reports... " + CStr(percentComplete) + "%")
                                    Catch

                                    End Try
                                Loop
                            Else
                                ' Without a status object, the thread blocks until the exporter
                                ' exits, with no progress reporting.
                                ao_proc.WaitForExit()
                            End If
                            End Using
                            _appObject.GetLogger.WriteLine("Finished Exporting 115 Reports", LOG_SECTION)
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any error in the run is handled here and ends the whole export. The caller's
                ' stored-option update still follows.
                ExceptionManager.HandleError(ex)
            End Try

        End SyncLock

    End Sub

    Private Sub SaveReportDetails(as_reportId As String, ab_requiresRecentHistory As Boolean, as_connectionName As String)
        _appObject.GetLogger.WriteLine("Save Report Details: Connection Name: " + as_connectionName + ", recenthistory: " + CStr(ab_requiresRecentHistory), LOG_SECTION)
        ' Each report gets a subkey under the profile key, named by report id. The flag is stored
        ' as the string "1" or "0".
        Registry.SetValue(Me.GetCacheManagerRegKey + "\" + as_reportId, "Requires Recent History", IIf(ab_requiresRecentHistory, "1", "0"))
        Registry.SetValue(Me.GetCacheManagerRegKey + "\" + as_reportId, "Connection Name", as_connectionName)
    End Sub

    Public Function GetRequiresRecentHistory(as_reportName As String) As String
        ' A report with no stored details reads as "0".
        Return CStr(Registry.GetValue(Me.GetCacheManagerRegKey + "\" + as_reportName, "Requires Recent History", "0"))
    End Function

    Public Function GetConnectionName(as_reportName As String) As String
        ' A report with no stored details gets an empty connection name.
        Return CStr(Registry.GetValue(Me.GetCacheManagerRegKey + "\" + as_reportName, "Connection Name", ""))
    End Function
#Region "Cache Local"
    Private Property LocalReportDefsReport As DataStore
        Get
            ' The caller owns the returned DataStore and must dispose it. When the cache file is
            ' missing, an empty DataStore of the same report is returned, so an unknown cache
            ' means every database id counts as new.
            Dim as_cachedFileName As String = Me.GetReportDefsCacheFileName
            If File.Exists(as_cachedFileName) Then
                Dim as_reportdefs As Byte() = File.ReadAllBytes(as_cachedFileName)
                Dim ldw_reportDefs As New DataStore("d_cache_reportdefs", Setup.LibraryList, AppObject)
                ldw_reportDefs.SetFullState(Sybase.DataWindow.DataWindowFullState.FromByteArray(as_reportdefs))
                Return ldw_reportDefs
            Else
                Return New DataStore("d_cache_reportdefs", Setup.LibraryList, AppObject)
            End If
        End Get
        Set(value As DataStore)
            ' The whole file is overwritten with the given DataStore's full state. The DataStore
            ' is not disposed here.
            Dim bytes As Byte() = value.GetFullState.ToByteArray
            File.WriteAllBytes(Me.GetReportDefsCacheFileName, bytes)
        End Set
    End Property

#End Region

#Region "Grid Styles"
    Public Function SaveGridStylesSortOrder(dwName As String, context As String, originalSort As String, newSort As String) As Integer
        ' Fire-and-forget: the save runs on the thread pool and the method returns 1 at once. A
        ' failure is only logged and never reaches the caller.
        Task.Run(Sub()
                     Try
                         DwGridStyleService.SaveSortOrder(App.SharedInstance, dwName, context, originalSort, newSort)
                     Catch ex As Exception
                         AppObject.GetLogger.WriteLine(ex.ToString)
                     End Try
                 End Sub)

        Return 1
    End Function

    Public Function SaveGridStylesColumnWidths(dwName As String, context As String, widths As String) As Integer
        Task.Run(Sub()
                     Try
                         Dim requestedWidths As New Dictionary(Of String, Int32)
                         ' The expected format is "column=width" pairs separated by commas, for
                         ' example "colA=100,colB=200". Blank entries and entries without exactly
                         ' one "=" or with a non-numeric width are skipped.
                         Dim requestedWidthsArray As String() = Split(widths, ",")
                         For Each widthset As String In requestedWidthsArray.Where(Function(x) Trim(x) <> "")
                             Dim widthData As String() = Split(widthset, "=")
                             If widthData.Count = 2 AndAlso IsNumeric(widthData(1)) Then
                                 ' A column named twice makes Dictionary.Add throw. The catch
                                 ' below then abandons the whole save and only logs it.
                                 requestedWidths.Add(widthData(0), CInt(widthData(1)))
                             End If
                         Next
                         DwGridStyleService.SaveColumnWidths(App.SharedInstance, dwName, context, New Dictionary(Of String, Int32), requestedWidths)
                     Catch ex As Exception
                         AppObject.GetLogger.WriteLine(ex.ToString)
                     End Try
                 End Sub)

        ' Returns 1 before the background parse and save have run, so 1 does not confirm success.
        Return 1
    End Function

    Public Function ResetDwSortAndGetOriginalSort(dwName As String, context As String) As String
        Try
            ' Returns the original sort from the style service, or an empty string if it fails.
            Return DwGridStyleService.ResetDwSortAndGetOriginalSort(App.SharedInstance, dwName, context)
        Catch ex As Exception
            AppObject.GetLogger.WriteLine(ex.ToString)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Runs on the calling thread and shows a modal dialog owned by the configured parent form.
    ''' Exceptions are not caught here and reach the caller.
    ''' </summary>
    Public Function ChooseMoveColumns(dwName As String, dwFullState As Byte()) As Byte()
        Using ao_dwReport As New DataStore(dwName, App.SharedInstance)
            Dim dwFull As Sybase.DataWindow.DataWindowFullState = Sybase.DataWindow.DataWindowFullState.FromByteArray(dwFullState)
            ' The client's serialised state is restored into a fresh DataStore of the named
            ' report, so the dialog edits a copy.
            ao_dwReport.SetFullState(dwFull)
            Using ao_choiceDialog As New UI.DataWindow.ChooseMoveColumns
                ao_choiceDialog.SetDataWindow(ao_dwReport, dwName, "", "")
                ao_choiceDialog.ShowDialog(UI.Config.ParentForm)
            End Using
            ' The state after the dialog closes is returned whether the user confirmed or
            ' cancelled, because the dialog result is not checked.
            Return ao_dwReport.GetFullState.ToByteArray
        End Using
    End Function
#End Region

#Region "Retrieving Reads and Update"
    ''' <summary>
    ''' Carries one load request (ids, handle, connection, report, arguments and how to build the
    ''' DataStore) from the public load methods to GetNewDataStore and the worker thread.
    ''' </summary>
    Private Class ReportToRetrieve
        Inherits BaseObject
        Public Sub New(appObject As App)
            MyBase.New(appObject)
        End Sub
        ''' <summary>
        ''' Standard loads through the cache manager, FullState restores a client-supplied state,
        ''' and Syntax builds nothing.
        ''' </summary>
        Public Enum LoadType
            Standard = 1
            FullState = 2
            Syntax = 3
        End Enum
        Private _ConnectionName As String
        Public Property ConnectionName As String
            Get
                Return _ConnectionName
            End Get
            Set(ByVal Value As String)
                _ConnectionName = Value
            End Set
        End Property
        Private _Handle As IntPtr
        Public Property Handle As IntPtr
            Get
                Return _Handle
            End Get
            Set(ByVal Value As IntPtr)
                _Handle = Value
            End Set
        End Property
        Private _RequestId As UInt32
        Public Property RequestId As UInt32
            Get
                Return _RequestId
            End Get
            Set(ByVal Value As UInt32)
                _RequestId = Value
            End Set
        End Property
        Private _ReportName As Object
        Public Property ReportName As Object
            Get
                Return _ReportName
            End Get
            Set(ByVal Value As Object)
                _ReportName = Value
            End Set
        End Property
        Private _LibraryList As Object
        Public Property LibraryList As Object
            Get
                Return _LibraryList
            End Get
            Set(ByVal Value As Object)
                _LibraryList = Value
            End Set
        End Property
        Private _Args() As Object
        Public Property Args() As Object()
            Get
                Return _Args
            End Get
            Set(ByVal Value As Object())
                _Args = Value
            End Set
        End Property
        Private _PassArgsToDropDowns As Boolean
        Public Property PassArgsToDropDowns As Boolean
            Get
                Return _PassArgsToDropDowns
            End Get
            Set(ByVal Value As Boolean)
                _PassArgsToDropDowns = Value
            End Set
        End Property
        Private _WhereClause As String
        Public Property WhereClause() As String
            Get
                Return _WhereClause
            End Get
            Set(ByVal Value As String)
                _WhereClause = Value
            End Set
        End Property
        Private _FullState As Byte()
        Public Property FullState As Byte()
            Get
                Return _FullState
            End Get
            Set(value As Byte())
                _FullState = value
            End Set
        End Property
        Private _TypeOfLoad As LoadType
        Public Property TypeOfLoad As LoadType
            Get
                Return _TypeOfLoad
            End Get
            Set(value As LoadType)
                _TypeOfLoad = value
            End Set
        End Property


        ''' <summary>
        ''' Sets up a Standard load. Commas in the library list become semicolons, so "a.pbl,b.pbl"
        ''' is stored as "a.pbl;b.pbl".
        ''' </summary>
        Public Sub SetReportDetails(ai_requestId As UInt32, ai_handle As UInt32, as_connectionName As String, as_reportName As String, as_libraryList As String, as_args As Object(), ab_passArgsToDropDowns As Boolean, as_whereClause As String)
            Me.ConnectionName = as_connectionName
            Me.RequestId = ai_requestId
            Me.ReportName = as_reportName
            Me.LibraryList = Replace(as_libraryList, ",", ";")
            Me.Args = as_args
            Me.Handle = New IntPtr(ai_handle)
            Me.PassArgsToDropDowns = ab_passArgsToDropDowns
            ' Dropdown arguments are switched off when there are no arguments, so _LoadReport
            ' never retrieves children with an empty argument list.
            If as_args Is Nothing OrElse as_args.Length = 0 Then
                Me.PassArgsToDropDowns = False
            End If
            Me.WhereClause = as_whereClause
            Me.TypeOfLoad = LoadType.Standard
        End Sub

        ''' <summary>
        ''' Sets up a FullState load. PassArgsToDropDowns and WhereClause keep their defaults, so
        ''' dropdown retrieval and extra criteria are skipped for these loads.
        ''' </summary>
        Public Sub SetReportFullStateDetails(ai_requestId As UInt32, ai_handle As UInt32, as_connectionName As String, as_reportName As String, as_libraryList As String, ao_fullState As Byte(), ao_args As Object())
            Me.ConnectionName = as_connectionName
            Me.RequestId = ai_requestId
            Me.ReportName = as_reportName
            Me.LibraryList = Replace(as_libraryList, ",", ";")
            Me.Args = ao_args
            Me.Handle = New IntPtr(ai_handle)
            Me.FullState = ao_fullState

            Me.TypeOfLoad = LoadType.FullState
        End Sub

        ''' <summary>
        ''' The DataStore returned belongs to the caller to dispose. A Syntax load returns Nothing.
        ''' </summary>
        Public Function GetNewDataStore() As DataStore
            Dim ao_ds As DataStore = Nothing
            Select Case TypeOfLoad
                Case LoadType.FullState
                    ' The named report is created on the request's connection, and the client's
                    ' full state then replaces its contents.
                    ao_ds = New DataStore(CStr(Me.ReportName), CStr(Me.LibraryList), AppObject, Me.ConnectionName)
                    Dim ao_fullState As Sybase.DataWindow.DataWindowFullState = Sybase.DataWindow.DataWindowFullState.FromByteArray(Me.FullState)
                    ao_ds.SetFullState(ao_fullState)
                Case LoadType.Standard
                    Dim ao_params As New WeldaVan.Configuration.CacheManager.LoadCachedReportParameters With {
                     .ConnectionName = Me.ConnectionName,
                     .ReportName = CStr(ReportName),
                     .LibraryList = CStr(LibraryList)
                }
                    ' The SuppressExtendedTransForUser flag is removed and the current user's
                    ' settings section is added as a dependency. The cached copy is then tied to
                    ' that user's settings.
                    ao_params.RemoveFlag(WeldaVan.Configuration.CacheManager.LoadCachedReportFlags.SuppressExtendedTransForUser)
                    ao_params.DependantSections = New String() {"usersettings\" + AppObject.GetUserID()}
                    _appObject.GetLogger.WriteLine("ReportToRetrive: " + ao_params.ToString, LOG_SECTION)
                    ao_ds = Me.GetCacheManager.LoadCachedReport(ao_params)
                    ' When the cached DataStore reports processing type "5", it is disposed and
                    ' replaced by a fresh DataStore of the same report and library list, so the
                    ' cached copy is not used.
                    If ao_ds.Describe("DataWindow.Processing") = "5" Then
                        Dim ao_ds2 As New DataStore(CStr(Me.ReportName), CStr(Me.LibraryList), AppObject)
                        ao_ds.Dispose()
                        ao_ds = ao_ds2
                    End If

                    ' Extra select criteria are added only when the where clause is non-blank.
                    ' Only this Standard path uses the clause.
                    If Trim(Me.WhereClause) <> "" Then
                        ao_ds.AddSelectCriteria(Me.WhereClause)
                    End If
                Case LoadType.Syntax
                Case Else
                    ' Reached when TypeOfLoad still holds its default 0 because neither setup
                    ' method ran.
                    Throw New InvalidOperationException("The ReportToRetrieve object has not been initialised correctly")
            End Select
            Return ao_ds
        End Function

        Protected Overloads Overrides Function GetNewInternalObject() As Object
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Bundles the SQL and connection name into one object so both pass through a single
    ''' thread-start argument.
    ''' </summary>
    Private Class SqlRequest
        Public Sql As String
        Public ConnectionName As String

        Public Sub New(sql As String, connectionName As String)
            Me.Sql = sql
            Me.ConnectionName = connectionName
        End Sub
    End Class

    ''' <summary>
    ''' Asynchronous load of a client-supplied state. Returns the request id at once, or 0 if no id
    ''' could be opened or setup failed; the worker thread later posts the outcome to the handle.
    ''' </summary>
    Public Function LoadReportWithFullState(as_connectionName As String, as_reportName As String, ai_handle As UInt32, as_libraryList As String, fullState As Byte(), args() As Object) As UInt32
        Try
            Dim ai_requestId As UInt32 = Me.OpenRequest()
            If ai_requestId = 0 Then Return 0
            _appObject.GetLogger.WriteLine("Loading report in a separate thread: " + CStr(as_reportName), LOG_SECTION)
            Dim ao_reportToRetrieve As New ReportToRetrieve(_appObject)
            ao_reportToRetrieve.SetReportFullStateDetails(ai_requestId, ai_handle, as_connectionName, as_reportName, as_libraryList, fullState, args)
            ' The thread is a foreground thread, so the process stays alive until the load
            ' finishes.
            Dim ao_reportLoadThread As New Thread(AddressOf Me._LoadReport) With {
                .Name = "Load Report " + CStr(as_reportName)
            }
            ao_reportLoadThread.Start(ao_reportToRetrieve)
            Return ai_requestId
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Synchronous variant. The result or error is stored before this returns, so the caller can
    ''' call GetError and GetData at once. Arguments are passed as given, without the DBNull
    ''' conversion done on the worker thread.
    ''' </summary>
    Public Function LoadReportInProcess(as_connectionName As String, as_reportName As String, ai_handle As UInt32, as_libraryList As String, as_args() As Object, ab_passArgsToDropDowns As Boolean, as_whereClause As String) As UInt32
        Try
            _appObject.GetLogger.WriteLine("Loading report in process: " + CStr(as_reportName), LOG_SECTION)
            Dim ai_requestId As UInt32 = Me.OpenRequest()
            If ai_requestId = 0 Then Return 0
            Dim ao_reportToRetrieve As New ReportToRetrieve(_appObject)
            ao_reportToRetrieve.SetReportDetails(ai_requestId, ai_handle, as_connectionName, as_reportName, as_libraryList, as_args, ab_passArgsToDropDowns, as_whereClause)
            Dim li_ctx As Integer
            Using ao_datastore As DataStore = ao_reportToRetrieve.GetNewDataStore
                _appObject.GetLogger.WriteLine("Before Retrieve: " + CStr(as_reportName), LOG_SECTION)
                li_ctx = ao_datastore.Retrieve(as_args)
                _appObject.GetLogger.WriteLine("After Retrieve: " + CStr(as_reportName) + ", rows: " + CStr(li_ctx), LOG_SECTION)
                If li_ctx < 0 Then
                    ' On failure, a message with lParam 2 is posted after the error is recorded.
                    ' On success no message is posted here, because the return value already
                    ' signals completion.
                    Me.AddError(ai_requestId, "Report failed to retrieve: " + CStr(li_ctx))
                    PostMessage(CType(ai_handle, IntPtr), 1025, ai_requestId, New IntPtr(2))
                Else
                    Me.AddRequestResult(ai_requestId, ao_datastore.GetFullState.ToByteArray)
                End If
                Return ai_requestId
            End Using
        Catch ex As Exception
            _appObject.GetLogger.WriteLine(ExceptionManager.ProcessException(ex).ToString, LOG_SECTION)
            ExceptionManager.HandleError(ex)
            Return 0
        End Try
    End Function

    Public Function Cheese(as_connectionName As String, as_reportName As String, ai_handle As UInt32, as_libraryList As String, as_args() As Object, ab_passArgsToDropDowns As Boolean, as_whereClause As String) As UInt32
        Return 1
    End Function

    ''' <summary>
    ''' Unpacks the parameters object and starts the same threaded Standard load as
    ''' LoadReportWithParameters.
    ''' </summary>
    Public Function LoadReport(parameters As LoadReportParameters) As UInt32
        Return Me.LoadReportWithParameters(parameters.ConnectionName, parameters.ReportName, parameters.HandleNumber, parameters.LibraryList, parameters.Args, parameters.PassArgsToDropDowns, parameters.WhereClause)
    End Function

    ''' <summary>
    ''' Asynchronous Standard load. Returns the request id, or 0, before any retrieval happens. The
    ''' result arrives later through the posted message and GetData.
    ''' </summary>
    Public Function LoadReportWithParameters(as_connectionName As String, as_reportName As String, ai_handle As UInt32, as_libraryList As String, as_args() As Object, ab_passArgsToDropDowns As Boolean, as_whereClause As String) As UInt32
        Try
            Dim ai_requestId As UInt32 = Me.OpenRequest()
            If ai_requestId = 0 Then Return 0
            _appObject.GetLogger.WriteLine("Loading report in a separate thread: " + CStr(as_reportName) + "with connection: " + as_connectionName, LOG_SECTION)
            Dim ao_reportToRetrieve As New ReportToRetrieve(_appObject)
            ao_reportToRetrieve.SetReportDetails(ai_requestId, ai_handle, as_connectionName, as_reportName, as_libraryList, as_args, ab_passArgsToDropDowns, as_whereClause)
            Dim ao_reportLoadThread As New Thread(AddressOf Me._LoadReport) With {
                .Name = "Load Report " + CStr(as_reportName)
            }
            ao_reportLoadThread.Start(ao_reportToRetrieve)
            Return ai_requestId
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Worker body for both threaded loads. It always ends by storing a result and posting lParam
    ''' 1, or by storing an error and posting lParam 2. The returned count is not used by the
    ''' thread.
    ''' </summary>
    Private Function _LoadReport(ao_reportToRetrieve As ReportToRetrieve)
        Dim ctx As Integer
        Try

            _appObject.GetLogger.WriteLine("Thread started to load report: " & ao_reportToRetrieve.ReportName, "crm_dwmanager")
            'convert nulls to nothings
            For li_arg As Int32 = 0 To If(ao_reportToRetrieve.Args Is Nothing, -1, UBound(ao_reportToRetrieve.Args))
                If IsDBNull(ao_reportToRetrieve.Args(li_arg)) Then
                    ao_reportToRetrieve.Args(li_arg) = Nothing
                End If
            Next
            Dim ao_ds As DataStore = ao_reportToRetrieve.GetNewDataStore()
            Dim ao_dwChild As Sybase.DataWindow.DataWindowChild
            Using ao_ds
                Dim ao_ddddwlist As List(Of KeyValuePair(Of String, Sybase.DataWindow.DataWindowChild))
                ' Dropdown children that would retrieve automatically are switched to manual and
                ' remembered. The main retrieve then does not fetch them, and they are retrieved
                ' below with the report's arguments.
                If ao_reportToRetrieve.PassArgsToDropDowns Then
                    Dim ao_dddw As DWColumnDDDW
                    ao_ddddwlist = New List(Of KeyValuePair(Of String, Sybase.DataWindow.DataWindowChild))
                    For Each ao_dddwchild As KeyValuePair(Of String, BaseDataWindowChild) In ao_ds.GetControlObjects(ControlType.dwColumnDDDW).ToList
                        If TypeOf (ao_dddwchild.Value) Is DWColumnDDDW Then
                            ao_dddw = CType(ao_dddwchild.Value, DWColumnDDDW)
                            If CBool(ao_dddw.AutoRetrieve) Then
                                ao_dddw.AutoRetrieve = False
                                ao_dwChild = ao_ds.GetChild _
                                (ao_dddw.Name)
                                ao_ddddwlist.Add(New KeyValuePair(Of String, Sybase.DataWindow.DataWindowChild)(ao_dddw.Name, ao_dwChild))
                            End If 'Auto Retrieve true
                        End If
                    Next
                End If
                ' The DataStore is given a response that posts lParam 3 with the same request id
                ' to the caller's window. The meaning of that code is left to the receiving
                ' window.
                Dim winMsg As New WinMessageResponse(ao_reportToRetrieve.Handle, 1025, ao_reportToRetrieve.RequestId, New IntPtr(3))
                ao_ds.SetWinMessageResponse(winMsg)

                _appObject.GetLogger.WriteLine("Before Retrieve: " & ao_reportToRetrieve.ReportName, "crm_dwmanager")
                ctx = ao_ds.Retrieve(ao_reportToRetrieve.Args)
                _appObject.GetLogger.WriteLine("After Retrieve: " & ao_reportToRetrieve.ReportName & ", rows: " & ctx, "crm_dwmanager")
                ' A negative row count from the main retrieve is a failure. The error is stored
                ' before the message is posted, so the client finds it when it reacts.
                If ctx < 0 Then
                    Me.AddError(ao_reportToRetrieve.RequestId, "Report failed to retrieve: " + CStr(ctx))
                    PostMessage(ao_reportToRetrieve.Handle, 1025, ao_reportToRetrieve.RequestId, New IntPtr(2))
                Else
#Region "Retrieve dropdowns on a new connection"
                    If ao_reportToRetrieve.PassArgsToDropDowns Then
                        Dim ao_tx As Transaction = Nothing
                        For Each ao_keyvaluepair As KeyValuePair(Of String, Sybase.DataWindow.DataWindowChild) In ao_ddddwlist
                            ' Each child gets up to 5 attempts. A database error marks the
                            ' transaction to be destroyed after use, so the next attempt takes a
                            ' different one; the fifth failure goes up to the outer catch.
                            For li_count As Integer = 1 To 5
                                Try
                                    Dim ao_dddw As DWColumnDDDW
                                    ao_dddw = ao_ds.GetControlObject(Of DWColumnDDDW)(ao_keyvaluepair.Key)
                                    ' The RetArgColumn tag on the dropdown names a column whose
                                    ' value in row 1 of the main result is the child's only
                                    ' argument. Without that tag, the child gets the report's full
                                    ' argument list.
                                    Dim retargcolumn As String = TooltipTagService.GetTagValue(TooltipTagService.GetTagsForDataWindow(ao_ds, ao_dddw), "RetArgColumn")
                                    ao_dwChild = ao_keyvaluepair.Value
                                    ao_tx = _appObject.GetConnectionFactory().GetConnectionManager(ao_reportToRetrieve.ConnectionName).GetAvailableTransactionAndSetInUse
                                    ao_dwChild.SetTransaction(ao_tx)
                                    If Trim(retargcolumn) <> "" Then
                                        Dim val As String = ao_ds.GetItem(1, retargcolumn)
                                        ctx = ao_dwChild.Retrieve(val)
                                    Else
                                        ctx = ao_dwChild.Retrieve(ao_reportToRetrieve.Args)
                                    End If
                                    Exit For
                                Catch ex As Sybase.DataWindow.DbErrorException
                                    ao_tx.DestroyAfterUse = True
                                    If li_count = 5 Then Throw
                                Finally
                                    ' The transaction is released after every attempt, whether it
                                    ' succeeded or failed, so it goes back to its connection
                                    ' manager's pool.
                                    If ao_tx IsNot Nothing Then ao_tx.InUse = False
                                End Try
                            Next
                        Next
                    End If
#End Region
                    ' The full state is stored before the success message is posted, so GetData
                    ' finds it as soon as the window handles the message.
                    Me.AddRequestResult(ao_reportToRetrieve.RequestId, ao_ds.GetFullState.ToByteArray)

                    PostMessage(ao_reportToRetrieve.Handle, 1025, ao_reportToRetrieve.RequestId, New IntPtr(1))

                End If
            End Using
        Catch ex As Exception
            ' The inner Try keeps a failure in logging, recording or posting from escaping the
            ' worker thread.
            Try
                _appObject.GetLogger.WriteLine(ExceptionManager.ProcessException(ex).ToString, LOG_SECTION)
                Me.AddError(ao_reportToRetrieve.RequestId, ExceptionManager.ProcessException(ex).ToString)
                PostMessage(ao_reportToRetrieve.Handle, 1025, ao_reportToRetrieve.RequestId, New IntPtr(2))
            Catch ex2 As Exception
                ExceptionManager.HandleError(ex2)
            End Try
        End Try
        Return ctx
    End Function

#Region "Request Tracking"
    ''' <summary>
    ''' Holds the ids that are open. OpenRequest adds to it and CloseRequest removes from it, both
    ''' under a lock on this set.
    ''' </summary>
    Private Property Requests As HashSet(Of UInt32) = New HashSet(Of UInt32)
    Private _lastRequestId As Int64

    Private Function OpenRequest() As UInt32
        ' Ids come from an atomic 64-bit counter, converted to UInt32, and run 1, 2, 3 and so on
        ' per instance.
        Dim ai_requestId As UInt32 = Interlocked.Increment(_lastRequestId)
        SyncLock Requests
            ' An id that is already open is refused. The method then returns 0, which every load
            ' caller treats as failure.
            If Not Requests.Contains(ai_requestId) OrElse ai_requestId < 1 Then
                Me.Requests.Add(ai_requestId)
                _appObject.GetLogger.WriteLine("Open Request: " + CStr(ai_requestId), LOG_SECTION)
                Return ai_requestId
            End If
        End SyncLock
        _appObject.GetLogger.WriteLine("Failed to get a new request ID", LOG_SECTION)
        Return 0
    End Function

    ''' <summary>
    ''' Clears every trace of a request: open id, error text and any unread result. After this,
    ''' GetError returns "" and GetData returns Nothing for that id.
    ''' </summary>
    Private Sub CloseRequest(requestId As UInt32)
        _appObject.GetLogger.WriteLine("Close Request: " + CStr(requestId), LOG_SECTION)
        SyncLock Requests
            If Me.Requests.Contains(requestId) Then
                Me.Requests.Remove(requestId)
            End If
        End SyncLock
        Dim removedError As String = Nothing
        _errors.TryRemove(requestId, removedError)
        Dim byteArr As Byte() = Nothing
        Me._requestResults.TryRemove(requestId, byteArr)
    End Sub

#End Region

    Private _requestResults As New ConcurrentDictionary(Of UInt32, Byte())

    ''' <summary>
    ''' Reading the data closes the request, so a second call returns Nothing. GetError must be
    ''' called first, because closing also drops the stored error.
    ''' </summary>
    Public Function GetData(requestId As UInt32) As Byte()
        _appObject.GetLogger.WriteLine("GetData for request: " + CStr(requestId), LOG_SECTION)
        Dim ao_dataArray As Byte() = Me.GetBytes(requestId)
        Me.CloseRequest(requestId)
        Return ao_dataArray
    End Function

    Private Sub AddRequestResult(requestId As UInt32, bypes As Byte())
        ' TryAdd keeps the first result stored for an id. A later add for the same id is silently
        ' ignored.
        Me._requestResults.TryAdd(requestId, bypes)
    End Sub

    Private Function GetBytes(requestId As UInt32) As Byte()
        Dim bytes As Byte() = Nothing
        Me._requestResults.TryRemove(requestId, bytes)
        Return bytes
    End Function

    Private _errors As New ConcurrentDictionary(Of UInt32, String)

    Private Sub AddError(requestId As UInt32, errorText As String)
        ' A later error for the same id replaces the earlier text.
        _errors.AddOrUpdate(requestId, errorText, Function(key As UInt32, value As String) errorText)
    End Sub

    ''' <summary>
    ''' Reading does not remove the error. An id with no error, or one already closed, returns an
    ''' empty string.
    ''' </summary>
    Public Function GetError(requestId As UInt32) As String
        Dim errorText As String = ""
        _errors.TryGetValue(requestId, errorText)
        _appObject.GetLogger.WriteLine("Get Error for request: " + CStr(requestId) + vbNewLine + errorText, LOG_SECTION)
        If errorText Is Nothing Then
            Return ""
        Else
            Return errorText
        End If
    End Function

    ''' <summary>
    ''' Synchronous save. A result is always stored under the new id: the updated full state on
    ''' success, or the unchanged input bytes on failure, with the error text recorded.
    ''' </summary>
    Public Function PerformSave(as_connectionName As String, as_reportName As String, as_syntax As String, ao_dwFullState As Byte(), ab_acceptText As Boolean, ab_resetFlags As Boolean) As UInt32
        Dim ai_requestId As UInt32 = Me.OpenRequest()
        Dim data As Byte() = ao_dwFullState
        Try
            Using ao_dsToUpdate As New DataStore(AppObject)
                ao_dsToUpdate.SetConnectionManager(_appObject.GetConnectionFactory.GetConnectionManager(as_connectionName))
                ' The DataStore is built from the client's syntax on the named connection before
                ' the client's state is applied, so the update runs against that connection.
                ao_dsToUpdate.Create(as_syntax)
                ao_dsToUpdate.SetFullState(Sybase.DataWindow.DataWindowFullState.FromByteArray(data))
                ' How accept-text and flag reset behave on save is decided by the two client
                ' flags.
                ao_dsToUpdate.UpdateData(ab_acceptText, ab_resetFlags)
                data = ao_dsToUpdate.GetFullState.ToByteArray
            End Using
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
            Me.AddError(ai_requestId, ExceptionManager.ProcessException(ex).ToString)
        End Try
        Me.AddRequestResult(ai_requestId, data)
        Return ai_requestId
    End Function
#End Region

    Public Function ExecuteNonQuery(sql As String, connectionName As String) As Integer
        Try
            ' Returns the value from the connection manager, or -1 when anything fails.
            Return AppObject.GetConnectionFactory.GetConnectionManager(connectionName).ExecuteNonQuery(sql)
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
        Return -1
    End Function

    Public Sub ExecuteNonQueryAsync(sql As String, connectionName As String)
        ' Background thread, so it does not keep the process alive. Its result is discarded and
        ' failures are only handled there.
        Dim ao_thread As New Thread(AddressOf _executeNonQueryAsync) With {.IsBackground = True, .Name = "ExecuteNonQueryAsync"}
        ao_thread.Start(New SqlRequest(sql, connectionName))
    End Sub

    Private Sub _executeNonQueryAsync(request As SqlRequest)
        Try
            Me.ExecuteNonQuery(request.Sql, request.ConnectionName)
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub
#Region "Blob"
    Public Function GetBlobData(sql As String, connectionName As String) As Byte()
        Try
            ' Expects the first column of the first row to be a byte array. A database null gives
            ' an empty array; a failure, including a result of another type, gives Nothing.
            Dim ao_object As Object = AppObject.GetConnectionFactory.GetConnectionManager(connectionName).ExecuteScalar(sql)
            If TypeOf (ao_object) Is DBNull Then
                Return New Byte() {}
            Else
                Return CType(ao_object, Byte())
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
        Return Nothing
    End Function

    Private Function GetConnectionAndTranslateSql(connectionName As String, ByRef sql As String) As IDbConnection
        Dim connectionManager As ConnectionManager = _appObject.GetConnectionFactory.GetConnectionManager(connectionName)
        If connectionManager Is Nothing Then
            ' Fails early with the connection name in the message when no manager exists for that
            ' name.
            Throw New ArgumentException("The connection manager could not be loaded for '" + connectionName + "'")
        End If
        Return connectionManager.GetConnectionAndTranslateSql(sql)
    End Function

    Public Function SetBlobData(sql As String, connectionName As String, parameterName As String, ByVal blobData() As Byte) As Integer
        Try
            ' The blob is passed as the single positional parameter value of the statement.
            Return AppObject.GetConnectionFactory.GetConnectionManager(connectionName).ExecuteNonQuery(sql, New Object() {blobData})
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
        Return -1
    End Function


#End Region

    Public Function GetDataBySql(sql As String, connectionName As String) As String()
        Dim values As New List(Of Object)
        ' The array is empty because it is built from a new list. The values are read per column
        ' below, not through this array.
        Dim v() As Object = values.ToArray
        Dim resultList As New List(Of String)
        Dim currentString As Object
        Dim connection As IDbConnection = Nothing
        Try
            connection = Me.GetConnectionAndTranslateSql(connectionName, sql)

            Using command As IDbCommand = connection.CreateCommand
                command.CommandText = sql
                Using reader As IDataReader = command.ExecuteReader()
                    ' Only the first row is read. No rows, or an error, gives an empty array.
                    If reader.Read() Then

                        reader.GetValues(v)
                        For index As Int32 = 0 To reader.FieldCount - 1
                            currentString = reader.GetValue(index)
                            ' Each column becomes its text form. Nothing becomes "", and database
                            ' nulls also give "" through DBNull.ToString.
                            If currentString IsNot Nothing Then
                                resultList.Add(currentString.ToString)
                            Else
                                resultList.Add("")
                            End If
                        Next
                    End If
                End Using
            End Using
        Catch ex As Exception
            AppObject.GetLogger.WriteLine("SQL: " + sql)
            AppObject.GetLogger.WriteLine("Connection Name: " + connectionName)
            ExceptionManager.HandleError(ex)
        Finally
            ' The connection is handed back to its manager even after a failure.
            AppObject.GetConnectionFactory().GetConnectionManager(connectionName).ReleaseConnection(connection)
        End Try
        Return resultList.ToArray

    End Function

#Region "Get or Set data"
    Public Function RetrieveAndGetFullState(as_connectionName As String, as_syntax As String, ao_args() As String) As Byte()
        Try
            Using ao_dsToRetrieve As New DataStore(AppObject)
                ' Without a connection name, the DataStore keeps whatever connection it starts
                ' with.
                If Not String.IsNullOrEmpty(as_connectionName) Then ao_dsToRetrieve.SetConnectionManager(_appObject.GetConnectionFactory.GetConnectionManager(as_connectionName))
                ao_dsToRetrieve.Create(as_syntax)
                ' The string arguments are passed as an array. The retrieved state is returned
                ' serialised, or Nothing on any failure.
                ao_dsToRetrieve.RetrieveArgsByArray(ao_args)
                Return ao_dsToRetrieve.GetFullState.ToByteArray
            End Using
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
        Return Nothing
    End Function

#End Region

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function
End Class
