' CacheManager exposes cached lookup data to COM callers by wrapping the shared configuration
' cache manager returned by GetCacheManager. The reports menu, system image and system object
' datastores are loaded on first use and kept in fields. Each has its own lock object, so loading
' and filtering one store never blocks the others. The image and object lookups filter the kept
' store in place and return one column of the first matching row. Lookup errors go to the UI
' exception manager and yield an empty string. User roles and notepad text are fetched fresh on
' every call. Initialise must run before GetDwManager returns a manager.
Imports BrileTro.Setup
Imports BrileTro.HelperErrorHandler
''' <summary>
'''Cache Manager
''' </summary>
<Microsoft.VisualBasic.ComClass("045dace4-5972-49b4-8956-0acda3012138", "2b40041c-3897-491b-a30b-6ea928e8aa2d", "d1c6fc2e-5bcb-43c4-9679-07f19b39fa57")> <CLSCompliant(False)> Public Class CacheManager
    Inherits WeldaVan.BaseObject

    ''' <summary>
    ''' These three identifiers repeat the values in the ComClass attribute and must stay identical
    ''' to them, since together they fix the COM identity of the class.
    ''' </summary>
    Public Const ClassId As String = "045dace4-5972-49b4-8956-0acda3012138"
    Public Const InterfaceId As String = "2b40041c-3897-491b-a30b-6ea928e8aa2d"
    Public Const EventsId As String = "d1c6fc2e-5bcb-43c4-9679-07f19b39fa57"

#Region "Property Variables"
    ''' <summary>
    ''' Log section name passed with each logger line written by this class.
    ''' </summary>
    Private Const LOG_SECTION As String = "crm_cachemanager"

    Private _dwManager As DataWindowManager
    Private _detailTabIsValidCache As Dictionary(Of String, String)
    ''' <summary>
    ''' Built when the instance is created, from the application object; it supplies the library
    ''' list used to load the reports menu.
    ''' </summary>
    Private _installation As WeldaVan.Configuration.Installation = New WeldaVan.Configuration.Installation(Me.AppObject)
    ''' <summary>
    ''' There is one lock per cached store, so callers of different lookups do not wait on each
    ''' other.
    ''' </summary>
    Private _syncLockCacheReport As Object = New Object
    Private _syncLockSystemImage As Object = New Object
    Private _syncLockSystemObjects As Object = New Object
    Private _reportsMenuReport As WeldaVan.DataWindow.DataStore
    Private _systemImage As WeldaVan.DataWindow.DataStore
    ''' <summary>
    ''' Cache section list passed to LoadCachedReport when the system image store is first loaded.
    ''' </summary>
    Private CACHE_SECTIONS_GETSYSTEMIMAGE() As String = {"datavalues\system_image"}
    Private _systemObjects As WeldaVan.DataWindow.DataStore
    Private CACHE_SECTIONS_GETSYSTEMOBJECT() As String = {"datavalues\system_object"}

#End Region

    Public Sub New()
        MyBase.New(WeldaVan.App.SharedInstance)
    End Sub

    ''' <summary>
    ''' Registers this instance through SetSharedCacheManager and always returns 1.
    ''' </summary>
    Public Function MakeShared() As Integer
        ' CLASS: CacheManager
        ' FUNCTION: MakeShared
        '
        ' DESCRIPTION:
        ' Use this class instance as the shared Cache Manager 
        '

        SetSharedCacheManager(Me)

        ' There is no failure path, so the result is a constant success code.
        Return 1

    End Function

    ''' <summary>
    ''' Returns 1 on success; otherwise it returns whatever HandleError yields for the exception.
    ''' </summary>
    Public Function Initialise() As Integer
        ' CLASS: CacheManager
        ' FUNCTION: Initialise
        '

        Try
            ' Create and initialise DataWindowManager
            _appObject.GetLogger().WriteLine("Creating DataWindow Manager", LOG_SECTION)
            _dwManager = New DataWindowManager()
            ' The DataWindowManager receives this instance so it can reach the cache through it.
            _dwManager.Initialise(Me)

            Return 1
        Catch ex As Exception
            Return HandleError(ex)
        End Try
    End Function

    ReadOnly Property StopRequested() As Boolean
        ' CLASS: CacheManager
        ' PROPERTY: StopRequested
        '

        Get
            ' Delegates to the shared configuration cache manager rather than keeping a flag of
            ' its own.
            Return GetCacheManager().StopRequested
        End Get
    End Property

    Public Function GetXmlApiCacheManager() As WeldaVan.Configuration.CacheManager
        Return GetCacheManager()
    End Function

    Public Function GetDwManager() As DataWindowManager

        Return _dwManager

    End Function

    Public Sub Unload()

        ' Unload is only an alias for Dispose.
        Dispose()

    End Sub

    ''' <summary>
    ''' With ab_forceRefresh the store is reloaded in force-refresh mode even when already loaded.
    ''' Otherwise it loads once, allowing refresh, and later calls reuse the kept store.
    ''' </summary>
    Public Function GetReportsMenuReport(Optional ByVal ab_forceRefresh As Boolean = False) As WeldaVan.DataWindow.DataStore
        SyncLock _syncLockCacheReport

            If ab_forceRefresh Then
                _reportsMenuReport = GetCacheManager().LoadCachedReport( _
                    "d_list_system_reportsmenu_all", _
                    _installation.GetCrmLibraryList(), _
                    WeldaVan.Configuration.CacheManager.LoadCachedMode.LoadedFromCombinationForceRefresh,
                    New List(Of String),
                    Nothing
            )
            ElseIf _reportsMenuReport Is Nothing Then
                _reportsMenuReport = GetCacheManager().LoadCachedReport( _
                    "d_list_system_reportsmenu_all", _
                    _installation.GetCrmLibraryList(), _
                    WeldaVan.Configuration.CacheManager.LoadCachedMode.LoadedFromCombinationAllowRefresh,
                    New List(Of String),
                    Nothing
            )
            End If
        End SyncLock

        Return _reportsMenuReport
    End Function

    ''' <summary>
    ''' Uses the non-forced load, casts the store to the Sybase DataStore type and serialises its
    ''' full state into a byte array.
    ''' </summary>
    Public Function GetReportsMenu() As Byte()
        ' CLASS: CacheManager
        ' FUNCTION: GetReportsMenu
        'Get System Reports Menu

        Return CType(GetReportsMenuReport(), Sybase.DataWindow.DataStore).GetFullState.ToByteArray()
    End Function

    Public Function GetSystemImage(ByVal field As String,
                                   ByVal imageIndex As Integer) As String
        ' CLASS: CacheManager
        ' FUNCTION: GetSystemImage
        'Get System Image

        Try
            SyncLock _syncLockSystemImage
            If _systemImage Is Nothing Then
                _systemImage = GetCacheManager().LoadCachedReport("d_cache_systemimage",
                                                                       "",
                                                                       WeldaVan.Configuration.CacheManager.LoadCachedMode.LoadedFromCombinationAllowRefresh,
                                                                       CACHE_SECTIONS_GETSYSTEMIMAGE,
                                                                       Nothing
                                                                       )
            End If

            ' The old filter is cleared and applied first, so rows hidden by a previous call come
            ' back before the new filter runs.
            Call _systemImage.SetFilter("")
            Call _systemImage.Filter()
            ' For example, imageIndex 7 gives the expression "imageindex = 7".
            Call _systemImage.SetFilter("imageindex = " & imageIndex)
            Call _systemImage.Filter()

            ' DataWindow rows are 1-based, so row 1 is the first match. With no match, control
            ' leaves the lock and the function returns "".
            If _systemImage.RowCount > 0 Then
                Return _systemImage.GetItem(1, field)
            End If
            End SyncLock
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)

        End Try
        Return ""
    End Function

    Public Function GetSystemObject(ByVal field As String,
                              ByVal objectType As String) As String
        ' CLASS: CacheManager
        ' FUNCTION: GetSystemObject
        'Get System Object

        Try
            SyncLock _syncLockSystemObjects
            If _systemObjects Is Nothing Then
                _systemObjects = GetCacheManager().LoadCachedReport("d_cache_systemobject",
                                                                       "",
                                                                       WeldaVan.Configuration.CacheManager.LoadCachedMode.LoadedFromCombinationAllowRefresh,
                                                                       CACHE_SECTIONS_GETSYSTEMOBJECT,
                                                                       Nothing
                                                                       )
            End If

            ' As with images, the previous filter is cleared before the new one is applied to the
            ' shared store.
            Call _systemObjects.SetFilter("")
            Call _systemObjects.Filter()
            ' Both sides are lowercased for a case-insensitive match; for example, "Contact" gives
            ' "lower(objecttype) = 'contact'".
            Call _systemObjects.SetFilter("lower(objecttype) = '" & LCase(objectType) & "'")
            Call _systemObjects.Filter()

            If _systemObjects.RowCount > 0 Then
                Return _systemObjects.GetItem(1, field)
            End If
            End SyncLock
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)

        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Loads the roles for the current user ID on every call, and the Using block disposes the
    ''' store after reading, so nothing is kept.
    ''' </summary>
    Public Function GetUserRoles() As String()
        ' CLASS: CacheManager
        ' FUNCTION: GetUserRoles
        '
        ' DESCRIPTION:
        ' Get User Roles
        '

        Dim ls_userRole As List(Of String) = New List(Of String)

        ' GET CACHED REPORT: d_system_user_roles
        '        10:31:09 AM 7/21/2005
        Using ds_user As WeldaVan.DataWindow.DataStore = GetCacheManager().LoadCachedReport("d_system_user_roles",
                                                      "",
                                                       WeldaVan.Configuration.CacheManager.LoadCachedMode.LoadedFromCombinationAllowRefresh,
                                                       "datavalues\user",
                                                       New Object() {AppObject.GetUserID()}
        )


            ' The row index runs from 1 to RowCount inclusive; an empty result gives an empty
            ' array.
            For ll_temp As Integer = 1 To ds_user.RowCount

                ' Role names are collected in the row order of the store.
                ls_userRole.Add(ds_user.GetItem(ll_temp, "role_name"))
            Next

        End Using

        Return ls_userRole.ToArray()

    End Function

    Public Function GetNotepad(ByVal objecttype As String,
                               ByVal objectid As String) As String
        Try
            ' A notepad list is created and disposed for each call, so no notepad data is cached
            ' here.
            Using notePad As New WeldaVan.XmlApi.NotepadList(Me.AppObject)
                Return notePad.GetFormattedNotepad(objecttype, objectid)
            End Using
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            ' Any failure is reported and turned into an empty string, as in the other lookups.
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Supplies no internal object to the base class.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function
End Class
