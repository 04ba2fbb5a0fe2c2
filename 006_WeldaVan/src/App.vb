Imports System.Net
Imports Microsoft.Win32
Imports WeldaVan.Database
Imports WeldaVan.Configuration
Imports WeldaVan.ErrorHandler
Imports WeldaVan.STS
Imports WeldaVan.IdentityServer.Authentication
Imports System.ServiceModel
Imports System.IO
Imports System.Collections.Concurrent
Imports System.Runtime.InteropServices

''' <summary>
''' Entry point for the WeldaVan API.
''' </summary>
<ComClass(App.ClassId, App.InterfaceId, App.EventsId)>
<LogSection()>
Public Class App : Implements IDisposable
    ''' <summary>
    ''' Identifier used for COM creation of the object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const ClassId As String = "bcdf9c3b-a9a6-4E6a-ab0a-82E536284709"

    Public Const InterfaceId As String = "d0490871-055F-4835-8F88-48F917284048"

    ''' <summary>
    ''' Identifier used for COM events raised by the object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const EventsId As String = "40171d7a-bd1d-42F4-ab85-b39433b3e7b3"

    ''' <summary>
    ''' Event raised if the connection to the backend database is lost.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event Disconnected As EventHandler(Of DisconnectedEventArgs)

    ''' <summary>
    ''' Event raised if the connection to the backend database is lost and there is no retry.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ConnectionToDatabaseLost As EventHandler(Of DisconnectedEventArgs)

    Private _instanceLock As New Object
    Private _instanceLogger As FileLogger
    Private _instanceLoggerLock As New Object
    Private _instanceVersionSetup As VersionSetup
    Private _instanceInternalApp As Object
    Private _instanceCredentials As AppCredentials
    Private _instanceConnectionFactory As ConnectionFactory
    Private _instancePsSystemObject As PsSystem
    Private _instanceShareMode As Boolean
    Private _instanceHasBeenConnected As Boolean
    Private _instanceCacheManager As CacheManager
    Private _instanceCurrentUser As XmlApi.User
    Private _instanceInstallation As Installation
    Private _instanceOdataToken As String
    Private _instanceODataHelper As ODataHelper
    Private _instanceID As String = ""

    Private Shared _sharedInstance As App
    Private Shared Property _insiderFeaturesLock As New Object
    Private Shared Property InsiderFeatures As Dictionary(Of String, String)
    Friend Shared Property LastInsiderRefreshTime As Date = Date.MinValue

    ''' <summary>
    ''' Keyed by the InstanceID of per-instance App objects, and entries are removed in Dispose.
    ''' It holds weak references, so it does not keep an App alive.
    ''' </summary>
    Friend Shared Property AppObjectInstances As New ConcurrentDictionary(Of String, WeakReference(Of App))

    Private Shared ReadOnly LOG_SECTION As String = FileLogger.GetLogSectionClass
    Private Shared _sharedVersionSetup As VersionSetup
    Private Shared _sharedInternalApp As Object
    Private Shared _sharedCredentials As AppCredentials
    Private Shared _sharedConnectionFactory As ConnectionFactory
    Private Shared _sharedPsSystem As PsSystem
    Private Shared ReadOnly _sharedLock As New Object
    Private Shared _sharedCount As Integer
    Private Shared _sharedLogger As FileLogger
    Private Shared _sharedLoggerLock As New Object
    Private Shared _sharedHasBeenConnected As Boolean
    Private Shared _sharedForceDispose As Boolean
    Private Shared _sharedCacheManager As CacheManager
    Private Shared _sharedCurrentUser As XmlApi.User
    Private Shared _sharedInstallation As Installation

    Private Shared _sharedOdataToken As String
    Private Shared _sharedODataHelper As ODataHelper

    ''' <summary>
    ''' Runs once per AppDomain on first use of App. Shared field initialisers run before this
    ''' body, so _sharedLock and the other shared locks already exist when SharedInstance is
    ''' read here. Reading it creates the shared App and counts it in _sharedCount. An exception
    ''' escaping this constructor leaves the App type unusable for the rest of the AppDomain.
    ''' </summary>
    Shared Sub New()
        Dim hostedDomain As String = "ws." & SharedInstance.GetInstallation.Get365Domain
        Dim braberexManagementServiceUri As String = ("https://" & hostedDomain & "/BraberexManagementService.Controller.svc")

        ' The proxy probe runs only when the SystemProxy registry value is set. An absent or
        ' empty value leaves the default proxy untouched.
        Dim systemProxySetting As String = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "SystemProxy", "")

        If Not String.IsNullOrEmpty(systemProxySetting) Then

            ' Starts as True so that any probe failure, timeout or unexpected status installs
            ' the configured proxy.
            Dim needsProxy As Boolean = True
            Dim list365Uri As WebRequest = WebRequest.Create("https://" & hostedDomain & "/Content/success.txt")
            list365Uri.Method = "HEAD"
            ' A short first attempt keeps startup fast when the host is directly reachable.
            ' The catch block retries once with a 10 second timeout before giving up.
            list365Uri.Timeout = 500
            Try
                Using response As HttpWebResponse = CType(list365Uri.GetResponse(), HttpWebResponse)
                    If response.StatusCode = HttpStatusCode.OK Then
                        ' ResponseUri is the address after redirects, so a 200 reached only by
                        ' redirection to another host still counts as needing the proxy.
                        If response.ResponseUri.Host = hostedDomain Then
                            needsProxy = False
                        End If
                    End If
                End Using
            Catch ex As Exception
                ' Any failure of this second probe is swallowed, leaving needsProxy True.
                Try
                    list365Uri = WebRequest.Create("https://" & hostedDomain & "/Content/success.txt")
                    list365Uri.Method = "HEAD"
                    list365Uri.Timeout = 10000
                    Using response As HttpWebResponse = CType(list365Uri.GetResponse(), HttpWebResponse)
                        If response.StatusCode = HttpStatusCode.OK Then
                            If response.ResponseUri.Host = hostedDomain Then
                                needsProxy = False
                            End If
                        End If
                    End Using
                Catch ex2 As Exception
                End Try

            End Try

            ' DefaultWebProxy applies to every WebRequest created afterwards in the AppDomain,
            ' not only to this object's calls.
            If needsProxy Then
                Dim myProxy As New WebProxy
                ' New Uri throws UriFormatException when the registry value is not an absolute
                ' URI, and here that stops type initialisation.
                myProxy.Address = New Uri(systemProxySetting)
                ' The proxy authenticates with the logged-on Windows user's credentials.
                myProxy.Credentials = CredentialCache.DefaultNetworkCredentials
                System.Net.WebRequest.DefaultWebProxy = myProxy
            End If

        End If

    End Sub

    ''' <summary>
    ''' Gets the shared instance of the object.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property SharedInstance As App
        Get
            ' Creation runs under _sharedLock so concurrent first callers get the same object.
            SyncLock _sharedLock
                If _sharedInstance Is Nothing Then
                    _sharedInstance = New App(True)
                    ' With CanDispose False, an ordinary Dispose of this object only
                    ' decrements the shared count. ForceSharedDispose is the only way it
                    ' releases the shared resources.
                    _sharedInstance.CanDispose = False
                End If
            End SyncLock
            Return _sharedInstance
        End Get
    End Property

    ''' <summary>
    ''' Instantiates an instance of the object which uses the shared common
    ''' properties, database connections, and other deeper level components.
    ''' </summary>
    ''' <remarks></remarks>
    <Obsolete("You should use WeldaVan.App.SharedInstance To access a Shared App Object instead Of creating a New one.")>
    Public Sub New()
        ' Every object made this way increments _sharedCount and must be disposed. Otherwise
        ' the count never returns to zero and the shared resources stay alive.
        Me.New(True)
    End Sub

    Public Sub New(ByVal isShared As Boolean)
        ' Shared-mode objects are counted so that the last one disposed can release the shared
        ' resources.
        If isShared Then
            IncrementSharedAppObjectCount()
        End If

        _instanceShareMode = isShared

        ' Only per-instance objects get an ID and a registry entry; shared-mode objects keep
        ' the empty ID. The WeakReference lets an undisposed object be collected while its
        ' entry remains.
        If isShared = False Then
            _instanceID = System.Guid.NewGuid.ToString
            AppObjectInstances.TryAdd(_instanceID, New WeakReference(Of App)(Me))
        End If


    End Sub

    ''' <summary>
    ''' Instantiates a new instance of the object using a specified VersionSetup object
    ''' to render the object version.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New(ByVal sharedVersionSetup As VersionSetup)
        ' The result is always a per-instance object. Only VersionSetup comes from the caller;
        ' everything else is created lazily for this object.
        Me.New(False)

        _instanceVersionSetup = sharedVersionSetup
    End Sub

    ''' <summary>
    ''' Gets the VersionSetup object used by this App object.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Friend ReadOnly Property VersionSetup As VersionSetup
        Get
            Return Me.VersionSetup(True)
        End Get
    End Property

    ''' <summary>
    ''' Gets the VersionSetup object used by this App object.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Friend ReadOnly Property VersionSetup(ab_createIfNothing As Boolean) As VersionSetup
        Get
            ' In shared mode one VersionSetup serves every shared-mode App. With
            ' ab_createIfNothing False this returns Nothing until something has created it.
            If _instanceShareMode Then
                SyncLock _sharedLock
                    If _sharedVersionSetup Is Nothing AndAlso ab_createIfNothing Then
                        _sharedVersionSetup = New VersionSetup
                    End If
                    Return _sharedVersionSetup
                End SyncLock
            Else
                If _instanceVersionSetup Is Nothing AndAlso ab_createIfNothing Then
                    _instanceVersionSetup = New VersionSetup
                End If
                Return _instanceVersionSetup
            End If
        End Get
    End Property

    ''' <summary>
    ''' Lazily created. In shared mode all shared-mode App objects read and write the same
    ''' AppCredentials. A Set call on any of them therefore changes the values used by the next
    ''' initialise of all of them.
    ''' </summary>
    Friend ReadOnly Property Credentials As AppCredentials
        Get
            If _instanceShareMode Then
                SyncLock _sharedLock
                    If _sharedCredentials Is Nothing Then
                        _sharedCredentials = New AppCredentials()
                    End If
                    Return _sharedCredentials
                End SyncLock

            Else
                If _instanceCredentials Is Nothing Then
                    _instanceCredentials = New AppCredentials()
                End If
                Return _instanceCredentials

            End If
        End Get
    End Property

    Friend Property InternalObject As Object
        Set(value As Object)
            ' In shared mode this replaces the runtime object seen by every shared-mode App.
            If _instanceShareMode Then
                _sharedInternalApp = value
            Else

                _instanceInternalApp = value
            End If

        End Set
        Get
            If _instanceShareMode Then
                Return _sharedInternalApp
            Else
                Return _instanceInternalApp
            End If
        End Get
    End Property

    Friend ReadOnly Property ObjectFactory() As Object
        Get
            ' InternalObject is late-bound; its members are resolved by name at run time. This
            ' throws when no runtime object has been created.
            Return InternalObject.GetObjectFactory
        End Get
    End Property

    Friend ReadOnly Property InternalErrorText As String
        Get
            ' GetVersionFromApp queries the runtime object, so reading this before one exists
            ' throws rather than returning "". The threshold uses the GetVersionFromApp digit
            ' layout.
            If CLng(Me.GetVersionFromApp) >= CLng("699416000") Then
                Return InternalObject.GetLastErrorText()
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Increments the number of references to the shared instance of the object.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub IncrementSharedAppObjectCount()
        System.Threading.Interlocked.Increment(_sharedCount)
    End Sub

    ''' <summary>
    ''' Decrements the number of references to the shared instance of the object.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function DecrementSharedAppObjectCount() As Integer
        Return System.Threading.Interlocked.Decrement(_sharedCount)
    End Function

    ''' <summary>
    '''  This method always releases the shared resources and will render the shared app obejct unusable. Call only if you know what you are doing as you can cause
    '''  premature dispose of shared resources being used by more than one thread.
    ''' </summary>
    <ComVisible(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
    Public Sub ForceSharedDispose()
        ' Clearing disposedValue makes Dispose run again even if this object was already
        ' disposed. In that case the shared count is decremented a second time.
        disposedValue = False
        ' While this is set, every shared-mode Dispose releases the shared resources whatever
        ' the count. This class only ever sets it to True.
        _sharedForceDispose = True
        Me.Dispose()
    End Sub

    Friend ReadOnly Property InstanceID As String
        Get
            Return _instanceID
        End Get
    End Property

    <ComVisible(False)>
    Public Sub SetCredentials(ByVal appID As String, ByVal devID As String, ByVal profile As String, ByVal userID As String, ByVal password As String)
        SetApplicationID(appID)
        SetDeveloperID(devID)
        SetProfile(profile)
        SetUserID(userID)
        SetPassword(password)
    End Sub

    <ComVisible(False)>
    Public Sub SetCredentials(ByVal appID As String, ByVal devID As String, loginResponse As ClientInfo)
        ' The login response is stored before the remaining values are copied from its
        ' Database section.
        Me.Credentials.StsLoginResponse = loginResponse

        Me.SetCredentials(appID, devID, loginResponse.Database.DataProfile, loginResponse.Database.UserId, loginResponse.Database.Password)
    End Sub

    ''' <summary>
    ''' Disconnects the XML API connection if it is connected.
    ''' </summary>
    ''' <remarks></remarks>
    <DispId(14)>
    Public Function DisconnectXMLAPI() As Integer
        ' The connected flags are cleared before the runtime disconnect, so HasBeenConnected
        ' reports False even if that call fails.
        SyncLock _sharedLock
            If _instanceShareMode = True Then
                _sharedHasBeenConnected = False
            Else
                _instanceHasBeenConnected = False
            End If
            If _sharedVersionSetup IsNot Nothing AndAlso _instanceShareMode = True Then
                _sharedVersionSetup.Reset()
            End If
        End SyncLock

        ' Outside the lock, the per-instance VersionSetup is reset in either mode.
        If _instanceVersionSetup IsNot Nothing Then
            _instanceVersionSetup.Reset()
        End If

        ' Returns 1 when there is no runtime object to disconnect; otherwise returns the
        ' runtime's own result.
        If InternalObject Is Nothing Then Return 1
        Return InternalObject.disconnectxmlapi
    End Function

    ''' <summary>
    ''' Gets the currently set password for the session.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(11)>
    Public Function GetPassword() As String
        Return Me.Credentials.Password

    End Function

    ''' <summary>
    ''' Gets the currently set profile for the session.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(10)>
    Public Function GetProfile() As String
        Return Me.Credentials.ProfileName
    End Function

    ''' <summary>
    ''' Gets the currently set user ID for the session.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(2)>
    Public Function GetUserID() As String
        ' VB Trim turns Nothing into "", so a missing or blank impersonated ID falls back to
        ' the logged-in UserID.
        If Trim(Me.Credentials.ImpersonatingUserID) <> "" Then
            Return Me.Credentials.ImpersonatingUserID
        Else
            Return Me.Credentials.UserID
        End If
    End Function

    Private _lastException As Exception

    <ComVisible(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
    Public Function GetLastException() As Exception
        Return _lastException
    End Function

    ''' <summary>
    ''' Loads the version-specific API for the profile, then initialises this App object through it.
    ''' </summary>
    ''' <returns>An Enumerations.InitialiseResponses code: 1 on success, 0 when already connected.</returns>
    <DispId(5)>
    Public Function Initialise() As Integer
        If Me.HasBeenConnected() AndAlso Me.IsConnected() Then Return Enumerations.InitialiseResponses.AlreadyConnected

        _lastException = Nothing
        Try
            Me.VersionSetup.Initialise(Me)
        Catch ex As Exception
            _lastException = ex
            Me.GetLogger.WriteLine("Unable to load the version-specific API: " & ex.ToString, LOG_SECTION)
            Return Enumerations.InitialiseResponses.MissingVersionSpecific
        End Try

        Try
            Dim li_return As Integer = InitialiseInternal()
            If li_return = 1 Then InitialiseInsiderFeatures()
            Return li_return
        Catch ex As Exception
            _lastException = ex
            Throw
        End Try
    End Function

    ''' <summary>
    '''   Initializes this App object
    ''' </summary>
    ''' <returns>
    ''' Returns 1 if successful, 0 if not.
    ''' </returns>
    ''' <remarks>
    '''   <para>
    '''     You must first set the Developer ID and Password before you initialize the application. 
    '''     First call <see cref="SetDeveloperID" /> and <see cref="SetApplicationID" />, then
    '''     <see cref="SetUserID" /> and <see cref="SetPassword" />.
    '''   </para><para>
    '''    Once you have successfully initialized a app object you should check the status of the 
    '''    connection by calling <see cref="GetAccountsConnected" />.
    '''  </para></remarks>
    Private Function InitialiseInternal() As Integer
        ' Pushes the stored credentials into the runtime object and calls its initialise.
        ' Returns the runtime's result, or InitialiseResponses.ConnectionStringBlank when the profile yields no connection string.
        ' Exceptions propagate to the caller; the Finally only disposes the profile object
        ' used by older profiles.
        Dim lo_profile As Object = Nothing

        Try
            Me.GetLogger.WriteLine("Calling App.InitialiseInternal", LOG_SECTION)

            Dim li_return As Integer

            Dim lb_internalObjectIsNothing As Boolean = (Me.InternalObject Is Nothing)
            ' The runtime object must exist before the version checks below, because
            ' GetVersionFromApp queries it.
            If lb_internalObjectIsNothing Then
                Me.GetLogger.WriteLine("InternalObject is null, create new n_comapp_threadsafe", LOG_SECTION)
                Me.InternalObject = Me.VersionSetup.GetNewObjectInstance("n_comapp_threadsafe")
            End If

            Me.GetLogger.WriteLine("Before setup error object", LOG_SECTION)

            Using lo_error As New XmlApi.Error(Me)
                lo_error.SetMode(Credentials.ErrorMode)

                If Credentials.LogFileName <> "" Then
                    lo_error.SetLogOptions(Credentials.LogFileName, Credentials.LogMulitpleFiles)
                End If
            End Using

            Me.GetLogger.WriteLine("Before set app details", LOG_SECTION)

            If CLng(Me.GetVersionFromApp) >= CLng("699416000") Then
                ' Links the runtime object to AppObjectInstances through this object's ID.
                ' Shared-mode objects pass the empty ID.
                Me.InternalObject.setappobjectid(_instanceID)
            End If


            Utilities.InvokeMethod(Of String)(Me.InternalObject, "setdeveloperid", Me.Credentials.DevID)
            Utilities.InvokeMethod(Of String)(Me.InternalObject, "setapplicationid", Me.Credentials.AppID)

            ' A blank password withholds the user ID as well, even when one is set, so the
            ' runtime initialises with neither.
            If Trim(Me.Credentials.Password) <> "" Then
                Utilities.InvokeMethod(Of String)(Me.InternalObject, "setuserid", Me.Credentials.UserID)
                Utilities.InvokeMethod(Of String)(Me.InternalObject, "setpassword", Me.Credentials.Password)
            Else
                Utilities.InvokeMethod(Of String)(Me.InternalObject, "setuserid", "")
                Utilities.InvokeMethod(Of String)(Me.InternalObject, "setpassword", "")
            End If

            If CLng(Me.GetVersionFromApp) >= CLng("699411000") Then
                Me.GetLogger.WriteLine("Setting PBD Path: " & Me.VersionSetup.FolderPath, LOG_SECTION)
                Utilities.InvokeMethod(Of String)(Me.InternalObject, "setpbdpath", Me.VersionSetup.FolderPath)
            End If

            ' Profiles above version 6 connect through a connection string. Older ones are
            ' configured through the runtime's application profile object.
            If Me.VersionSetup.GetProfileVersion(Me.Credentials.ProfileName) > 6 Then
                Utilities.InvokeMethod(Of String)(Me.InternalObject, "setprofile", Me.Credentials.ProfileName)

                Dim ls_connectionString As String = Me.Credentials.GetConnectionString("powerbuilder")
                ' Returning here skips initialise, so the connected flags keep their previous
                ' values.
                If Trim(ls_connectionString) = "" Then
                    Return Enumerations.InitialiseResponses.ConnectionStringBlank
                End If

                Utilities.InvokeMethod(Of String)(Me.InternalObject, "setconnectionstring", ls_connectionString)

                Using lo_installation As New Configuration.Installation(Me)
                    Using lo_appProfile As New AppProfile(Me)
                        Dim crmLibraryList As String = lo_installation.GetCrmLibraryList(Me.VersionSetup.FolderFullPath)

                        ' Hosted cloud installations get only the CRM library list. Others
                        ' also load report.pbd from the profile's report path.
                        If lo_installation.GetInstallationScenario <> InstallationScenario.BraberexHostedCloud Then
                            crmLibraryList = crmLibraryList & ";" & IO.Path.Combine(lo_appProfile.GetAppKeywordData("profilereportpath"), "report.pbd")
                        End If

                        lo_installation.SetCrmLibraryList(crmLibraryList)
                    End Using

                End Using

            Else
                Me.GetLogger.WriteLine("Before get app profile", LOG_SECTION)
                Dim lo_objectFactory As Object = Utilities.InvokeMethod(Me.InternalObject, "getobjectfactory")
                lo_profile = Utilities.InvokeMethod(lo_objectFactory, "getappprofile")
                Utilities.InvokeMethod(Of String)(lo_profile, "setprofilename", Me.Credentials.ProfileName)
                Utilities.InvokeMethod(Of Boolean)(lo_profile, "setofflinestatus", Me.Credentials.WorkOffline)
            End If

            Me.GetLogger.WriteLine("AppCredentials: " & Me.Credentials.ToString, LOG_SECTION)

            li_return = Utilities.InvokeMethod(Me.InternalObject, "initialise")
            If li_return = 1 Then

                ' Only Nothing triggers the lookup; an empty user ID is kept as it is. The
                ' query runs on this object's connection factory after the runtime reports
                ' success.
                If Me.Credentials.UserID Is Nothing Then
                    Me.Credentials.UserID = Me.GetConnectionFactory.GetConnectionManager.ExecuteScalar("select current user")
                End If

                If _instanceShareMode Then
                    _sharedHasBeenConnected = True
                Else
                    _instanceHasBeenConnected = True
                End If

            End If

            Return li_return
        Finally
            If lo_profile IsNot Nothing Then
                Utilities.InvokeMethod(lo_profile, "Dispose")
            End If
        End Try

    End Function

    ''' <summary>
    ''' Determines whether the app has been successfully initialised.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(6)>
    Public Function IsConnected() As Boolean
        ' Asks the runtime for the live state on every call. HasBeenConnected, by contrast,
        ' returns a flag cached by initialise and disconnect.
        If InternalObject Is Nothing Then
            Return False
        Else
            Return InternalObject.isconnected
        End If

    End Function

    ''' <summary>
    ''' Gets or sets a token to be used to connect as the current user to OData resources. The set token is not cloned.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <ComVisible(False)>
    Public Property ODataToken As String
        Get
            If _instanceShareMode = True Then
                Return _sharedOdataToken
            Else
                Return _instanceOdataToken
            End If
        End Get
        Set(value As String)
            ' DoDispose clears the helper field through its ByRef parameter, so the next
            ' ODataHelper read builds a new helper with the new token.
            If _instanceShareMode = True Then
                Me.DoDispose(_sharedODataHelper)
                _sharedOdataToken = value
            Else
                Me.DoDispose(_instanceODataHelper)
                _instanceOdataToken = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the object which can be used to create, delete or evaluate ODataWindow objects.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    Public ReadOnly Property ODataHelper As ODataHelper
        Get
            If _instanceShareMode = True Then
                If _sharedODataHelper Is Nothing Then
                    _sharedODataHelper = New ODataHelper(Me)
                End If

                Return _sharedODataHelper
            Else
                If _instanceODataHelper Is Nothing Then
                    _instanceODataHelper = New ODataHelper(Me)
                End If

                Return _instanceODataHelper
            End If
        End Get
    End Property

    <ComVisible(False)>
    Friend Function HasBeenConnected() As Boolean
        ' The cached flag is reported only while a runtime object exists.
        If InternalObject Is Nothing Then Return False
        If _instanceShareMode = True Then
            Return _sharedHasBeenConnected
        Else
            Return _instanceHasBeenConnected
        End If
    End Function

    <DispId(7), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
    Public Function LockLogin() As Integer
        ' -1 means there is no runtime object yet.
        If InternalObject Is Nothing Then Return -1
        Return InternalObject.locklogin
    End Function

    ''' <summary>
    ''' <para>
    ''' You must first set the Developer ID and Password before you intitialize the
    ''' application.
    ''' </para>
    ''' </summary>
    <DispId(8)>
    Public Function SetApplicationID(ByVal applicationID As String) As Integer
        ' The Set methods only store values and always return 1; they take effect at the next
        ' initialise.
        Me.Credentials.AppID = applicationID

        Return 1
    End Function

    ''' <summary>
    ''' <para>
    ''' You must first set the Developer ID and Password before you intitialize the
    ''' application.
    ''' </para>
    ''' </summary>
    <DispId(9)>
    Public Function SetDeveloperID(ByVal developerID As String) As Integer
        Me.Credentials.DevID = developerID

        Return 1
    End Function

    <ComVisible(False)>
    Public Function GetApplicationID() As String
        Return Me.Credentials.AppID
    End Function

    <ComVisible(False)>
    Public Function GetDeveloperID() As String
        Return Me.Credentials.DevID
    End Function

    ''' <summary>
    ''' Sets the password to be used when establishing the database connection.
    ''' </summary>
    <DispId(3)>
    Public Function SetPassword(ByVal password As String) As Integer
        Me.Credentials.Password = password

        Return 1
    End Function

    ''' <summary>
    ''' Sets the profile to be used when establishing the database connection.
    ''' </summary>
    <DispId(4)>
    Public Function SetProfile(ByVal profileName As String) As Integer
        Me.Credentials.ProfileName = profileName

        Return 1
    End Function

    <DispId(13)>
    Public Function SetPublisher(ByVal publisherName As String) As Integer
        Me.Credentials.Publisher = publisherName

        Return 1
    End Function

    <DispId(15)>
    Public Function GetPublisher() As String
        Return Me.Credentials.Publisher
    End Function

    <ComVisible(False), Obsolete("This function is not longer valid in Prospect 365."), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public Function SetOfflineStatus(ByVal workOffline As Boolean) As Integer
        Me.Credentials.WorkOffline = workOffline

        Return 1
    End Function

    <ComVisible(False), Obsolete("This function is not longer valid in Prospect 365."), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public Function GetOfflineStatus() As Boolean
        Return Me.Credentials.WorkOffline
    End Function

    ''' <summary>
    ''' Sets the ID of the user to connect as.
    ''' </summary>
    <DispId(1)>
    Public Function SetUserID(ByVal userID As String) As Integer
        Me.Credentials.UserID = userID

        Return 1
    End Function

    ''' <summary>
    ''' Sets the login data used to connect.
    ''' </summary>
    ''' <returns>1</returns>
    <DispId(16)>
    Public Function SetLoginData(stsLoginData As ClientInfo) As Integer
        Me.Credentials.StsLoginResponse = stsLoginData

        Return 1
    End Function

    ''' <summary>
    ''' Impersonates the user passed into the function and return subsequent saved updates as if they were made
    ''' by that user.
    ''' </summary>
    ''' <param name="as_userCode">User to impersonate.</param>
    ''' <returns>1 upon success, a negative number if not a user.</returns>
    ''' <remarks>
    ''' The application must have been created without a password to impersonnate a user. It then allows impersonation 
    ''' <para>
    ''' Do not include any audit fields in data window objects as these audit values will not get set automatically from impersonation.
    '''
    ''' Technical note: This socket only functions against v11 of Prospect or above as it does not call impersonate in the application
    ''' object but instead sets the user id in the application object.
    ''' </para>
    ''' </remarks>
    <ComVisible(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
    Public Function ImpersonateUser(as_userCode As String) As Integer
        ' Compares against the logged-in UserID, not the current impersonated ID. A match
        ' returns 1 without calling the runtime or changing ImpersonatingUserID.
        If as_userCode = Me.Credentials.UserID Then Return 1

        ' The runtime's setuserid result is used as a return code: 1 for success, -1 to -4 for
        ' the cases below.
        Dim li_return As Integer = Utilities.InvokeMethod(Of String)(Me.InternalObject, "setuserid", as_userCode)

        If li_return = 1 Then
            Me.Credentials.ImpersonatingUserID = as_userCode
        Else
            ' Every code other than 1 is thrown, so this method only ever returns 1.
            Select Case li_return
                Case -1
                    Throw New Exception("Unable to impersonate because app object is set to prevent impersonation")
                Case -2
                    Throw New Exception("Unable to impersonate because userid has not been specified")
                Case -3
                    Throw New Exception("Permission denied while trying to impersonate user " & as_userCode)
                Case -4
                    Throw New Exception("User " & as_userCode & " not found for impersonation")
                Case Else
                    Throw New Exception("Unable to impersonate user " & as_userCode & " because setuser failed with " & CStr(li_return))
            End Select
        End If

        Return li_return
    End Function

    Public ReadOnly Property AccessToken As String
        Get
            ' Throws NullReferenceException when no STS login response has been set.
            Return Me.Credentials.StsLoginResponse.AccessToken
        End Get
    End Property

    ''' <summary>
    ''' One lock for all App objects, so raising the connection events and VerifyConnected never
    ''' run concurrently across instances.
    ''' </summary>
    Friend Shared _sharedConnectionSyncLock As New Object

    <ComVisible(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
    Public Function ClearImpersonatingUser() As Integer
        ' Goes through the runtime with an empty ID. On success ImpersonatingUserID becomes
        ' "", which GetUserID treats as no impersonation.
        Return ImpersonateUser("")
    End Function

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
    Public Function GetConnectionString(ByVal connectionType As String) As String
        Return Me.Credentials.GetConnectionString(connectionType)
    End Function

    ''' <summary>
    ''' Initialises the insider features collection.
    ''' </summary>
    Private Shared Sub InitialiseInsiderFeatures()
        SyncLock _insiderFeaturesLock
            If InsiderFeatures Is Nothing Then
                InsiderFeatures = New Dictionary(Of String, String)
            End If
        End SyncLock
    End Sub

    Public Function HasInsiderFeature(featureId As String) As Boolean
        Try
            ' Lookups are lower-cased, so keys in InsiderFeatures must be stored in lower case
            ' to match.
            featureId = LCase(featureId)

            ' InsiderFeatures must already exist. If it is Nothing the lookup throws, and that
            ' exception is logged and rethrown like the unknown-feature one.
            If InsiderFeatures.ContainsKey(featureId) Then

                ' A value of "*" enables the feature for everyone. Any other value is a role
                ' name checked with HasRole.
                Return InsiderFeatures(featureId) = "*" OrElse HasRole(InsiderFeatures(featureId))
            Else
                Throw New ArgumentException("The feature " & featureId & " is not known.")
            End If

        Catch ex As Exception
            Me.GetLogger().WriteLine(ex.ToString)
            Throw
        End Try

    End Function

    Public Function HasRole(roleName As String) As Boolean
        ' Without an STS login response the thread principal decides, and any exception from
        ' that check gives False. With a response, the role name is matched against
        ' InsiderRoles, ordinally and ignoring case.
        If Credentials.StsLoginResponse Is Nothing Then
            Try
                If System.Threading.Thread.CurrentPrincipal IsNot Nothing Then
                    Dim principal As New BraberexPrincipal(System.Threading.Thread.CurrentPrincipal)
                    Return principal.HasRole(roleName)
                End If
            Catch ex As Exception
                'silence exceptions here
            End Try
        Else
            'this should only run on a XSS application object used to call the middle tier
            Return Credentials.StsLoginResponse.InsiderRoles.Any(Function(role) roleName.Equals(role.Name, StringComparison.OrdinalIgnoreCase))
        End If

        Return False
    End Function

    ''' <summary>
    ''' Gets the version (in Major.Minor.Patch format) of the Prospect runtime library (Appx.pbd)
    ''' </summary>
    <ComVisible(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
    Public Function GetVersion() As String
        ' Before a runtime object exists, the version stored in the credentials is returned
        ' instead.
        If InternalObject Is Nothing Then
            Return Credentials.Version
        Else
            Return Me.GetVersionFromApp
        End If
    End Function

    <ComVisible(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
    Public Function GetVersionFromApp() As String
        ' Builds a digit string: major as is, minor padded to two digits, patch and EBF padded
        ' to three. For example 7, 2, 15, 3 gives "702015003". Numeric comparisons of these
        ' strings keep version order only while minor stays below 100 and patch and EBF below
        ' 1000.
        Return CInt(InternalObject.getmajorversion).ToString + CInt(InternalObject.getminorversion).ToString("00") + CInt(InternalObject.getpatchversion).ToString("000") + CInt(InternalObject.getebfversion).ToString("000")
    End Function

    <ComVisible(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
    Public Sub VerifyMinimumVersion(ByVal minimumVersion As String)
        If InternalObject Is Nothing Then
            Throw New Exception("Attempted to verify API version before application object has been initialised.")
        End If

        Dim ls_version As String = Me.GetVersionFromApp()

        If CLng(ls_version) < CLng(minimumVersion) Then
            Throw New NotSupportedInVersionException(ls_version, minimumVersion)
        End If
    End Sub

    <ComVisible(False)>
    Public Function GetPbdPath() As String
        Return InternalObject.GetPbdPath()
    End Function

    Private Const GET_APP_VERSION_SQL As String = "call dba.db_getappversion(?)"

    Public Function GetAppVersion(ByVal appname As String) As Version
        Dim appVersion As Version = Nothing

        ' Always queries through the shared instance's connection, even when called on a
        ' per-instance App.
        Dim manager As ConnectionManager = SharedInstance.GetConnectionFactory.GetConnectionManager

        Using versionReader As IDataReader = manager.ExecuteReader(GET_APP_VERSION_SQL, appname)
            ' No row gives Nothing. The patch column becomes Version.Build, and Revision stays
            ' -1.
            If versionReader.Read Then
                appVersion = New Version(versionReader.GetInt32(versionReader.GetOrdinal("major")), _
                                      versionReader.GetInt32(versionReader.GetOrdinal("minor")), _
                                      versionReader.GetInt32(versionReader.GetOrdinal("patch")))
            End If
        End Using

        Return appVersion
    End Function

    <ComVisible(False)>
    Public Function GetNewAppInstance() As App
        Return Me.GetNewAppInstance(True)
    End Function

    ''' <summary>
    ''' Gets a new App instance.
    ''' </summary>
    ''' <param name="autoInitialise">Should the app be automatically initialised?</param>
    ''' <returns>The new app instance</returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    Public Function GetNewAppInstance(ByVal autoInitialise As Boolean) As App
        ' The new App is per-instance and reuses this object's VersionSetup.
        Dim newApp As New App(Me.VersionSetup)
        ' GetUserID returns the impersonated ID when one is active, so the new App logs in as
        ' that user with this object's password. The STS login response and the offline flag
        ' are not copied.
        newApp.SetCredentials(Me.GetApplicationID, Me.GetDeveloperID, Me.GetProfile, Me.GetUserID, Me.GetPassword)
        newApp.SetPublisher(Me.GetPublisher)

        If autoInitialise Then
            Utilities.InitialiseApp(newApp)
        End If

        ' The token and logger are applied after initialisation, so messages logged while
        ' initialising go to the new App's own default logger.
        newApp.ODataToken = Me.ODataToken
        newApp.SetLogger(Me.GetLogger())

        Return newApp
    End Function

    Public Function GetSyncLockObject() As Object
        ' In shared mode this is the same lock that guards lazy creation of the shared
        ' resources. Holding it blocks those getters on other threads.
        If _instanceShareMode = True Then
            Return _sharedLock
        Else
            Return _instanceLock
        End If
    End Function

    <ComVisible(False)>
    Public Function GetCurrentUser() As XmlApi.User
        ' The user is loaded once, with the ID current at the first call (the impersonated one
        ' if active). Later impersonation does not reload it.
        If _instanceShareMode = True Then
            SyncLock _sharedLock
                If _sharedCurrentUser Is Nothing Then
                    _sharedCurrentUser = New XmlApi.User(Me)
                    _sharedCurrentUser.Load(Me.GetUserID)
                End If
            End SyncLock

            Return _sharedCurrentUser

        Else

            If _instanceCurrentUser Is Nothing Then
                _instanceCurrentUser = New XmlApi.User(Me)
                _instanceCurrentUser.Load(Me.GetUserID)
            End If

            Return _instanceCurrentUser
        End If
    End Function

    ''' <summary>
    ''' Sets the Logger object to be used to log any diagnostic information.
    ''' </summary>
    ''' <param name="logger"></param>
    ''' <remarks></remarks>
    <ComVisible(False)>
    Friend Function SetLogger(logger As FileLogger)
        ' In shared mode this replaces the logger for every shared-mode App.
        If _instanceShareMode = True Then
            _sharedLogger = logger
        Else
            _instanceLogger = logger
        End If

    End Function

    <ComVisible(False)>
    Public Function GetLogger() As Configuration.FileLogger
        If _instanceShareMode = True Then
            If _sharedLogger Is Nothing Then

                ' Double-checked: the outer test avoids locking once the logger exists. Logger
                ' creation has its own lock, so logging never waits on _sharedLock.
                SyncLock _sharedLoggerLock
                    If _sharedLogger Is Nothing Then
                        _sharedLogger = New FileLogger(False)
                        _sharedLogger.ConfigureXmlApiDefaults()
                    End If
                End SyncLock

            End If

            Return _sharedLogger
        Else

            If _instanceLogger Is Nothing Then
                SyncLock _instanceLoggerLock
                    If _instanceLogger Is Nothing Then
                        _instanceLogger = New FileLogger(False)
                        _instanceLogger.ConfigureXmlApiDefaults()
                    End If
                End SyncLock
            End If

            Return _instanceLogger

        End If
    End Function

    ''' <summary>
    ''' Gets the object which can be used to execute database connections
    ''' </summary>
    <ComVisible(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
    Public Function GetConnectionFactory() As ConnectionFactory
        ' Created once under the lock. In shared mode, the App that calls first is the one
        ' passed to the constructor.
        If _instanceShareMode = True Then
            SyncLock _sharedLock
                If _sharedConnectionFactory Is Nothing Then
                    _sharedConnectionFactory = New ConnectionFactory(Me)
                End If
            End SyncLock
            Return _sharedConnectionFactory

        Else
            SyncLock _instanceLock
                If _instanceConnectionFactory Is Nothing Then
                    _instanceConnectionFactory = New ConnectionFactory(Me)
                End If
            End SyncLock
            Return _instanceConnectionFactory

        End If
    End Function

    ''' <summary>
    ''' Gets the object which can be used to load system options
    ''' </summary>
    <ComVisible(False)>
    Public Function GetPsSystem() As PsSystem
        If _instanceShareMode = True Then
            SyncLock (_sharedLock)
                If _sharedPsSystem Is Nothing Then
                    _sharedPsSystem = New PsSystem(Me)
                End If
            End SyncLock
            Return _sharedPsSystem

        Else
            SyncLock (_instanceLock)
                If _instancePsSystemObject Is Nothing Then
                    _instancePsSystemObject = New PsSystem(Me)
                End If
            End SyncLock
            Return _instancePsSystemObject

        End If
    End Function

    ''' <summary>
    ''' Gets the object which can be used to retrieve information about the environment this
    ''' application is deployed in.
    ''' </summary>
    <ComVisible(False)>
    Public Function GetInstallation() As Installation
        If _instanceShareMode = True Then
            SyncLock (_sharedLock)
                If _sharedInstallation Is Nothing Then
                    _sharedInstallation = New Installation(Me)
                End If
            End SyncLock
            Return _sharedInstallation

        Else
            SyncLock (_instanceLock)
                If _instanceInstallation Is Nothing Then
                    _instanceInstallation = New Installation(Me)
                End If
            End SyncLock
            Return _instanceInstallation

        End If
    End Function

    ''' <summary>
    ''' Gets the object which can be used to request, save, and delete information 
    ''' in a manner responsive to local and server cache settings.
    ''' </summary>
    <ComVisible(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
    Public Function GetCacheManager() As CacheManager
        If _instanceShareMode = True Then
            SyncLock (_sharedLock)
                ' Initialise runs inside the lock, so other threads never receive a manager
                ' before it has been initialised. If Initialise throws, the field stays
                ' Nothing, so a later call tries again.
                If _sharedCacheManager Is Nothing Then
                    Dim newCacheManager As New CacheManager(Me)
                    newCacheManager.Initialise()
                    _sharedCacheManager = newCacheManager
                End If
            End SyncLock
            Return _sharedCacheManager

        Else
            SyncLock (_instanceLock)
                If _instanceCacheManager Is Nothing Then
                    Dim newCacheManager As New CacheManager(Me)
                    newCacheManager.Initialise()
                    _instanceCacheManager = newCacheManager
                End If
            End SyncLock
            Return _instanceCacheManager

        End If
    End Function

    Friend Sub OnDisconnected(eventArgs As DisconnectedEventArgs)
        ' Handlers run while the lock is held. Monitor is re-entrant, so a handler on the same
        ' thread may call VerifyConnected or raise the other event without blocking.
        SyncLock _sharedConnectionSyncLock
            RaiseEvent Disconnected(Me, eventArgs)
        End SyncLock
    End Sub

    Friend Sub OnConnectionToDatabaseLost(eventArgs As DisconnectedEventArgs)
        SyncLock _sharedConnectionSyncLock
            RaiseEvent ConnectionToDatabaseLost(Me, eventArgs)

            ' A handler asks for a Disconnected event by setting Retry. Retry is reset first,
            ' so Disconnected handlers see False on the same arguments.
            If eventArgs.Retry Then
                eventArgs.Retry = False
                Me.OnDisconnected(eventArgs)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Call this to find out if the connection is alive or not. Should be called when we get a connection error to find out
    ''' if the connection has been lost. If yes then the connection is lost.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function VerifyConnected() As Boolean
        SyncLock _sharedConnectionSyncLock
            ' Always checks the shared runtime object, whatever this object's mode.
            If _sharedInternalApp Is Nothing Then
                Return False
            End If

            Return _sharedInternalApp.performislivequery
        End SyncLock
    End Function

    <ComVisible(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), Obsolete("Please use GetPsSystem.GetSystemOption instead.")>
    Public Function GetSystemOption(ByVal optionName As String) As String
        Return InternalObject.getsystemoption(optionName)

    End Function

    <ComVisible(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), Obsolete("Please use GetPsSystem.GetSystemOption instead.")>
    Public Function GetSystemOption(ByVal optionName As String, ByVal opco As String) As String
        Return InternalObject.getsystemoption(optionName, opco)

    End Function

    <Obsolete("Please use the window action to get this instead."), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), DispId(12)>
    Public Function GetAccountsConnected() As Boolean
        Return InternalObject.getaccountsconnected

    End Function

    <ComVisible(False), Obsolete("This is no longer available.", True), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public Function LoadSettingFromProfileIni(ByVal as_section As String, ByVal as_key As String) As String
        Return Me.VersionSetup.GetSettingFromProfileIni(as_section, as_key)
    End Function

    Private disposedValue As Boolean
    'To detect redundant calls


    Private Sub DoDispose(ByRef obj As IDisposable)
        ' obj is ByRef, so the caller's field is set to Nothing and a second call does
        ' nothing.
        If obj IsNot Nothing Then
            obj.Dispose()
            obj = Nothing
        End If
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            ' Set before any cleanup, so calls made during cleanup cannot run this disposal
            ' twice.
            Me.disposedValue = True

            If disposing Then
                AppObjectInstances.TryRemove(_instanceID, Nothing)

                ' Release the shared resources (decrease the counter) and if the counter is down to 0 (zero) then
                ' release shared resources.
                If _instanceShareMode = True Then
                    ' Every shared-mode Dispose decrements the count. The shared resources are
                    ' released by the call that takes the count to zero, unless that object is
                    ' SharedInstance (CanDispose False). After ForceSharedDispose, any
                    ' shared-mode Dispose releases them.
                    If (Me.DecrementSharedAppObjectCount = 0 AndAlso Me.CanDispose = True) OrElse _sharedForceDispose = True Then
                        ' The disconnect runs first, while the runtime object and VersionSetup
                        ' still exist.
                        Me.DisconnectXMLAPI()
                        DoDispose(_sharedVersionSetup)
                        DoDispose(_sharedInternalApp)
                        DoDispose(_sharedConnectionFactory)
                        DoDispose(_sharedPsSystem)
                        DoDispose(_sharedCacheManager)
                        DoDispose(_sharedCurrentUser)
                        DoDispose(_sharedInstallation)
                        DoDispose(_sharedODataHelper)
                    End If
                Else
                    ' A per-instance object only disconnects its own runtime object and leaves
                    ' the shared resources alone.
                    Me.DisconnectXMLAPI()
                End If

                ' Release the instance resources
                DoDispose(_instanceVersionSetup)
                DoDispose(_instanceInternalApp)
                DoDispose(_instanceConnectionFactory)
                DoDispose(_instancePsSystemObject)
                DoDispose(_instanceCacheManager)
                DoDispose(_instanceCurrentUser)
                DoDispose(_instanceInstallation)
                DoDispose(_instanceODataHelper)
            End If
        End If
    End Sub


    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only SharedInstance sets this to False.
    ''' </summary>
    Private CanDispose As Boolean = True

End Class
